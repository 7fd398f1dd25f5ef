Imports System.IO
Imports System.Reflection

''' <summary>
''' Runs the plug-in's commands the way the host does, on a drawing written for each test, and
''' answers the windows that they open: message boxes are recorded and closed, file dialogs and
''' input boxes take the next of Answers, and a form with an action from OnForm gets it.
''' </summary>
Public Module Cad
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of String)
    Private ReadOnly actions As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private hooked, busy As Boolean
    Public Folder As String

    Public Function Open(ParamArray records As String()) As String
        If Not hooked Then
            Host.LoadPlugin(GetType(C3D_CL.C3D.Commands).Assembly)
            AddHandler Application.Idle, AddressOf Answer
            hooked = True
        End If
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        Messages.Clear() : Answers.Clear() : actions.Clear()
        While Host.ReadLine("") IsNot Nothing
        End While
        Folder = Path.Combine(Path.GetTempPath(), "c3dcl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Dim file = Path.Combine(Folder, "drawing.dwg")
        IO.File.WriteAllLines(file, {"DRAWING|cs=UTM83-15", "LAYOUT|name=Model"}.Concat(records))
        Host.Open(file)
        Return file
    End Function

    Public Sub Run(command As String, ParamArray lines As String())
        Host.Queue(lines)
        Host.Run(command)
        Pump()
    End Sub

    Public Sub Pump()
        For i = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Runs the action on the next form of type T that opens (or is open).</summary>
    Public Sub OnForm(Of T As Form)(action As Action(Of T))
        actions.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) action(CType(f, T))))
    End Sub

    Public Sub ChooseAlignment(name As String)
        OnForm(Of C3D_CL.alignmentForm)(Sub(f)
                                            f.listAlignments.SelectedItem = name
                                            f.buttonOk.PerformClick()
                                        End Sub)
    End Sub

    Public Function Form(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    Public Sub Click(b As Button)
        b.PerformClick()
        Pump()
    End Sub

    ''' <summary>Saves the drawing and gives the records of one kind.</summary>
    Public Function Saved(kind As String) As List(Of Dictionary(Of String, String))
        Dim file = Path.Combine(Folder, "saved.dwg")
        Host.Save(file)
        Return IO.File.ReadAllLines(file).Select(AddressOf DrawingFile.Fields).Where(Function(f) f("kind") = kind).ToList()
    End Function

    ''' <summary>A control of the form by its name, private ones too.</summary>
    Public Function Find(f As Form, name As String) As Control
        Return Flat(f).First(Function(c) c.Name = name)
    End Function

    ''' <summary>Pumps events until the condition holds, for at most ten seconds.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim until = DateTime.Now.AddSeconds(10)
        While Not condition() AndAlso DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub

    Private Function Flat(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Flat(x)))
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        If busy Then Return
        busy = True
        Try
            For Each f In Application.OpenForms.Cast(Of Form).ToList()
                Dim a = actions.FirstOrDefault(Function(x) x.Key Is f.GetType())
                If a.Value IsNot Nothing Then
                    actions.Remove(a)
                    a.Value.Invoke(f)
                ElseIf f.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                    f.Close()
                ElseIf f.GetType().Name = "DialogForm" AndAlso Answers.Count > 0 Then
                    Dim controls = Flat(f).ToList()
                    Dim label = controls.First(Function(c) c.Text = "File name:")
                    Dim box = controls.OfType(Of ComboBox).OrderBy(Function(c) Math.Abs(c.Top - label.Top)).First()
                    box.Text = Answers.Dequeue()
                    controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                ElseIf f.GetType() Is GetType(Form) AndAlso Answers.Count > 0 Then
                    Dim controls = Flat(f).ToList()
                    controls.OfType(Of TextBox).First().Text = Answers.Dequeue()
                    controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                End If
            Next
        Finally
            busy = False
        End Try
    End Sub
End Module
