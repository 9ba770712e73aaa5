Imports bdParlamento
Imports DevExpress.Xpf.Core

Partial Public Class ucDocumentosFirmadoc

    ''' <summary>
    ''' Action 1: writes the SEPA files of the selected documents for the payslips of the payroll (of the
    ''' selected person types; all when none is selected) into the chosen folder.
    ''' </summary>
    Private Sub GenerarFicheros()
        Try
            Dim documentos = DirectCast(gc.ElementosSeleccionados, IList).Cast(Of ENUMERACIONES).ToList
            Dim tipos = DirectCast(gcTipo.ElementosSeleccionados, IList).Cast(Of TipoPersonal).Select(Function(x) x.id).ToList
            Dim sDirectorio = CStr(beDirectorioManual.EditValue)
            Dim ficheros = GeneraFicherosFirmadoc(bd, _idNomina, tipos, documentos, CInt(cbCuenta.EditValue), CStr(teEnvioMUFACE.EditValue),
                                                  CDate(txtFechaEmision.EditValue), CDate(txtFechaEjecucion.EditValue), sDirectorio)
            My.Settings.UltimaRuta = sDirectorio
            DXMessageBox.Show("Se han generado " & ficheros.Count.ToString & " ficheros en " & sDirectorio, "Generación Ficheros Firmadoc")
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class

''' <summary>The Firmadoc pack without WPF (ucDocumentosFirmadoc action 1).</summary>
Public Module FirmadocFicheros

    ''' <summary>
    ''' Inferred pack: the header from ObtieneClaseFirmadocs, then one SEPA 34.14 file per selected document
    ''' by its VALORALFABETICO1: RELRET withholdings (unions, court orders, party contributions), MUFACE,
    ''' MUGEJU, ISFAS, DERPAS (Derechos Pasivos). Other documents write no SEPA file (RELRET also writes
    ''' the party-contribution PDFs inside ObtieneClaseFirmadocs). File: folder + document description +
    ''' " " + payroll description + ".xml". Returns the files written.
    ''' </summary>
    Public Function GeneraFicherosFirmadoc(bd As parlamentoEntities, idNomina As Integer, tipos As List(Of Integer), documentos As List(Of ENUMERACIONES),
                                                  idCuenta As Integer, NumeroEnvioMuface As String, FechaEmision As Date, FechaEjecucion As Date,
                                                  sDirectorio As String) As List(Of String)
        If Not sDirectorio.EndsWith(IO.Path.DirectorySeparatorChar) Then sDirectorio &= IO.Path.DirectorySeparatorChar
        Dim ns = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina).ToList.
            Where(Function(x) tipos.Count = 0 OrElse (x.IDTIPOPERSONA.HasValue AndAlso tipos.Contains(x.IDTIPOPERSONA.Value))).ToList
        If ns.Count = 0 Then Throw New Exception("No hay nóminas de los tipos seleccionados.")
        Dim fds = ObtieneClaseFirmadocs(bd, idCuenta, NumeroEnvioMuface, ns, documentos, sDirectorio)
        Dim ficheros As New List(Of String)
        For Each d In documentos
            Dim f = sDirectorio & d.DESCRIPCION & " " & fds(0).Nomina.DESCRIPCION & ".xml"
            Select Case d.VALORALFABETICO1
                Case "RELRET" : GeneraSepaRetenciones(bd, ns, fds, idCuenta, FechaEmision, FechaEjecucion, f)
                Case "MUFACE" : GeneraSepaMuface(bd, ns, fds, idCuenta, FechaEmision, FechaEjecucion, f)
                Case "MUGEJU" : GeneraSepaMugeju(bd, ns, fds, idCuenta, FechaEmision, FechaEjecucion, f)
                Case "ISFAS" : GeneraSepaIsfas(bd, ns, fds, idCuenta, FechaEmision, FechaEjecucion, f)
                Case "DERPAS" : GeneraSepaDerechosPasivos(bd, ns, fds, idCuenta, FechaEmision, FechaEjecucion, f)
                Case Else : Continue For
            End Select
            ficheros.Add(f)
        Next
        Return ficheros
    End Function

End Module
