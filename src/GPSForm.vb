' Reads NMEA sentences from a serial GPS receiver on a worker thread, converts each GGA position
' from LL84 latitude and longitude into the drawing's coordinate system, and moves a marker circle
' in model space to that spot. With test mode checked, each RMC sentence instead produces a random
' position. Data flows from watchPort through SetTxtBox into the latitude, longitude, easting and
' northing text boxes. drawloc, zoomto, GetStationOffset and the label button then read those text
' boxes back, so the text boxes are the shared state between threads and methods. Form load must
' run before drawloc, because it creates the circle whose id drawloc reopens. Turning recording on
' must create the track polyline before drawloc can add vertices to it.
#Region "Imports"

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports System.IO
Imports System.IO.Ports
Imports Autodesk.Civil.ApplicationServices
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports OSGeo.MapGuide
Imports Autodesk.AutoCAD.ApplicationServices

#End Region

Public Class GPSForm

#Region "Variables"

    ''' <summary>
    ''' The marker circle is created on load; cid is its id, which drawloc uses to reopen it in a
    ''' fresh transaction on every update.
    ''' </summary>
    Public circ As Autodesk.AutoCAD.DatabaseServices.Circle
    Public cid As ObjectId
    ''' <summary>
    ''' The track polyline is created when recording is switched on; trackpolyid lets drawloc reopen
    ''' it for each new vertex.
    ''' </summary>
    Public trackpoly As Autodesk.AutoCAD.DatabaseServices.Polyline
    Public trackpolyid As Autodesk.AutoCAD.DatabaseServices.ObjectId
    ''' <summary>
    ''' The worker thread is created once on load and started by the connect button; a Thread object
    ''' cannot be started twice.
    ''' </summary>
    Dim trd As Thread
    ''' <summary>
    ''' The last GGA position, in signed decimal degrees.
    ''' </summary>
    Dim lat As Double
    Dim lng As Double
    Dim port As SerialPort
    ''' <summary>
    ''' Captured when the form is constructed, so every drawing operation here targets that
    ''' document, even if another document becomes active later.
    ''' </summary>
    Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim workingpath As String

#End Region

#Region "Main Form"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        workingpath = Environment.ExpandEnvironmentVariables("%appdata%\Autodesk\ApplicationPlugins")
    End Sub

    ''' <summary>
    ''' Shows the drawing's coordinate system code, prepares the thread and port without opening
    ''' anything, fills the alignment list, and adds the marker circle at the origin with radius 1.
    ''' </summary>
    Sub MainFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim db As Database = acDoc.Database
        Dim c3d As CivilDocument = CivilApplication.ActiveDocument
        Dim CoordSystemCode As String = c3d.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode
        txtProj.Text = CoordSystemCode

        trd = New Thread(AddressOf watchPort)
        port = New SerialPort

        ' List alignments in dropdown box
        Dim db2 As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        Dim alignmentIDs As ObjectIdCollection = doc.GetAlignmentIds
        ' Only reads are done here; the transaction is disposed without a commit, which is
        ' harmless for read-only access.
        Using acTrans2 As Transaction = db2.TransactionManager.StartTransaction()
            For Each id As ObjectId In alignmentIDs
                Dim ali As Alignment = acTrans2.GetObject(id, OpenMode.ForRead)
                ComboBox2.Items.Add(ali.Name)
            Next
        End Using

        'Locate point on map
        circ = New Circle
        circ.Center = New Point3d(0, 0, 0)
        circ.Radius = 1

        ' The form writes to the database from a UI event rather than a command, so the document
        ' must be locked first.
        Using acDocLock As DocumentLock = acDoc.LockDocument

            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord

                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                OpenMode.ForWrite)
                ' Keeping the id lets later updates reopen the circle after this transaction has
                ' closed.
                cid = acBlkTblRec.AppendEntity(circ)
                acTrans.AddNewlyCreatedDBObject(circ, True)

                ' Save the new object to the database
                acTrans.Commit()
            End Using
        End Using

    End Sub

#End Region

#Region "Stations and Alignments"

    Private Delegate Sub SetTxtBoxDelegate(tb As TextBox, txt As String)

    ''' <summary>
    ''' When watchPort calls this from the worker thread, it re-enters itself on the UI thread
    ''' through Invoke. Invoke waits for completion, so the text is set before the call returns,
    ''' which the read-backs in watchPort depend on. Numeric arguments are converted implicitly to
    ''' String.
    ''' </summary>
    Private Sub SetTxtBox(tb As TextBox, txt As String)
        If tb.InvokeRequired Then
            tb.Invoke(New SetTxtBoxDelegate(AddressOf SetTxtBox), tb, txt)
            Exit Sub
        End If
        tb.Text = txt
    End Sub

    ''' <summary>
    ''' Looks up the alignment named in the combo box and computes the station and offset of the
    ''' current easting and northing. Any exception is caught and reported on the command line,
    ''' including a name with no match, where AlignmentbyName returns Nothing and the call on ali
    ''' fails.
    ''' </summary>
    Private Sub GetStationOffset()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim c3d As CivilDocument = CivilApplication.ActiveDocument
        Dim sta, offset As Double
        Dim station As String
        If Not ComboBox2.Text = "" Then
            Dim Name As String = ComboBox2.Text
            Dim ali As Alignment
            Using acTrans As Transaction = db.TransactionManager.StartTransaction
                ali = AlignmentbyName(Name)
                Try
                    ' The text box strings are converted implicitly to Double, so non-numeric text
                    ' throws and lands in the Catch.
                    ali.StationOffset(textEasting.Text, textNorthing.Text, sta, offset)
                    station = ali.GetStationStringWithEquations(sta)
                    SetTxtBox(textStation, station)
                    SetTxtBox(textOffset, offset)
                Catch
                    doc.Editor.WriteMessage("Error station offset" & vbCrLf)
                End Try
                acTrans.Commit()
            End Using
        End If
    End Sub

#End Region

#Region "Read COM port"


    ''' <summary>
    ''' Runs for the life of the thread, polling BytesToRead. Characters are discarded until a '$'.
    ''' The next five characters form the header, for example GPGGA, and the body collects
    ''' everything up to '*'. The checksum after '*' is later skipped as ordinary non-'$'
    ''' characters.
    ''' </summary>
    Private Sub watchPort()
        Do
            If port.BytesToRead > 0 Then
                Dim char1 As String = Chr(port.ReadChar())
                If char1 = "$" Then
                    Dim gpsheader As String = ""
                    Dim gpscontent As String = ""
                    While Len(gpsheader) < 5
                        If port.BytesToRead > 0 Then
                            char1 = Chr(port.ReadChar())
                            gpsheader = gpsheader & char1
                        End If
                    End While
                    Do
                        If port.BytesToRead > 0 Then
                            char1 = Chr(port.ReadChar())
                            If char1 = "*" Then
                                Exit Do
                            Else
                                gpscontent = gpscontent & char1
                            End If
                        End If
                    Loop

                    ' Prepends the sentence, so the newest one is at the top of the log.
                    If cbNMEA.Checked Then
                        SetTxtBox(textBox1, gpsheader + gpscontent & vbCrLf & textBox1.Text)
                    End If
                    ' RMC sentences only take effect in test mode; no RMC fields are parsed.
                    If gpsheader = "GPRMC" Then
                        If cbTest.Checked Then
                            ' "48" + number performs numeric addition in VB, so with Rnd()
                            ' returning 0.5 this gives 48.0005. Latitude falls in [48, 48.001) and
                            ' longitude in [-93, -92.999).
                            SetTxtBox(textLat, CDbl("48" + (0.001 * Rnd())))
                            SetTxtBox(textLng, CDbl("-93" + (0.001 * Rnd())))

                            Dim projloc As Point3d
                            Try

                                ' Project expects X = longitude and Y = latitude. The values are
                                ' read back from the text boxes, so SetTxtBox must have set
                                ' them first.
                                projloc = Project(New Point3d(CDbl(textLng.Text), CDbl(textLat.Text), 0))

                                SetTxtBox(textEasting, projloc.X)
                                SetTxtBox(textNorthing, projloc.Y)

                                ' Invoke runs drawloc on the UI thread and blocks the worker until
                                ' the circle has moved.
                                Me.Invoke(New MethodInvoker(AddressOf drawloc))

                            Catch ex As System.Exception
                                Debug.Print(ex.Message)
                            End Try
                        End If
                    End If
                    If gpsheader = "GPGGA" Then
                        Dim arr As String()
                        ' The body starts with the comma that follows the header, so arr(0) is
                        ' empty, arr(1) is the time and arr(2) to arr(5) are latitude, N/S,
                        ' longitude and E/W.
                        arr = Split(gpscontent, ",")
                        If Not arr(2) Is "" Then
                            '5345.1400,N,00145.9999
                            Try
                                ' GGA latitude is ddmm.mmmm: the first two characters are degrees
                                ' and the rest are minutes divided by 60. For example, "5345.1400"
                                ' gives 53 + 45.14/60 = 53.7523, negated when the N/S field arr(3)
                                ' is S.
                                lat = If(arr(3) = "S", -1, 1) * (CDbl(Mid(arr(2), 1, 2)) _
                                        + CDbl(Mid(arr(2), 3, 7)) / 60)

                                ' Longitude is dddmm.mmmm with three degree digits. For example,
                                ' "00145.9999" gives 1 + 45.9999/60 = 1.7667, which becomes
                                ' -1.7667 when the E/W field arr(5) is W; east stays positive.
                                lng = If(arr(5) = "E", 1, -1) * (CDbl(Mid(arr(4), 1, 3)) _
                                        + CDbl(Mid(arr(4), 4, 7)) / 60)

                                SetTxtBox(textLat, lat)
                                SetTxtBox(textLng, lng)

                                Dim gpsloc As Point3d
                                ' The round trip through the text box uses the current culture on
                                ' both sides, so the value read back matches lat and lng.
                                gpsloc = Project(New Point3d(CDbl(textLng.Text), CDbl(textLat.Text), 0))

                                SetTxtBox(textEasting, gpsloc.X)
                                SetTxtBox(textNorthing, gpsloc.Y)
                                Me.Invoke(New MethodInvoker(AddressOf drawloc))

                            Catch
                                ' Any failure in parsing, projection or drawing is only printed to
                                ' debug output, and the loop moves on to the next sentence.
                                Debug.Print("Error projecting")
                            End Try
                        End If
                    End If

                End If

            End If
        Loop
    End Sub


#End Region

#Region "Draw location of current coordinates"
    ''' <summary>
    ''' Moves the marker circle to the easting and northing text and, while recording, adds that
    ''' point to the track. The two steps use separate transactions, so a recording failure does not
    ''' undo the circle move. Each transaction commits even after a caught error, and only the
    ''' changes made before the error are saved.
    ''' </summary>
    Public Sub drawloc()
        Dim acDb As Database = acDoc.Database

        Using acDocLock As DocumentLock = acDoc.LockDocument

            Using acTrans As Transaction = acDb.TransactionManager.StartTransaction()

                Try

                    circ = acTrans.GetObject(cid, OpenMode.ForWrite)

                    circ.Center = New Point3d(CDbl(textEasting.Text), CDbl(textNorthing.Text), 0)

                Catch
                    acDoc.Editor.WriteMessage("Drawloc circle error" & vbCrLf)
                End Try

                acTrans.Commit()

            End Using


        End Using

        ' If the polyline could not be created when recording was switched on, GetObject fails
        ' here and only a message is written.
        If cbRecord.Checked = True Then
            Using acDocLock As DocumentLock = acDoc.LockDocument

                Using acTrans As Transaction = acDb.TransactionManager.StartTransaction()

                    Try
                        trackpoly = acTrans.GetObject(trackpolyid, OpenMode.ForWrite)

                        ' Index 0 inserts at the front, so the polyline stores points newest
                        ' first. Zero bulge and widths give straight, thin segments.
                        trackpoly.AddVertexAt(0, New Point2d(CDbl(textEasting.Text), CDbl(textNorthing.Text)), 0, 0, 0)


                    Catch
                        acDoc.Editor.WriteMessage("Drawloc record error" & vbCrLf)
                    End Try

                    acTrans.Commit()

                End Using


            End Using
        End If


    End Sub

#End Region

#Region "Zoom to location of current coordinates"
    ''' <summary>
    ''' Centres the current view on the easting and northing, with width and height both set to the
    ''' trackbar value in drawing units, giving a square window. GetCurrentView returns a new
    ''' record, which is disposed after use.
    ''' </summary>
    Public Sub zoomto()
        Dim viewTbl As Autodesk.AutoCAD.DatabaseServices.ViewTableRecord
        viewTbl = acDoc.Editor.GetCurrentView

        With viewTbl
            .CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d(CDbl(textEasting.Text), CDbl(textNorthing.Text))
            .Width = trackBar1.Value
            .Height = trackBar1.Value
        End With
        acDoc.Editor.SetCurrentView(viewTbl)
        viewTbl.Dispose()

    End Sub
