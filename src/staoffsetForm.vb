Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The Control Spacing Report window with another report: each point of the group as an
''' HVRecord with its station and offset against the alignment, sorted by station.
''' </summary>
Public Class staoffsetForm

    Protected Overrides Sub buttonCreate_Click(sender As Object, e As EventArgs)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim cDoc As CivilDocument = CivilApplication.ActiveDocument
        If Not ald.ContainsKey(comboAlign.Text) Or Not pgd.ContainsKey(comboPG.Text) Then
            MessageBox.Show("Please select an Alignment and a Point Group.")
            Exit Sub
        End If
        Dim records As New List(Of C3D.HVRecord)
        Using trans As Transaction = doc.Database.TransactionManager.StartTransaction
            Dim align As Alignment = trans.GetObject(ald(comboAlign.Text), OpenMode.ForRead)
            Dim pointGroup As PointGroup = trans.GetObject(pgd(comboPG.Text), OpenMode.ForRead)
            For Each p As UInteger In pointGroup.GetPointNumbers
                Dim point As CogoPoint = trans.GetObject(cDoc.CogoPoints.GetPointByPointNumber(p), OpenMode.ForRead)
                Dim station, offset As Double
                Try
                    align.StationOffset(point.Easting, point.Northing, station, offset)
                Catch
                    ' A point that the alignment cannot take is left out of the report.
                    Continue For
                End Try
                records.Add(New C3D.HVRecord With {.Point = point.PointNumber, .Station = align.GetStationStringWithEquations(station),
                    .RawStation = station, .Offset = Math.Round(offset, 3), .Northing = point.Northing, .Easting = point.Easting,
                    .Elevation = point.Elevation, .Description = point.RawDescription})
            Next
        End Using
        records.Sort(Function(x, y) x.RawStation.CompareTo(y.RawStation))
        Try
            Using writer As New System.IO.StreamWriter(txtFN.Text)
                ' The header names HVRecord's columns in GetCSVLine's order.
                writer.Write("Point,ID,Station,Northing,Easting,Elevation,Offset,Description,Parameter1,Parameter2,Parameter3" & vbNewLine)
                For Each record In records
                    writer.Write(record.GetCSVLine())
                Next
            End Using
            MessageBox.Show("Created file: " & txtFN.Text)
        Catch
            MessageBox.Show("Unable to write file.")
        End Try
    End Sub

End Class
