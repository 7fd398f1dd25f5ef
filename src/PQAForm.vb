' Audits a Civil 3D surface against the points of a chosen point group, writing the results to a
' CSV report and drawing coloured circles in model space. On load, the form collects every
' model-space survey figure into sfColl. It also fills the surface and point-group combo boxes,
' keeping name-to-ObjectId maps in sud and pgd. For each point, the button handler compares the
' point's elevation with the surface and with the nearest survey figure found by
' GetClosestSurveyFigure, grades both differences with GetFlag, and draws a symbol through
' insertSymbol. GetFlag reads the tolerance text boxes directly, so it relies on the inputs the
' handler has already parsed.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput


Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Public Class PQAForm

    ''' <summary>
    ''' Maps each point-group name shown in comboPG to its ObjectId so the click handler can turn
    ''' the selected text back into an object. Dictionary.Add throws on a repeated name, which would
    ''' end the load loop.
    ''' </summary>
    Public pgd As New Dictionary(Of String, ObjectId)
    ''' <summary>
    ''' Surface names shown in comboSurfaces mapped to their ObjectIds, filled the same way as pgd.
    ''' </summary>
    Public sud As New Dictionary(Of String, ObjectId)

    ''' <summary>
    ''' initSurveyFigureList must run here before any audit, because GetClosestSurveyFigure walks
    ''' sfColl without checking it for Nothing.
    ''' </summary>
    Private Sub PQAForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Populate the form's combo boxes with surveyfigure, surface, and pointgroup names
        initSurveyFigureList()

        ' find the MDI active document and create a reference to the database
        Dim db As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        db = doc.Database

        ' create a reference to the active Civil 3D document
        Dim civDoc As CivilDocument = CivilApplication.ActiveDocument

        Dim pg As PointGroup
        Dim pgId As ObjectId

        Dim s As Autodesk.Civil.DatabaseServices.Surface
        Dim sid As ObjectId

        Using trans As Transaction = db.TransactionManager.StartTransaction

            'Show Surfaces in combo box
            For Each sid In civDoc.GetSurfaceIds
                s = trans.GetObject(sid, OpenMode.ForRead)
                comboSurfaces.Items.Add(s.Name)
                sud.Add(s.Name, sid)
            Next

            'Show PointGroups in combo box
            For Each pgId In civDoc.PointGroups
                pg = trans.GetObject(pgId, OpenMode.ForRead)
                comboPG.Items.Add(pg.Name)
                pgd.Add(pg.Name, pgId)
            Next

            trans.Commit()
        End Using
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'Set tolerance data
        Dim mDist As Double = 0
        Dim approx1 As Double = 0
        Dim approx2 As Double = 0
        Dim approx3 As Double = 0
        Dim approx4 As Double = 0
        ' And, unlike AndAlso, evaluates every TryParse, so each variable is filled even after an
        ' earlier failure; any single failure sets d to False.
        Dim d As Boolean = (Double.TryParse(txtMaxDist.Text, mDist) And Double.TryParse(txtTol1.Text, approx1) And Double.TryParse(txtTol2.Text, approx2) And Double.TryParse(txtTol3.Text, approx3) And Double.TryParse(txtTol4.Text, approx4))
        If d Then
            'continue
        Else
            MessageBox.Show("Input invalid.")
            Exit Sub
        End If

        'Get Active Database & Document
        Dim db As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim civDoc As CivilDocument = CivilApplication.ActiveDocument

        'Initialize Report File
        Dim desktopLoc As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ' The date format escapes the slash so it stays literal whatever the culture's date
        ' separator is. The four tolerances are echoed as the thresholds for one to four
        ' asterisks.
        Dim S As String = "MTO DTM QUALITY ASSURANCE REPORT" & vbCrLf & "Path:," & doc.Name & vbCrLf & "Date:," & DateTime.Now.ToString("MM\/dd\/yyyy HH:mm") & vbCrLf & "Flags:,> " & approx1 & " *, > " & approx2 & " **, > " & approx3 & " ***, > " & approx4 & " ****" & vbCrLf & "Search Radius:," & txtMaxDist.Text & vbCrLf & "Point, Code, Easting, Northing, Elevation, DTM Elevation, Delta, Nearest Feature, Distance, Feature Elevation, Delta" & vbCrLf

        'Validate form input
        If Not sud.ContainsKey(comboSurfaces.Text) Or Not pgd.ContainsKey(comboPG.Text) Then
            MessageBox.Show("Please select a Surface and a Point Group.")
            Exit Sub
        End If

        Using trans As Transaction = db.TransactionManager.StartTransaction
            'Set point group reference
            Dim pg As PointGroup
            pg = trans.GetObject(pgd.Item(comboPG.Text), OpenMode.ForRead)
            ' Update refreshes the group's membership from its query before GetPointNumbers is
            ' read, so recently added points are included.
            pg.Update()

            'Set surface reference
            Dim surf As Autodesk.Civil.DatabaseServices.Surface
            surf = trans.GetObject(sud.Item(comboSurfaces.Text), OpenMode.ForRead)

            'Intialize variables for loop
            Dim closedist As Double = 0
            Dim closeelev As Double = 0
            Dim out As String = ""
            Dim negative As String = ""
            Dim nearestSF As String
            Dim nfromSurface As Double
            Dim nsfelev As Double
            Dim compsfelev As Double
            Dim compnsfelev As Double
            Dim flag As String = ""

            ' Point numbers are unsigned; the loop narrows them to Integer and CUInt widens them
            ' again for the lookup.
            For Each num As Integer In pg.GetPointNumbers
                Dim p As CogoPoint = trans.GetObject(civDoc.CogoPoints.GetPointByPointNumber(CUInt(num)), OpenMode.ForRead)

                'Set closest surface distances
                Try
                    ' Any exception from the elevation lookup, such as a point outside the
                    ' surface, falls to the Catch, which writes zeros and "(Off DTM)" instead of
                    ' stars. Worked case with tolerances 0.05, 0.10, 0.20 and 0.30: a point at
                    ' 101.250 over a surface at 101.100 gives 0.150, GetFlag returns 2, and the
                    ' flag is "**".
                    nfromSurface = Math.Round(surf.FindElevationAtXY(p.Easting, p.Northing), 3)
                    compsfelev = Math.Round(p.Elevation - nfromSurface, 3)
                    flag = StrDup(GetFlag(Math.Abs(compsfelev)), "*")
                Catch ex As Exception
                    nfromSurface = 0
                    compsfelev = 0
                    flag = "(Off DTM)"
                End Try

                'Set closest sufeyfigure distance
                Dim sfid As ObjectId
                sfid = GetClosestSurveyFigure(p.Location)

                ' Without a figure in reach the feature columns are blanked below, as past the
                ' search radius.
                Dim sdd As SurveyFigure = Nothing
                If Not sfid.IsNull Then sdd = trans.GetObject(sfid, OpenMode.ForRead)

                Dim rPoint As Point3d = p.Location
                If sdd IsNot Nothing Then rPoint = sdd.GetClosestPointTo(p.Location, False)
                Dim nsfd As Double
                ' Only horizontal distance counts; the figure's Z at its closest point becomes the
                ' feature elevation compared with the point.
                nsfd = Math.Round(((p.Location.X - rPoint.X) ^ 2 + (p.Location.Y - rPoint.Y) ^ 2) ^ 0.5, 3)
                nsfelev = Math.Round(rPoint.Z, 3)
                compnsfelev = Math.Round(p.Elevation - nsfelev, 3)

                'Check for flag
                Dim fromSFflag As String
                fromSFflag = StrDup(GetFlag(Math.Abs(compnsfelev)), "*")

                'Assign nearestfeatures for report file and nearestpoints for annotation file
                Dim clo As Double = nsfd
                Dim fr As String = fromSFflag
                Dim el As Double = nsfelev
                Dim cepl As Double = compnsfelev
                nearestSF = If(sdd Is Nothing, "", sdd.Name)
                ' The radius text is converted for the comparison. Past the radius, the flag,
                ' elevation and delta are zeroed but the figure name and distance remain; with
                ' radius 5 and distance 7.2 the row reads name, 7.2, 0, 0.
                If clo > txtMaxDist.Text Or sdd Is Nothing Then
                    fr = ""
                    el = 0
                    cepl = 0
                End If
                ' Eleven values match the header's eleven columns. Both deltas carry their
                ' asterisks appended, as in 0.15**.
                S = S & String.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}" & vbCrLf, p.PointNumber, p.RawDescription, Math.Round(p.Easting, 3), Math.Round(p.Northing, 3), Math.Round(p.Elevation, 3), nfromSurface, compsfelev & flag, nearestSF, clo, el, cepl & fr)
                ' Northing goes first because insertSymbol takes n before e. The circle's radius
                ' is the search-radius text, and the surface flag, not the feature flag, picks its
                ' colour. The circle is written in a transaction nested inside this one, so it is
                ' kept when this transaction commits.
                insertSymbol(p.Northing, p.Easting, flag, txtMaxDist.Text)
            Next
            trans.Commit()
        End Using

        'Save Report File
        Dim save As New SaveFileDialog
        save.Filter = "CSV|*.csv"
        save.Title = "Surface Audit Report File"
        save.InitialDirectory = desktopLoc
        ' Cancelling leaves FileName empty and exits without writing, although the circles have
        ' already been committed.
        save.ShowDialog()
        If save.FileName = "" Then
            Exit Sub
        End If
        Try
            Using sw As New System.IO.StreamWriter(save.FileName)
                sw.Write(S)
                MessageBox.Show("Created file: " & save.FileName)
                ' The form closes while the writer is still open. The text is flushed when Using
                ' ends, and only then is the file handed to the shell to open.
                Me.Close()
            End Using
            Process.Start(save.FileName)
        Catch ex As Exception
            MessageBox.Show("Unable to write file.")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Adds one circle to model space per call, in its own locked transaction. Parameters are
    ''' Object, so the radius text and coordinates are converted on assignment. Colour follows the
    ''' AutoCAD Color Index: "*" gives 7, "**" 3, "***" 2 and "****" 1. Any other string, including
    ''' an empty flag and "(Off DTM)", gives 8.
    ''' </summary>
    Public Function insertSymbol(ByVal n As Object, ByVal e As Object, ByVal f As Object, ByVal d As Object)
        'Get Active Database
        Dim db As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim civDoc As CivilDocument
        civDoc = CivilApplication.ActiveDocument

        'Begin autocad transaction
        Using loc As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction
                'Open BlockTable & BlockTableRecord
                Dim bt As BlockTable
                bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord
                ' Model space is opened for write because the new circle is appended to it.
                btr = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                'Create Circle Object
                Dim c As New Circle

                'Set Circle properties and values
                c.Center = New Autodesk.AutoCAD.Geometry.Point3d(e, n, 0)
                c.Radius = d

                'Set Symbol Color, based on flagging schema
                Select Case f
                    Case Is = "*"
                        c.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)
                    Case Is = "**"
                        c.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 3)
                    Case Is = "***"
                        c.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 2)
                    Case Is = "****"
                        c.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 1)
                    Case Else
                        c.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 8)
                End Select

                'Append object to database
                btr.AppendEntity(c)
                ' Registering the circle with the transaction is what lets the commit keep it.
                trans.AddNewlyCreatedDBObject(c, True)
                trans.Commit()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Scans every COGO point and returns the one horizontally nearest to pt, skipping points at
    ''' zero distance so a point at pt itself is not returned. The result stays a null ObjectId when
    ''' no point lies closer than 100000 units. Points that throw while being measured are skipped.
    ''' </summary>
    Public Function GetClosestCogoPoint(ByVal pt As Point3d) As ObjectId
        'Set transaction variables
        Dim db As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim civDoc As CivilDocument
        civDoc = CivilApplication.ActiveDocument

        'Initialize Variables
        Dim ClosestCP As New ObjectId
        Dim closestDist As Double = 100000

        'Begin autocad transaction
        Using loc As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction

                'Open BlockTable & BlockTableRecord
                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                For Each cgPtId As ObjectId In civDoc.CogoPoints
                    Dim cgpt As CogoPoint = trans.GetObject(cgPtId, OpenMode.ForRead)
                    Try
                        Dim dist As Double = (((cgpt.Location.X - pt.X) ^ 2) + ((cgpt.Location.Y - pt.Y) ^ 2)) ^ 0.5
                        If dist > 0 Then
                            If dist < closestDist Then
                                closestDist = dist
                                ClosestCP = cgPtId
                            End If
                        End If
                    Catch
                    End Try
                Next cgPtId
            End Using
        End Using

        Return ClosestCP
    End Function

    ''' <summary>
    ''' Returns the figure in sfColl whose closest point, found without extending the figure, lies
    ''' horizontally nearest to pt. Because the search starts at 100000, figures farther away are
    ''' never chosen, and any figure that throws is skipped. If none qualifies, the null ObjectId is
    ''' returned, which the click handler tests with IsNull.
    ''' </summary>
    Public Function GetClosestSurveyFigure(ByVal pt As Point3d) As ObjectId

        'Initialize Variables
        Dim ClosestCF As New ObjectId
        Dim closestDist As Double = 100000

        'Set transaction variables
        Dim db As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim civDoc As CivilDocument
        civDoc = CivilApplication.ActiveDocument

        'Begin autocad transaction
        Using loc As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction

                'Open BlockTable & BlockTableRecord
                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                For Each sfid As ObjectId In sfColl
                    Dim sf As SurveyFigure = trans.GetObject(sfid, OpenMode.ForRead)

                    Try
                        Dim rPoint As Point3d = sf.GetClosestPointTo(pt, False)
                        Dim dist As Double = (((rPoint.X - pt.X) ^ 2) + ((rPoint.Y - pt.Y) ^ 2)) ^ 0.5
                        If dist < closestDist Then
                            closestDist = dist
                            ClosestCF = sfid
                        End If
                    Catch
                    End Try
                Next
                trans.Commit()
            End Using
        End Using
        Return ClosestCF
    End Function

    ''' <summary>
    ''' Grades an absolute difference against the four tolerance boxes, converting their text at
    ''' each comparison; the result is the number of asterisks. A difference of exactly 0 matches no
    ''' branch and returns the Integer default of 0, the same as a difference within tolerance 1.
    ''' Boundaries fall in the lower band: with tolerances 0.05 and 0.10, a difference of 0.10
    ''' returns 1.
    ''' </summary>
    Public Function GetFlag(ByVal dist) As Integer
        'Returns Flag Value
        If dist > 0 And dist <= txtTol1.Text Then
            Return 0
        End If
        If dist > txtTol1.Text And dist <= txtTol2.Text Then
            Return 1
        End If
        If dist > txtTol2.Text And dist <= txtTol3.Text Then
            Return 2
        End If
        If dist > txtTol3.Text And dist <= txtTol4.Text Then
            Return 3
        End If
        If dist > txtTol4.Text Then
            Return 4
        End If
    End Function

    ''' <summary>
    ''' Filled once when the form loads and not refreshed afterwards, so figures drawn later are not
    ''' searched until the form is opened again.
    ''' </summary>
    Private sfColl As ObjectIdCollection

    Public Sub initSurveyFigureList()

        'Initialize SurveyFigure List
        sfColl = New ObjectIdCollection

        'Set transaction variables
        Dim db As Database
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        db = doc.Database
        Dim civDoc As CivilDocument
        civDoc = CivilApplication.ActiveDocument

        'Begin autocad transaction
        Using loc As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction

                'Open BlockTable & BlockTableRecord
                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                ' Testing each ObjectClass against the SurveyFigure runtime class picks out
                ' figures without opening every model-space entity. Figures outside model space
                ' are not collected.
                Dim sfRxClass As Autodesk.AutoCAD.Runtime.RXClass = Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(SurveyFigure))

                For Each objId As ObjectId In btr
                    If objId.ObjectClass.IsDerivedFrom(sfRxClass) Then
                        sfColl.Add(objId)
                    End If
                Next
                trans.Commit()
            End Using
        End Using

        ' An empty collection only warns: the audit still runs, and every point gets a blank
        ' feature name, flag, elevation and delta.
        If sfColl.Count = 0 Then
            MessageBox.Show("Did not find any survey figures.")
        End If
    End Sub

End Class
