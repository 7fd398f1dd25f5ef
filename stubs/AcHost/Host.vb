' The host program stand-in: opens a drawing file, loads C3DCL.dll, lists the plug-in's commands
' and runs the typed ones. Prompts read the following lines; WinForms events keep pumping while
' it waits, so modeless windows work.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Namespace AcHost
    ''' <summary>
    ''' Drives the plug-in from the console. Main opens the drawing, LoadPlugin maps each
    ''' CommandMethod global name to its method, and a background thread queues typed lines that
    ''' ReadLine hands to prompts one at a time. Run invokes a command, keeps one instance per
    ''' declaring type in the active document, and records any exception the command throws in
    ''' LastError. Queue lets a caller supply answers ahead of time. InputClosed starts as True, so
    ''' until Main clears it, a prompt gets Nothing once the queue is empty.
    ''' </summary>
    Public Class Host
        Private Shared ReadOnly Lines As New ConcurrentQueue(Of String)
        ''' <summary>When set and no line is queued, a prompt gets the end of input (Cancel).</summary>
        Public Shared Property InputClosed As Boolean = True
        Public Shared ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The exception that escaped the last command, if any.</summary>
        Public Shared Property LastError As System.Exception

        <STAThread>
        Public Shared Sub Main(args As String())
            If args.Length = 0 Then
                Console.WriteLine("usage: AcHost.exe drawing-file")
                Return
            End If
            Open(args(0))
            LoadPlugin(Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "C3DCL.dll")))
            Console.WriteLine("Commands: " & String.Join(" ", Commands.Keys))
            InputClosed = False
            Dim reader As New Thread(Sub()
                                         Dim l = Console.ReadLine()
                                         While l IsNot Nothing
                                             Lines.Enqueue(l)
                                             l = Console.ReadLine()
                                         End While
                                         InputClosed = True
                                     End Sub) With {.IsBackground = True}
            reader.Start()
            Do
                Dim line = ReadLine("Command: ")
                If line Is Nothing Then Exit Do
                Dim parts = line.Trim().Split(New Char() {" "c}, 2)
                Select Case parts(0).ToUpperInvariant()
                    Case "" : Continue Do
                    Case "QUIT" : Exit Do
                    Case "SAVE" : Save(If(parts.Length > 1, parts(1), Nothing))
                    Case Else : Run(parts(0))
                End Select
            Loop
        End Sub

        Public Shared Function Open(path As String) As Document
            Dim db As New Database(False, True)
            db.ReadDwgFile(path, FileShare.Read, False, Nothing)
            Dim doc As New Document(db, db.Filename)
            Core.Application.DocumentManager.MdiActiveDocument = doc
            Return doc
        End Function

        Public Shared Sub Save(Optional path As String = Nothing)
            Dim db = Core.Application.DocumentManager.MdiActiveDocument.Database
            DrawingFile.Save(db, If(path, db.Filename))
            Console.WriteLine("Saved " & If(path, db.Filename))
        End Sub

        Public Shared Sub LoadPlugin(plugin As Assembly)
            For Each t In plugin.GetTypes()
                For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance)
                    Dim a = m.GetCustomAttribute(Of CommandMethodAttribute)()
                    If a IsNot Nothing Then Commands(a.GlobalName) = m
                Next
            Next
        End Sub

        Public Shared Sub Queue(ParamArray answers As String())
            For Each a In answers
                Lines.Enqueue(a)
            Next
        End Sub

        ''' <summary>Runs a command; one instance of its class per document for instance methods.</summary>
        Public Shared Sub Run(name As String)
            LastError = Nothing
            Dim m As MethodInfo = Nothing
            If Not Commands.TryGetValue(name, m) Then
                Console.WriteLine("Unknown command """ & name & """.")
                Return
            End If
            Dim doc = Core.Application.DocumentManager.MdiActiveDocument
            Dim target As Object = Nothing
            If Not m.IsStatic AndAlso Not doc.CommandObjects.TryGetValue(m.DeclaringType, target) Then
                target = Activator.CreateInstance(m.DeclaringType)
                doc.CommandObjects(m.DeclaringType) = target
            End If
            Try
                m.Invoke(target, Nothing)
            Catch ex As TargetInvocationException
                LastError = ex.InnerException
                Console.WriteLine("Error: " & ex.InnerException.Message)
            End Try
        End Sub

        ''' <summary>The next typed line, or Nothing at the end of input.</summary>
        Public Shared Function ReadLine(prompt As String) As String
            Console.Write(prompt)
            Do
                Dim line As String = Nothing
                If Lines.TryDequeue(line) Then
                    If InputClosed Then Console.WriteLine(line)
                    Return line
                End If
                If InputClosed AndAlso Lines.IsEmpty Then
                    Console.WriteLine()
                    Return Nothing
                End If
                Windows.Forms.Application.DoEvents()
                Thread.Sleep(10)
            Loop
        End Function
    End Class
End Namespace
