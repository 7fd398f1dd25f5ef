' Turns survey figures in model space into Civil 3D pipes, one figure at a time. On load it
' gathers the figures and fills the network and parts-list combo boxes. Each name is stored in a
' dictionary that maps it to its ObjectId, so later handlers look objects up by the combo text.
' Choosing a parts list fills its pipe part families, and choosing a family fills its sizes. The
' scroll bar picks which figure is shown, and Button1 adds a straight pipe along that figure to
' the chosen network, lowered by half the size's inner height. The other buttons add a part size
' or create a network, then reload the list they changed.
Imports System.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.AutoCAD.EditorInput
Public Class Pipes
    ''' <summary>
    ''' Taken from the active drawing when the form is created, so every handler works on that
    ''' drawing even if another one becomes active later.
    ''' </summary>
    Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
    Dim acCurDb As Database = acDoc.Database
    Dim doc As CivilDocument = CivilApplication.ActiveDocument
    Dim ed As Editor = acDoc.Editor

    ''' <summary>
    ''' Handlers look up ids with a combo box's current Text, so that text must match a loaded name
    ''' or Item throws; names must also be unique within each list, because Add throws on a repeated
    ''' key.
    ''' </summary>
    Dim pld As New Dictionary(Of String, ObjectId) 'create empty dictionary for parts list names
    Dim pfd As New Dictionary(Of String, ObjectId) 'create empty dictionary for part family names
    Dim psd As New Dictionary(Of String, ObjectId) 'create empty dictionary for part size names
    Dim pnd As New Dictionary(Of String, ObjectId) 'create empty dictionary for pipe network names
    ''' <summary>
    ''' Filled by findPipeFigures; the scroll bar value is an index into it.
    ''' </summary>
    Dim pipeFigures As ObjectIdCollection 'collection of all pipe figures


    ''' <summary>
    ''' Shows the alignment picker modally and returns its chosen id on OK; on any other result the
    ''' function returns its default, ObjectId.Null, which Button1_Click treats as no alignment.
    ''' </summary>
    Public Function SelectAlignment() As ObjectId
        Dim alignDialog As New alignmentForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(alignDialog)
        If alignDialog.DialogResult = Forms.DialogResult.OK Then
            SelectAlignment = alignDialog.OID
        End If
    End Function

    Private Sub zoomtoPipe()
        ' The scroll bar is zero-based, so adding one gives a count for the user: value 2 with
        ' Maximum 4 shows "3 of 5".
        LabelPipes.Text = barPipes.Value + 1 & " of " & barPipes.Maximum + 1
        Dim acViewCenter As Point2d
        Dim oid As ObjectId
        Dim sf As SurveyFigure
        Dim acView As ViewTableRecord
        Try
            ' With no figures the index fails, the empty Catch swallows the error and the view
            ' stays where it was.
            oid = pipeFigures.Item(barPipes.Value)
            sf = oid.Open(OpenMode.ForRead)
            ' The view centres on the midpoint of the figure's two ends in a 20 by 20 window; a
            ' figure from (0,0) to (10,4) centres at (5,2).
            acViewCenter = New Point2d((sf.StartPoint.X + sf.EndPoint.X) / 2, _
                   (sf.StartPoint.Y + sf.EndPoint.Y) / 2)

            ' Create a ViewTableRecord
            ' object named acView
            acView = New ViewTableRecord()

            ' Set the center of acView to
            ' acViewCenter
            acView.CenterPoint = acViewCenter

            ' Set the width of the view
            acView.Width = 20

            ' Set the height of the view
            acView.Height = 20

            ' Set the current database view
            ' according to acView
            acDoc.Editor.SetCurrentView(acView)
            sf.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Collects the survey figures of model space and sets the scroll bar so that scrolling reaches
    ''' each of them once.
    ''' </summary>
    Private Sub findPipeFigures()
        pipeFigures = New ObjectIdCollection
        Dim sfRxClass As Autodesk.AutoCAD.Runtime.RXClass = Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(SurveyFigure))
        Using DBTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim bt As BlockTable = DBTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = DBTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each objId As ObjectId In btr
                If objId.ObjectClass.IsDerivedFrom(sfRxClass) Then pipeFigures.Add(objId)
            Next
        End Using
        ' Scrolling stops at Maximum - LargeChange + 1, so with LargeChange 1 the values 0 to
        ' Maximum are the figures' indexes.
        barPipes.LargeChange = 1
        ' Math.Max keeps Maximum at zero when no figures exist; five figures give Maximum 4.
        barPipes.Maximum = Math.Max(pipeFigures.Count - 1, 0)
    End Sub

    Private Sub getNetworks()
        comboPN.Items.Clear() 'clear list in case it is reloaded
        pnd.Clear() 'clear list in case it is reloaded

        Using DocLock As DocumentLock = acDoc.LockDocument

            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Dim pn As Network
                ' Each network's name becomes both the visible combo item and the key to its id in
                ' pnd.
                For Each item In doc.GetPipeNetworkIds
                    pn = DBTrans.GetObject(item, OpenMode.ForWrite)

                    comboPN.Items.Add(pn.Name)
                    pnd.Add(pn.Name, item)
                Next
            End Using
        End Using
    End Sub

    Private Sub Pipes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Figures are gathered first, so the enable check at the end sees the final count.
        Call findPipeFigures()
        ' Start a transaction.
        Using DocLock As DocumentLock = acDoc.LockDocument
            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                ' getNetworks opens its own lock and transaction, which nest inside the ones
                ' opened here.
                getNetworks()
                Dim pl As Autodesk.Civil.DatabaseServices.Styles.PartsList
                For Each item In doc.Styles.PartsListSet
                    pl = DBTrans.GetObject(item, OpenMode.ForWrite)
                    comboPL.Items.Add(pl.Name) 'Add to parts list combobox
                    pld.Add(pl.Name, item) 'Add to dictionary

                Next
                DBTrans.Commit()
            End Using
        End Using
        ' Button1 stays disabled unless at least one figure was found, since it indexes
        ' pipeFigures by the scroll bar value.
        If pipeFigures.Count > 0 Then Button1.Enabled = True
    End Sub

    Private Sub comboPL_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboPL.SelectedIndexChanged
        comboPF.Items.Clear() 'clear list in case table is reloaded
        pfd.Clear() 'clear list in case table is reloaded

        Using DocLock As DocumentLock = acDoc.LockDocument
            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Dim pl As Autodesk.Civil.DatabaseServices.Styles.PartsList
                pl = DBTrans.GetObject(pld.Item(comboPL.Text), OpenMode.ForWrite)

                Dim pfIDs As ObjectIdCollection
                ' Only families in the pipe domain of the chosen list are offered; nothing is
                ' changed, so this transaction ends without a Commit.
                pfIDs = pl.GetPartFamilyIdsByDomain(DomainType.Pipe)

                Dim pf As Autodesk.Civil.DatabaseServices.Styles.PartFamily
                Dim oid As ObjectId
                For Each item In pfIDs
                    oid = item
                    pf = DBTrans.GetObject(oid, OpenMode.ForWrite)

                    comboPF.Items.Add(pf.Name)
                    pfd.Add(pf.Name, oid) 'Add to dictionary
                Next

            End Using
        End Using
    End Sub

    Private Sub comboPF_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboPF.SelectedIndexChanged
        comboPS.Items.Clear()
        psd.Clear() 'clear list in case table is reloaded
        Using DocLock As DocumentLock = acDoc.LockDocument
            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Dim pf As Autodesk.Civil.DatabaseServices.Styles.PartFamily
                pf = DBTrans.GetObject(pfd.Item(comboPF.Text), OpenMode.ForWrite)
                Dim ps As Autodesk.Civil.DatabaseServices.Styles.PartSize
                ' Sizes are read by index from 0 to PartSizeCount - 1, and each size's name keys
                ' its id in psd, which Button1_Click and getPartHeight read later.
                For i = 0 To pf.PartSizeCount - 1
                    ps = DBTrans.GetObject(pf.Item(i), OpenMode.ForWrite)
                    comboPS.Items.Add(ps.Name)
                    psd.Add(ps.Name, pf.Item(i))
                Next


            End Using
        End Using
    End Sub

    Private Sub comboPS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboPS.SelectedIndexChanged

    End Sub

    Private Sub buttonAddSize_Click(sender As Object, e As EventArgs) Handles buttonAddSize.Click
        ' Requires a family loaded from the current parts list; otherwise nothing is opened.
        If Not pfd.ContainsKey(comboPF.Text) Then MessageBox.Show("Choose Pipe and Network") : Exit Sub
        Using DocLock As DocumentLock = acDoc.LockDocument
            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Dim pf As Autodesk.Civil.DatabaseServices.Styles.PartFamily
                pf = DBTrans.GetObject(pfd.Item(comboPF.Text), OpenMode.ForWrite)
                ' The filter record starts from the family's parameters; only the values set below
                ' change before AddPartSize turns it into a new size.
                Dim ps As New SizeFilterRecord(pf) 'apply part family to sizefilterrecord
                If pf.SweptShape = SweptShapeType.Circular Then
                    Dim paramID As String
                    Dim paramValueString As String
                    Dim paramValue As Double
                    Try
                        paramID = ps.GetParamByContextAndIndex(PartContextType.PipeInnerDiameter, 0).Name 'find inner diameter parameter
                        paramValueString = InputBox("Enter inner diameter in mm") 'input inner diameter as string
                        ' The typed string is converted implicitly; empty or non-numeric input
                        ' throws here and lands in the Catch, so no size is added.
                        paramValue = paramValueString 'convert to double
                        ps.Item(paramID).Value = paramValue 'write parameter value to sizefilterrecord
                        pf.AddPartSize(ps) 'add sizefilterrecord values to part family as part size
                    Catch
                        MessageBox.Show("An error occurred while creating new part size.")
                    End Try
                End If
                ' Egg-shaped families need both inner width and height, asked in that order;
                ' families of any other shape get no new size, though the transaction still
                ' commits.
                If pf.SweptShape = SweptShapeType.EggShaped Then
                    Dim paramIDconduitW As String 'InsideWidth
                    Dim paramIDconduitH As String 'InsideHeight
                    Dim paramValueStringW As String
                    Dim paramValueStringH As String
                    Dim paramValueW As Double
                    Dim paramValueH As Double
                    Try
                        paramIDconduitH = ps.GetParamByContextAndIndex(PartContextType.PipeInnerHeight, 0).Name 'find inner height parameter
                        paramIDconduitW = ps.GetParamByContextAndIndex(PartContextType.PipeInnerWidth, 0).Name 'find inner width parameter
                        paramValueStringW = InputBox("Enter inner width in mm") 'input inner width as string
                        paramValueStringH = InputBox("Enter inner height in mm") 'input inner height as string
                        paramValueW = paramValueStringW 'convert to double
                        paramValueH = paramValueStringH 'convert to double
                        ps.Item(paramIDconduitW).Value = paramValueW 'write parameter value to sizefilterrecord
                        ps.Item(paramIDconduitH).Value = paramValueH 'write parameter value to sizefilterrecord
                        pf.AddPartSize(ps) 'add sizefilterrecord values to part family as part size
                    Catch
                        MessageBox.Show("An error occurred while creating new part size.")
                    End Try
                End If
                'Write the changes to the database.
                DBTrans.Commit()

            End Using
        End Using
        'Refresh combobox with new values
        Dim pf2 As PartFamily
        ' Re-reads the family's sizes in a fresh transaction so the list includes a size committed
        ' above, using the same steps as comboPF_SelectedIndexChanged.
        comboPS.Items.Clear()
        psd.Clear() 'clear list in case table is reloaded
        Using DocLock As DocumentLock = acDoc.LockDocument
            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                pf2 = DBTrans.GetObject(pfd.Item(comboPF.Text), OpenMode.ForWrite)
                Dim ps3 As Autodesk.Civil.DatabaseServices.Styles.PartSize
                For i = 0 To pf2.PartSizeCount - 1
                    ps3 = DBTrans.GetObject(pf2.Item(i), OpenMode.ForWrite)
                    comboPS.Items.Add(ps3.Name)
                    psd.Add(ps3.Name, pf2.Item(i))
                Next
            End Using
        End Using
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' All four choices must be non-empty before anything is read, because their texts are then
        ' used as dictionary keys.
        If comboPF.Text = "" Or comboPL.Text = "" Or comboPN.Text = "" Or comboPS.Text = "" Then
            MessageBox.Show("Choose Pipe and Network")
        Else
            Dim partHeight As Double = getPartHeight() 'get value and convert to double
            ' The scroll bar position selects which figure becomes the pipe.
            Dim oid As ObjectId = pipeFigures.Item(barPipes.Value())
            Using sf As SurveyFigure = oid.Open(OpenMode.ForRead)
            Using DocLock As DocumentLock = acDoc.LockDocument
                Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                    Dim pn As Network = DBTrans.GetObject(pnd.Item(comboPN.Text), OpenMode.ForWrite)
                    ' Both ends drop by half the part height: a figure at Z 100 with a 300 mm
                    ' diameter gives a height of 0.3, so the pipe ends sit at Z 99.85.
                    Dim pipeStart As New Point3d(sf.StartPoint.X, sf.StartPoint.Y, sf.StartPoint.Z - (partHeight / 2))
                    Dim pipeEnd As New Point3d(sf.EndPoint.X, sf.EndPoint.Y, sf.EndPoint.Z - (partHeight / 2))
                    Dim lineSegment As New LineSegment3d(pipeStart, pipeEnd)
                    Dim PipeID As ObjectId = ObjectId.Null
                    ' Adds a straight pipe of the chosen family and size; PipeID receives the new
                    ' pipe's id.
                    pn.AddLinePipe(pfd(comboPF.Text), psd(comboPS.Text), lineSegment, PipeID, False)
                    Dim newPipe As Pipe = DBTrans.GetObject(PipeID, OpenMode.ForWrite)

                    ' The alignment dialog opens while the transaction is still open, so the pipe
                    ' is committed only after the user closes it.
                    Dim alignmentId As ObjectId = SelectAlignment() 'open alignment selection dialog
                    If alignmentId <> Nothing Then
                        newPipe.RefAlignmentId = alignmentId
                    End If
                    newPipe.Description = comboDesc.Text
                    DBTrans.Commit()
                End Using
            End Using
            End Using
            ' Returns keyboard focus to the drawing after the pipe is committed.
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        End If
    End Sub
    Private Sub barPipes_Scroll(sender As Object, e As Forms.ScrollEventArgs) Handles barPipes.Scroll
        ' Each scroll moves the view to the figure at the new position.
        zoomtoPipe()
    End Sub

    ''' <summary>
    ''' Height comes from the chosen size's data record, divided by 1000 so that 300 becomes 0.3:
    ''' the inner diameter for circular families, the inner height for egg-shaped ones, and 0 for
    ''' any other shape.
    ''' </summary>
    Private Function getPartHeight() As Double
        Dim partHeight As Double
        Using DocLock As DocumentLock = acDoc.LockDocument
            Using DBTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Dim ps As PartSize = DBTrans.GetObject(psd.Item(comboPS.Text), OpenMode.ForWrite)
                Dim pf As PartFamily = DBTrans.GetObject(pfd.Item(comboPF.Text), OpenMode.ForWrite)
                If pf.SweptShape = SweptShapeType.Circular Then
                    partHeight = ps.SizeDataRecord.GetDataFieldBy(PartContextType.PipeInnerDiameter).Value / 1000
                End If
                If pf.SweptShape = SweptShapeType.EggShaped Then
                    partHeight = ps.SizeDataRecord.GetDataFieldBy(PartContextType.PipeInnerHeight).Value / 1000
                End If
                DBTrans.Commit()
            End Using
        End Using
        Return partHeight
    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Using DocLock As DocumentLock = acDoc.LockDocument
            ' An empty answer, which is also what InputBox returns on Cancel, creates nothing.
            Dim NetName As String = InputBox("Enter network name")
            If NetName <> "" Then
                Dim pnID As ObjectId
                Try
                    pnID = Network.Create(doc, NetName)
                Catch
                    MessageBox.Show("Error creating network.")
                End Try
                ' A failed creation only shows a message; the network list is reloaded either way.
                getNetworks()
            End If

        End Using
    End Sub


End Class
