''' <summary>The pipes window (mtopipes).</summary>
Public Class PipeJobs
    ''' <summary>
    ''' Two pipe families: a circular 300 mm pipe and an egg-shaped 600 x 900 mm pipe. There is one
    ''' network, an alignment CL along the x axis, and two figures: P1 with two vertices and P2 with
    ''' three.
    ''' </summary>
    Private Shared ReadOnly Drawing As String() = {
        "PARTSLIST|name=Standard",
        "PARTFAMILY|list=Standard|name=Concrete Pipe|shape=Circular", "PARTSIZE|family=Concrete Pipe|name=300 mm|diameter=300",
        "PARTFAMILY|list=Standard|name=Egg Pipe|shape=EggShaped", "PARTSIZE|family=Egg Pipe|name=600 x 900 mm|width=600|height=900",
        "NETWORK|name=Storm",
        "ALIGNMENT|handle=10|name=CL|start=0|pts=0,0 200,0",
        "FIGURE|handle=12|name=P1|pts=0,10,100 40,10,99",
        "FIGURE|handle=13|name=P2|pts=0,60,98 30,60,97 50,70,96"}

    Private Shared Function OpenPipes() As C3D_CL.Pipes
        Cad.Open(Drawing)
        Cad.Run("mtopipes")
        Dim f = Cad.Form(Of C3D_CL.Pipes)()
        f.comboPL.SelectedItem = "Standard"
        Cad.Pump()
        Return f
    End Function

    ''' <summary>
    ''' Setting Value alone does not raise Scroll, so the protected OnScroll is invoked through
    ''' reflection to run the window's scroll handler.
    ''' </summary>
    Private Shared Sub Scroll(f As C3D_CL.Pipes, value As Integer)
        f.barPipes.Value = value
        GetType(ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.barPipes, {New ScrollEventArgs(ScrollEventType.SmallIncrement, value)})
    End Sub

    <Fact>
    Public Sub MtopipesLaysPipeAlongTheChosenFigure()
        Dim f = OpenPipes()
        Assert.True(f.Button1.Enabled)
        Assert.Equal({"Concrete Pipe", "Egg Pipe"}, f.comboPF.Items.Cast(Of String))
        f.comboPF.SelectedItem = "Concrete Pipe"
        Cad.Answers.Enqueue("450")
        Cad.Click(f.buttonAddSize)
        Assert.Equal({"300 mm", "450 mm"}, f.comboPS.Items.Cast(Of String))
        Cad.Answers.Enqueue("Sanitary")
        Cad.Click(f.Button2)
        Assert.Equal({"Storm", "Sanitary"}, f.comboPN.Items.Cast(Of String))
        ' The highest value a user can reach is Maximum - LargeChange + 1. Here that is 1, giving
        ' positions 0 and 1, one per figure.
        Assert.Equal(1, f.barPipes.Maximum - f.barPipes.LargeChange + 1)
        Scroll(f, 1)
        Assert.Equal("2 of 2", f.LabelPipes.Text)
        f.comboPS.SelectedItem = "300 mm" : f.comboPN.SelectedItem = "Storm" : f.comboDesc.Text = "Storm main"
        Cad.ChooseAlignment("CL")
        Cad.Click(f.Button1)
        Dim pipe = Assert.Single(Cad.Saved("PIPE"))
        ' P2 starts at z 98. Half of the 300 mm diameter is 0.15, so the pipe starts at 97.85 and,
        ' from the end at 96, ends at 95.85.
        Assert.Equal("0,60,97.85", pipe("start"))
        Assert.Equal("50,70,95.85", pipe("end"))
        Assert.Equal("CL", pipe("alignment"))
        Assert.Equal("Storm main", pipe("desc"))
        ' The view centres on P2's extent: x from 0 to 50 gives 25, and y from 60 to 70 gives 65.
        Assert.Equal("25,65", Cad.Saved("VIEW")(0)("center"))
        Assert.Contains(Cad.Saved("PARTSIZE"), Function(s) s("name") = "450 mm" AndAlso s("diameter") = "450")
        Assert.Contains(Cad.Saved("NETWORK"), Function(n) n("name") = "Sanitary")
    End Sub

    <Fact>
    Public Sub EggShapedPipeIsLoweredByHalfItsHeight()
        Dim f = OpenPipes()
        f.comboPF.SelectedItem = "Egg Pipe"
        f.comboPS.SelectedItem = "600 x 900 mm" : f.comboPN.SelectedItem = "Storm"
        ' Cancelling the alignment prompt lays the pipe with no alignment, so the alignment field
        ' is saved empty.
        Cad.OnForm(Of C3D_CL.alignmentForm)(Sub(a) a.buttonCancel.PerformClick())
        Cad.Click(f.Button1)
        Dim pipe = Assert.Single(Cad.Saved("PIPE"))
        ' Half the 900 mm height is 0.45, and P1's first vertex at z 100 minus 0.45 gives 99.55.
        Assert.Equal("0,10,99.55", pipe("start"))
        Assert.Equal("", pipe("alignment"))
    End Sub

    <Fact>
    Public Sub SizesThatAreNoNumberAndMissingChoicesAreRefused()
        Dim f = OpenPipes()
        ' With nothing chosen, both Button1 and buttonAddSize give "Choose Pipe and Network".
        Cad.Click(f.Button1)
        Cad.Click(f.buttonAddSize)
        f.comboPF.SelectedItem = "Egg Pipe"
        Cad.Answers.Enqueue("600")
        ' The width 600 is accepted, but the height "tall" is no number, so the size is refused
        ' and the list keeps only the existing size.
        Cad.Answers.Enqueue("tall")
        Cad.Click(f.buttonAddSize)
        Assert.Equal({"Choose Pipe and Network", "Choose Pipe and Network", "An error occurred while creating new part size."}, Cad.Messages)
        Assert.Equal({"600 x 900 mm"}, f.comboPS.Items.Cast(Of String))
    End Sub
End Class
