Imports bdParlamento
Imports DevExpress.Xpf.Docking

Partial Public Class Comun

    ''' <summary>
    ''' Several reports as one document (Informes.ResumenNomina: the summary and its comparison): template
    ''' Plantillas(i) filled with Datos(i) and Parametros(i), in that order, joined into one PDF; written to
    ''' FicheroDestino when one is given, otherwise shown in a new tab captioned Titulo. The Boolean is
    ''' accepted and not used, as MuestraImpresos' last argument.
    ''' </summary>
    Public Shared Sub MuestraVariosImpresos(bd As parlamentoEntities, Plantillas As PLANTILLAS(), Datos As Object(), GrupoDocumentos As DocumentGroup,
                                            dc As DockController, Parametros As Hashtable(), Opcion As Boolean, Titulo As String, Optional FicheroDestino As String = "")
        Dim pdf = ObtieneVariosImpresos(bd, Plantillas, Datos, Parametros)
        If Not String.IsNullOrEmpty(FicheroDestino) Then
            IO.File.WriteAllBytes(FicheroDestino, pdf)
            Return
        End If
        Dim dp As New DocumentPanel With {.Caption = Titulo, .Content = New zendaVex.ucPDFViewer(New IO.MemoryStream(pdf)),
                                          .ClosingBehavior = ClosingBehavior.ImmediatelyRemove}
        GrupoDocumentos.Add(dp)
        If dc IsNot Nothing Then dc.Activate(dp)
    End Sub

    ''' <summary>The PDF of MuestraVariosImpresos (no window involved). Parametros may be Nothing or hold Nothing entries.</summary>
    Public Shared Function ObtieneVariosImpresos(bd As parlamentoEntities, Plantillas As PLANTILLAS(), Datos As Object(), Parametros As Hashtable()) As Byte()
        Dim pdfs(Plantillas.Length - 1)() As Byte
        For i = 0 To Plantillas.Length - 1
            pdfs(i) = bdParlamento.Utilidades.ObtieneImpreso(bd, Plantillas(i), Datos(i), If(Parametros Is Nothing, Nothing, Parametros(i)))
        Next
        Return TSpdfUtils.pdf.UnePdfs(pdfs, True, True, Nothing, True).ToArray
    End Function

    ''' <summary>
    ''' The message GeneraRegistroCorreoExcepcion shows when the report cannot be queued (its Catch called
    ''' DXMessageBox there). Kept apart so that GeneraRegistroCorreoExcepcion names no WPF type and also
    ''' runs where WPF is absent (the tests under Mono).
    ''' </summary>
    Private Shared Sub MuestraErrorCorreoExcepcion(ex2 As Exception)
        DevExpress.Xpf.Core.DXMessageBox.Show(ex2.Message & vbCrLf & ex2.StackTrace, "Error Generando Correo Excepcion")
    End Sub

End Class
