' Holds shared test routines for showing documents, plus data classes for a pay transparency
' summary. Prueba3 loads a PDF from a fixed local path into memory, wraps it in a viewer control
' and docks it as a new panel in the shared window's document group. Prueba5 reads a spreadsheet
' the same way and docks a captioned panel. Prueba4 hands the PDF path to Process.Start.
' ResumenTransparencia groups a description and a date with DetalleTransparencia rows, each
' holding one person's pay figures as preformatted text.
Imports System.IO
Imports bdParlamento
Imports DevExpress.XtraPrinting
Imports DevExpress.Drawing
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Docking

Public Class ProcesoseInformes
    Public Shared Function Prueba2() As String
        Return "Prueba 1"
    End Function

    Public Shared Sub Prueba3()
        Dim cbd = Utilidades.ObtieneCBD("")
        Dim conn As parlamentoEntities = Utilidades.NuevaConexion(cbd, CType(2, NivelLogs), "", "")

        ' Throws if the file is absent; the bytes back the stream the viewer reads.
        Dim byteData = File.ReadAllBytes("c:\tmp\prueba.pdf")

        Dim ms As MemoryStream = New MemoryStream(byteData)

        Dim viewer As New zendaVex.ucPDFViewer(ms)

        Dim dp2 As New DocumentPanel
        dp2.Caption = "listado de prueba"
        dp2.Content = viewer
        ' Closing removes the panel rather than hiding it, so each call docks a fresh one.
        dp2.ClosingBehavior = ClosingBehavior.ImmediatelyRemove

        ' The panel joins the group first, so the dock controller has it in the layout to
        ' activate.
        Comun.dwi.grupodoc.Add(dp2)
        Comun.dwi.DockLayoutManager1.DockController.Activate(dp2)
    End Sub

    Public Shared Sub Prueba4()
        Process.Start("c:\tmp\prueba.pdf")
    End Sub

    Public Shared Sub Prueba5()
        Dim byteData = File.ReadAllBytes("c:\tmp\prueba.xls")
        Dim ms As MemoryStream = New MemoryStream(byteData)


        Dim dp2 As New DocumentPanel
        dp2.Caption = "excel listado de prueba"
        dp2.ClosingBehavior = ClosingBehavior.ImmediatelyRemove

        Comun.dwi.grupodoc.Add(dp2)
        Comun.dwi.DockLayoutManager1.DockController.Activate(dp2)
    End Sub

End Class


Public Class ResumenTransparencia
    Public Property Descripcion As String
    ''' <summary>
    ''' Starts as an empty list, so rows can be added without creating one.
    ''' </summary>
    Public Property Detalles As New List(Of DetalleTransparencia)
    Public Property Fecha As DateTime
End Class

Public Class DetalleTransparencia
    Public Property Nombre As String
    Public Property idPersona As Integer = 0

    ''' <summary>
    ''' Unset pay items read "No percibe", and unset deductions and totals read "0,00" as
    ''' comma-decimal text.
    ''' </summary>
    Public Property RetribucionesBasicas As String = "No percibe"
    Public Property ExtraRetribucionesBasicas As String = "No percibe"
    Public Property ComplementoMensual As String = "No percibe"
    Public Property ExtraComplementoMensual As String = "No percibe"
    Public Property Trienios As String = "No percibe"
    Public Property ExtraTrienios As String = "No percibe"

    Public Property Sexenios As String = "No percibe"
    Public Property Quinquenios As String = "No percibe"
    Public Property ExtraQuinquenios As String = "No percibe"


    Public Property TotalIntegro As String = "No percibe"
    Public Property DedSegSocMutDerPas As String = "0,00"
    Public Property DedSegSoc As String = "0,00"
    Public Property DedMutDerPas As String = "0,00"
    Public Property DedIrpf As String = "0,00"
    Public Property TotalDeduciones As String = "0,00"
    Public Property TotalNeto As String = "0,00"

    Public Property IdPlantilla As Integer = 0

End Class