#End Region

#Region "Connect Button"
    Private Sub button1_Click(sender As Object, e As EventArgs) Handles button1.Click
        Try
            ' Takes the first four characters of the selection, so "COM3 - USB" gives "COM3".
            port.PortName = Mid(comboBox1.Text, 1, 4)
            ' Opens the port at 4800 baud with no parity and one stop bit; the data bits keep the
            ' SerialPort default of 8.
            port.BaudRate = 4800
            port.Parity = Parity.None
            port.StopBits = StopBits.One
            port.Open()
            ' As a foreground thread, the worker would keep the process alive, which is why
            ' FormClosing aborts it.
            trd.IsBackground = False
            trd.Start()
            ' Disabling the button prevents a second Start on the same thread. If Open fails, the
            ' thread never starts and the button stays enabled so the user can retry.
            button1.Enabled = False
        Catch ex As System.Exception
            Me.textBox1.Text = ex.Message

        End Try

    End Sub

#End Region

#Region "Form Closing"
    ''' <summary>
    ''' Aborts the reader before closing the port, so watchPort is not left polling a closed port.
    ''' </summary>
    Private Sub GPSForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If trd.IsAlive Then
            trd.Abort()
        End If
        If port.IsOpen Then
            port.Close()
        End If
    End Sub
#End Region

#Region "Refresh Alignments Combobox"

    ''' <summary>
    ''' Rebuilds the alignment list the same way as form load, picking up alignments added or
    ''' renamed since then.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ComboBox2.Items.Clear()
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        Dim alignmentIDs As ObjectIdCollection = doc.GetAlignmentIds
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In alignmentIDs
                Dim ali As Alignment = acTrans.GetObject(id, OpenMode.ForRead)
                ComboBox2.Items.Add(ali.Name)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' This returns Nothing when no alignment has the name. With duplicate names, the last match
    ''' found wins. Its transaction is committed into the caller's, so call this inside an open
    ''' transaction.
    ''' </summary>
    Private Function AlignmentbyName(ByVal name As String)
        ' The function has no As clause, so it returns Object, and the caller's assignment
        ' converts it to Alignment.
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim c3d As CivilDocument = CivilApplication.ActiveDocument
        Using acTrans As Transaction = db.TransactionManager.StartTransaction
            For Each id As ObjectId In c3d.GetAlignmentIds
                Dim ali As Alignment = acTrans.GetObject(id, OpenMode.ForRead)
                If ali.Name = name Then
                    AlignmentbyName = ali
                End If
            Next
            acTrans.Commit()
        End Using
    End Function

#End Region

#Region "Label Point"

    ''' <summary>
    ''' Adds a DBText at the current easting and northing, using the string typed into InputBox and
    ''' the default height. Cancel returns an empty string, so an empty label is still added.
    ''' Non-numeric coordinates are caught, and nothing is appended.
    ''' </summary>
    Private Sub button2_Click(sender As Object, e As EventArgs) Handles button2.Click
        Dim db As Database = acDoc.Database
        Dim acText As New DBText()

        Using acDocLock As DocumentLock = acDoc.LockDocument
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord

                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Try

                    acText.Position = New Point3d(CDbl(textEasting.Text), CDbl(textNorthing.Text), 0)
                    acText.TextString = InputBox("Text:")

                    acBlkTblRec.AppendEntity(acText)
                    acTrans.AddNewlyCreatedDBObject(acText, True)

                Catch
                    acDoc.Editor.WriteMessage("Error text label" & vbCrLf)
                End Try
                acTrans.Commit()
            End Using
        End Using

    End Sub


