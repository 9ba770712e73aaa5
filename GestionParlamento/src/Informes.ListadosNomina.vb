' Prints the payroll listings. Each method looks up a stored template by its code and hands it,
' with the rows and any report parameters, to Comun.MuestraImpresos together with the screen's
' docking group and controller. Before the lookup, each method sets the PLANTILLAS set to
' OverwriteChanges, so the template comes back with the values now stored in the database rather
' than those the context already holds.
Imports DevExpress.Xpf.Docking
Imports GestionParlamento.Calculos

Partial Public Class Informes

    ''' <summary>
    ''' Bank listing (LISBANCO). FicheroDestino is passed through unchanged. The list must hold at
    ''' least one payslip, because its first element sets nomioliqui: LIQUIDACIONES when it is a
    ''' liquidation payslip, NOMINAS otherwise.
    ''' </summary>
    Public Shared Sub ListadoBanco(ByVal nominaper As List(Of bdParlamento.NOMINATRABAJADORCABECERA), _
                                       ByVal nomima As bdParlamento.NOMINAS, _
                                       ByVal bd As bdParlamento.parlamentoEntities, _
                                       ByVal GrupoDocumentos As DocumentGroup, _
                                       ByVal dc As DockController, _
                                       Optional ByVal FicheroDestino As String = "")

        Dim r As New DevExpress.XtraReports.UI.XtraReport

        Try

            bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges

            Dim p As bdParlamento.PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = "LISBANCO").First
            ' Only payslips with a positive net total are printed, so payslips with TOTALLIQUIDO
            ' of 0 or -12.50 are dropped from the listing.
            Dim total = (From x In nominaper Where x.TOTALLIQUIDO > 0).ToList
            Dim parametros As New Hashtable
            parametros.Add("nomioliqui", If(nominaper(0).ESLIQUIDACIONDIPUTADO, "LIQUIDACIONES", "NOMINAS"))
            Comun.MuestraImpresos(bd, p.IDPLANTILLA, total, GrupoDocumentos, dc, FicheroDestino, parametros, True)

        Catch ex As Exception
            ' Rethrows with the same message and keeps the original as the inner exception for the
            ' caller.
            Throw New Exception(ex.Message, ex)
        Finally
            Try
                r.Dispose()
            Catch : End Try
        End Try

    End Sub

    ''' <summary>
    ''' Summary by political party (RESNOMPAPO). It prints every payslip given, with the same
    ''' nomioliqui rule taken from the first one, and no target file.
    ''' </summary>
    Public Shared Sub ResumenNominasPartidoPolitico(ByVal nominaper As List(Of bdParlamento.NOMINATRABAJADORCABECERA), _
                                       ByVal nomima As bdParlamento.NOMINAS, _
                                       ByVal bd As bdParlamento.parlamentoEntities, _
                                       ByVal GrupoDocumentos As DocumentGroup, _
                                       ByVal dc As DockController)

        Dim r As New DevExpress.XtraReports.UI.XtraReport

        Try

            bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges

            Dim p As bdParlamento.PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = "RESNOMPAPO").First
            Dim parametros As New Hashtable
            parametros.Add("nomioliqui", If(nominaper(0).ESLIQUIDACIONDIPUTADO, "LIQUIDACIONES", "NOMINAS"))
            Comun.MuestraImpresos(bd, p.IDPLANTILLA, nominaper, GrupoDocumentos, dc, "", parametros, True)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            Try
                r.Dispose()
            Catch : End Try
        End Try

    End Sub

    ''' <summary>
    ''' SILTRA bases listing (LISBASSIL). The report parameters come from the caller as they are;
    ''' unlike the two methods above, errors are not rewrapped and False is passed as the last
    ''' argument.
    ''' </summary>
    Public Shared Sub ListadoBasesSiltra(ByVal nominaper As List(Of bdParlamento.NOMINATRABAJADORCABECERA), _
                                       ByVal nomima As bdParlamento.NOMINAS, _
                                       ByVal bd As bdParlamento.parlamentoEntities, _
                                       ByVal GrupoDocumentos As DocumentGroup, _
                                       ByVal dc As DockController, ByVal Parametros As Hashtable)

        bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges
        Dim p As bdParlamento.PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = "LISBASSIL").First

        Comun.MuestraImpresos(bd, p.IDPLANTILLA, nominaper, GrupoDocumentos, dc, "", Parametros, False)

    End Sub
    ''' <summary>
    ''' CRA bands listing (LISCRA). It takes NominaPersonaTramosCra rows instead of payslips and
    ''' passes no report parameters.
    ''' </summary>
    Public Shared Sub ListadotramosCRA(ByVal ListadoPersonasTramos As List(Of NominaPersonaTramosCra), _
                                       ByVal nomima As bdParlamento.NOMINAS, _
                                       ByVal bd As bdParlamento.parlamentoEntities, _
                                       ByVal GrupoDocumentos As DocumentGroup, _
                                       ByVal dc As DockController)

        bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges
        Dim p As bdParlamento.PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = "LISCRA").First

        Comun.MuestraImpresos(bd, p.IDPLANTILLA, ListadoPersonasTramos, GrupoDocumentos, dc, "", Nothing, False)

    End Sub

End Class
