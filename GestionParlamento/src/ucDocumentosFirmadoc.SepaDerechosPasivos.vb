' Validates a number entered in the user control and builds a SEPA 34.14 transfer XML file for a
' payroll. The payer's bank and address details come from ENUMERACIONES rows whose codes share a
' prefix taken from the selected account's row. The single payee is built from the first Firmadoc
' header. Payer and payee then go to the SEPA generator, which writes the file.
Imports System.Runtime.InteropServices
Imports System.Data.Objects
Imports bdParlamento.parlamentoEntities
Imports bdParlamento
Imports norbeno.TSutilidades
Imports DevExpress.Xpf.Docking.VisualElements
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports DevExpress.Data
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Office.Utils
Imports System.Windows
Imports DevExpress.Xpf.Dialogs
Imports DevExpress.Utils.Commands
Imports System.Security
Imports norbeno
Imports norbeno.TSutilidades.Archivos
Partial Public Class ucDocumentosFirmadoc
    Inherits Global.System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas
    Private Sub teEnvioMUFACE_Validate(sender As Object, e As ValidationEventArgs) Handles teEnvioMUFACE.Validate
        ' Accepts whole numbers from 1 to 99 inclusive, so 0 and 100 are both rejected.
        If CInt(e.Value) < 1 Or CInt(e.Value) > 99 Then
            e.IsValid = False
        Else
            e.IsValid = True

        End If

    End Sub
End Class

''' <summary>Moved from class ucDocumentosFirmadoc (unchanged body) so that the Firmadoc pack runs without WPF.</summary>
Public Module FirmadocSepaDerechosPasivos
    Friend Sub GeneraSepaDerechosPasivos(bd As bdParlamento.parlamentoEntities, ns As List(Of bdParlamento.NOMINATRABAJADORCABECERA), fds As List(Of CabeceraFirmadoc), ByVal idCuenta As Integer, FechaEmision As Date, FechaEjecucion As Date, sFicheroXML As String)
        Dim bens As New List(Of norbeno.SEPA3414.Beneficiario)
        Dim be As norbeno.SEPA3414.Beneficiario
        Dim ord As New norbeno.SEPA3414.Ordenante
        ' The chosen account's VALORALFABETICO1 is the prefix for every payer field. A prefix "P"
        ' looks up codes such as "P.IBAN" and "P.BIC". Each First throws if its code has no row,
        ' so every suffix row must exist.
        Dim idCuentaCrema = (From x In bd.ENUMERACIONES Where x.IDENUMERACION = idCuenta).First.VALORALFABETICO1
        ord.IBAN = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".IBAN").First.VALORALFABETICO1
        ord.BIC = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".BIC").First.VALORALFABETICO1
        ord.CIF = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".CIF").First.VALORALFABETICO1
        ord.DOMICILIO = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".DOMICILIO").First.VALORALFABETICO1
        ord.CPO = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".CPO").First.VALORALFABETICO1
        ord.NUMERO = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".NUMDOMICILIO").First.VALORALFABETICO1
        ord.CIUDAD = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".CIUDAD").First.VALORALFABETICO1
        ord.PAIS = "ES"
        ord.NOMBRE = (From x In bd.ENUMERACIONES Where x.CODIGO = idCuentaCrema & ".RAZONSOCIAL").First.VALORALFABETICO1
        ' Only one payee is built, taken from fds(0), so fds must contain at least one header. The
        ' IBAN, amount and payment reference all come from that header.
        be = New norbeno.SEPA3414.Beneficiario
        be.BIC = ""
        be.CIF = ""
        be.NOMBRE = "MUGEJU"
        be.IBAN = fds(0).CuentaDestinoMugeju
        be.ImporteTransferencia = fds(0).TotalTransferenciaMugeju
        be.IdentificacionPago = fds(0).Nomina.DESCRIPCION
        bens.Add(be)
        ' The generator receives the payer, the payee list, the target path and both dates.
        norbeno.SEPA3414.Utilidades.GeneraXML(ord, bens, sFicheroXML, FechaEmision, FechaEjecucion)
        ' The count shown is bens.Count, which is always 1 here.
        If sFicheroXML = "" Then Avisos.Muestra("Se han  generado " & bens.Count.ToString & " transferencias de nominas en el fichero: " & sFicheroXML, "Generación Fichero SEPA 34.14")
    End Sub
End Module
