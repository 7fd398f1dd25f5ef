' Registers AutoCAD commands that each open one of the add-in's forms as a modeless dialog, so the
' command ends while the form stays open and drawing work can go on. Every call builds a new form
' instance, so repeating a command opens another window instead of reusing an open one.
Imports System.Runtime.InteropServices
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Customization
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Windows


Public Class ClassFormBuilder
    ''' <summary>
    ''' Has no CommandMethod attribute, so it runs only when called directly, not from a typed
    ''' command.
    ''' </summary>
    Public Shared Sub helpform()
        Dim helpFRM As New helpForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(helpFRM)
    End Sub
    <CommandMethod("checkcl")>
    Public Shared Sub CLForm()
        Dim clFMR As New CheckCLForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(clFMR)
    End Sub
    <CommandMethod("staoff")>
    Public Shared Sub SOForm()
        Dim soFMR As New staoffsetForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(soFMR)
    End Sub
    ''' <summary>
    ''' The trailing underscore is line continuation, tying the attribute to the method below.
    ''' </summary>
    <CommandMethod("dbd")> _
    Public Shared Sub DrawBearingDistance()
        Dim dbdfrm As New DBD
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(dbdfrm)
    End Sub
    ''' <summary>
    ''' OpenGPSForm and IESCAD are not Shared, so AutoCAD creates an instance of this class to run
    ''' them; the Shared commands need none.
    ''' </summary>
    <CommandMethod("gps")>
    Public Sub OpenGPSForm()
        Dim gpsFRM As New GPSForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(gpsFRM)
    End Sub
    <CommandMethod("fri")>
    Public Shared Sub InsertFRI()
        Dim friForm As New ImageryForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(friForm)
    End Sub
    <CommandMethod("qa")>
    Public Shared Sub qa()
        Dim qaForm As New QAForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(qaForm)
    End Sub
    <CommandMethod("pqa")>
    Public Shared Sub pqa()
        Dim pqaForm As New PQAForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(pqaForm)
    End Sub
    <CommandMethod("mto")>
    Public Sub IESCAD()
        Dim iesForm As New IESCADForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(iesForm)
    End Sub
    <CommandMethod("consp")>
    Public Shared Sub controlspacing()
        Dim consForm As New distForm
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(consForm)
    End Sub


End Class
