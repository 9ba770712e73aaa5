Imports bdParlamento

Partial Public Class ucGenerarCorreosNominas

    ''' <summary>
    ''' Marks each payslip (ExisteFichero) with whether its PDF is on the SFTP file store, at the path
    ''' GenerarCorreos attaches: nominas/ordinarias (nominas/dietas for settlements)/YYYY/MM/YYYYMM-IDPERSONA.pdf.
    ''' Called after the list is loaded, before the rows are bound and preselected.
    ''' </summary>
    Friend Shared Sub CompruebaFicherosNomina(bd As parlamentoEntities, Cabeceras As List(Of NOMINATRABAJADORCABECERA))
        Using sftp = bdParlamento.Utilidades.ConectaServidorSftp(bd)
            sftp.Connect()
            For Each c In Cabeceras
                Dim carpeta = If(c.ESLIQUIDACIONDIPUTADO, "nominas/dietas/", "nominas/ordinarias/")
                Dim aamm = c.NOMINAS.AÑO.ToString & c.NOMINAS.MES.ToString.PadLeft(2, "0"c)
                c.ExisteFichero = sftp.Exists(carpeta & c.NOMINAS.AÑO.ToString & "/" & c.NOMINAS.MES.ToString.PadLeft(2, "0"c) & "/" & aamm & "-" & c.IDPERSONA.ToString & ".pdf")
            Next
        End Using
    End Sub

End Class