#End Region

#Region "Projection"
    ''' <summary>
    ''' Expects X as longitude and Y as latitude in LL84 and returns the point in the drawing's
    ''' coordinate system. A new transform is built on every call, so changing the drawing's zone
    ''' takes effect immediately.
    ''' </summary>
    Public Function Project(point_LL84 As Point3d) As Point3d
        Dim coord As MgCoordinate = Nothing
        Dim cs_transform As MgCoordinateSystemTransform = CSTransform()

        coord = cs_transform.Transform(point_LL84.X, point_LL84.Y)
        Return New Point3d(coord.X, coord.Y, coord.Z)
    End Function


    ''' <summary>
    ''' Builds the transform from LL84 to whatever coordinate system code the drawing currently has.
    ''' Creation errors propagate to Project's caller.
    ''' </summary>
    Private Function CSTransform() As MgCoordinateSystemTransform
        Dim c3d As CivilDocument = CivilApplication.ActiveDocument
        Dim CoordSystemCode As String = c3d.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode
        Debug.Print("Current CS: " + CoordSystemCode)

        Dim current_cs As MgCoordinateSystem
        Dim cs_factory As New MgCoordinateSystemFactory
        current_cs = cs_factory.CreateFromCode(CoordSystemCode)

        Dim transform As MgCoordinateSystemTransform = cs_factory.GetTransform(cs_factory.Create("LL84"), current_cs)

        Return transform
    End Function

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Zooms first, then redraws, so the view and the marker both reflect the text box values.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        zoomto()
        drawloc()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        GetStationOffset()
    End Sub

    ''' <summary>
    ''' Each time the box is checked, a new polyline starts and trackpolyid is replaced. Unchecking
    ''' only stops drawloc from adding vertices.
    ''' </summary>
    Private Sub cbRecord_CheckedChanged(sender As Object, e As EventArgs) Handles cbRecord.CheckedChanged
        If cbRecord.Checked = True Then

            Dim db As Database = acDoc.Database

            'Record track
            trackpoly = New Autodesk.AutoCAD.DatabaseServices.Polyline
            Try
                ' The first vertex is added before the polyline is appended. If the easting or
                ' northing text is not numeric, the empty Catch skips creation and trackpolyid is
                ' left unchanged.
                trackpoly.AddVertexAt(0, New Point2d(CDbl(textEasting.Text), CDbl(textNorthing.Text)), 0, 0, 0)

                Using acDocLock As DocumentLock = acDoc.LockDocument
                    Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                        Dim acBlkTbl As BlockTable
                        acBlkTbl = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim acBlkTblRec As BlockTableRecord

                        acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                        OpenMode.ForWrite)
                        trackpolyid = acBlkTblRec.AppendEntity(trackpoly)
                        acTrans.AddNewlyCreatedDBObject(trackpoly, True)

                        ' Save the new object to the database
                        acTrans.Commit()
                    End Using
                End Using
            Catch
            End Try

        End If
    End Sub

#End Region

End Class
