' Stand-in for the host's application services and editor: documents, locks, dialogs, prompts.
' Prompts read the host's next typed line (AcHost.Host.ReadLine).
Imports System.Globalization
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property
        ''' <summary>
        ''' Both dialog helpers here open the form with no owner window, where AutoCAD parents them
        ''' to its main window.
        ''' </summary>
        Public Shared Function ShowModalDialog(form As Form) As DialogResult
            Return form.ShowDialog()
        End Function
        Public Shared Sub ShowModelessDialog(form As Form)
            form.Show()
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Public ReadOnly Property Name As String
        ''' <summary>One instance per class for commands on instance methods.</summary>
        Friend ReadOnly CommandObjects As New Dictionary(Of Type, Object)
        ''' <summary>The host's API is single-threaded: only the thread that opened the document may lock it.</summary>
        Private ReadOnly owner As Threading.Thread = Threading.Thread.CurrentThread
        Friend Sub New(db As Database, name As String)
            Database = db : Me.Name = name : Editor = New Editor With {.Doc = Me}
        End Sub
        Public Function LockDocument() As DocumentLock
            If Threading.Thread.CurrentThread IsNot owner Then Throw New Runtime.Exception("eLockViolation")
            Return New DocumentLock
        End Function
    End Class

    Public Class DocumentLock
        Implements IDisposable
        ''' <summary>
        ''' Releases nothing here; in AutoCAD disposing the lock unlocks the document.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        None = 5000
        Modeless = 5027
        Other = 5028
        OK = 5100
        Keyword = -5005
        Cancel = -5002
        [Error] = -5001
    End Enum

    Public Class PromptOptions
        Public Property Message As String
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptCornerOptions
        Inherits PromptPointOptions
        Public Sub New(message As String, basePoint As Point3d)
            MyBase.New(message)
            Me.BasePoint = basePoint
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = "Select objects:"
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Friend Allowed As New List(Of KeyValuePair(Of Type, Boolean))
        Friend Reject As String = "Invalid selection"
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Sub SetRejectMessage(message As String)
            Reject = message
        End Sub
        ''' <summary>
        ''' No check here; AutoCAD throws if SetRejectMessage has not been called before
        ''' AddAllowedClass.
        ''' </summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            Allowed.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult
        Public Property Value As Double
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult
        Public Property Value As Integer
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public Property Value As Point3d
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class SelectionSet
        Private ReadOnly ids As ObjectId()
        Friend Sub New(ids As ObjectId())
            Me.ids = ids
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return ids.Length
            End Get
        End Property
        Public Function GetObjectIds() As ObjectId()
            Return ids.ToArray()
        End Function
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public Property Value As SelectionSet
    End Class

    ''' <summary>
    ''' Each prompt reads the host's next line: an empty line answers None, "esc" or the end of
    ''' input answers Cancel.
    ''' </summary>
    Public Class Editor
        Friend Doc As ApplicationServices.Document

        Public Sub WriteMessage(message As String)
            ' Writes to the console, where AutoCAD writes to its command line.
            Console.Write(message)
        End Sub

        ''' <summary>
        ''' Does nothing here, whereas AutoCAD regenerates the drawing's display.
        ''' </summary>
        Public Sub Regen()
        End Sub

        Public ReadOnly Property CurrentUserCoordinateSystem As Matrix3d
            Get
                Return Doc.Database.Ucs
            End Get
        End Property

        Private Function Ask(prompt As String, ByRef status As PromptStatus) As String
            Dim line = AcHost.Host.ReadLine(prompt)
            If line Is Nothing OrElse line.Trim().ToLowerInvariant() = "esc" Then
                status = PromptStatus.Cancel
            ElseIf line.Trim() = "" Then
                status = PromptStatus.None
            Else
                status = PromptStatus.OK
            End If
            Return If(line, "").Trim()
        End Function

        Private Function AskNumber(prompt As String, ByRef status As PromptStatus) As Double
            Do
                Dim text = Ask(prompt, status)
                Dim v As Double
                If status <> PromptStatus.OK Then Return 0
                If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, v) Then Return v
                WriteMessage("Requires numeric value." & vbLf)
            Loop
        End Function

        Public Function GetDouble(options As PromptDoubleOptions) As PromptDoubleResult
            Dim r As New PromptDoubleResult
            r.Value = AskNumber(options.Message, r.Status)
            Return r
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Dim r As New PromptIntegerResult
            Do
                Dim v = AskNumber(options.Message, r.Status)
                If r.Status <> PromptStatus.OK OrElse v = Math.Floor(v) Then r.Value = CInt(v) : Return r
                WriteMessage("Requires an integer value." & vbLf)
            Loop
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Dim r As New PromptPointResult
            Do
                Dim text = Ask(options.Message, r.Status)
                If r.Status <> PromptStatus.OK Then Return r
                Dim p = AcHost.DrawingFile.TryPoint(text)
                If p.HasValue Then r.Value = p.Value : Return r
                WriteMessage("Invalid point." & vbLf)
            Loop
        End Function

        Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
            ' Reads a point just as GetPoint does; AutoCAD also drags a rectangle from BasePoint
            ' while the corner is picked.
            Return GetPoint(options)
        End Function

        ''' <summary>Entity handles separated by spaces, or "all" for all of model space.</summary>
        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Dim r As New PromptSelectionResult
            Dim text = Ask(options.MessageForAdding, r.Status)
            If r.Status <> PromptStatus.OK Then Return r
            Dim ids As New List(Of ObjectId)
            If text.ToLowerInvariant() = "all" Then
                ids.AddRange(Doc.Database.ModelSpace.Entities())
            Else
                For Each h In text.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim id = AcHost.DrawingFile.Entity(Doc.Database, h)
                    If id.HasValue AndAlso Not ids.Contains(id.Value) Then ids.Add(id.Value)
                Next
            End If
            If ids.Count = 0 Then r.Status = PromptStatus.Error : Return r
            r.Value = New SelectionSet(ids.ToArray())
            Return r
        End Function

        ''' <summary>One entity handle; an object of a class not allowed gets the reject message.</summary>
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim r As New PromptEntityResult
            Do
                Dim text = Ask(options.Message, r.Status)
                If r.Status <> PromptStatus.OK Then Return r
                Dim id = AcHost.DrawingFile.Entity(Doc.Database, text)
                If Not id.HasValue Then
                    WriteMessage("Nothing selected." & vbLf)
                    Continue Do
                End If
                Dim t = id.Value.Target.GetType()
                If options.Allowed.Count = 0 OrElse options.Allowed.Any(Function(a) If(a.Value, a.Key Is t, a.Key.IsAssignableFrom(t))) Then
                    r.ObjectId = id.Value
                    Return r
                End If
                WriteMessage(options.Reject & vbLf)
            Loop
        End Function

        Public Function GetCurrentView() As ViewTableRecord
            Dim v = If(Doc.Database.View, New ViewTableRecord With {.Width = 100, .Height = 100})
            Return New ViewTableRecord With {.CenterPoint = v.CenterPoint, .Width = v.Width, .Height = v.Height}
        End Function

        Public Sub SetCurrentView(value As ViewTableRecord)
            Doc.Database.View = New ViewTableRecord With {.CenterPoint = value.CenterPoint, .Width = value.Width, .Height = value.Height}
        End Sub
    End Class
End Namespace
