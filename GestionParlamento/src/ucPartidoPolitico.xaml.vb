' Edits a single political party record inside an ApCabLin host, which hands itself in through
' EstableceApCabLin and raises ValidarControl as fields change. ObtieneContexto creates the entity
' context stored in bd. ObtienePermisos and ObtieneDataContext both read that field, so
' ObtieneContexto has to be called first. ObtieneDataContext returns either a new entity or the
' stored row for a given id, and the tab title is the NOMBRE of the host's current DataContext.
' The only field validated here is the IBAN, which accepts either a full 24-character IBAN or a
' 20-character domestic account number that gets expanded into an IBAN.
Imports System.ComponentModel
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports norbeno
Imports norbeno.Bancos
Imports zendaVex
Imports bdParlamento

Public Class ucPartidoPolitico
    Implements IApCabLin

    Dim bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin

    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' Only editors whose parent carries PropiedadesTS are validated. The field name held there
        ' selects the rule and is compared in lower case.
        Dim pts As zendaVex.PropiedadesTS = sender.parent.propiedadests
        If pts IsNot Nothing Then
            Dim fila As PARTIDOSPOLITICOS = apCL.DataContext
            Select Case pts.NombreCampo.ToLower

                Case "iban"
                    ' Any earlier IBAN error is cleared first so that a corrected value is not
                    ' left flagged. An empty value then ends validation with no error.
                    apCL.ErroresValidacion.EliminaError("cuentabancaria")
                    If e.Value IsNot Nothing AndAlso e.Value <> "" Then
                        Dim valorstr As String = CStr(e.Value)
                        If valorstr <> "" Then
                            ' Length decides the format. 24 characters are read as a full IBAN, 20
                            ' as a domestic account, and any other length is rejected.
                            If valorstr.Length <> 24 Then
                                If valorstr.Length <> 20 Then
                                    ev = New ErrorValidacion("cuentabancaria", sender, "La longitud del codigo IBAN debe ser 24 caracteres (o 20 y se calculará el IBAN).", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                Else
                                    ' The 20-character layout is bank 0-3, branch 4-7, check
                                    ' digits 8-9 and account 10-19. For 12345678901234567890 that
                                    ' gives bank 1234, branch 5678, check digits 90 and account
                                    ' 1234567890, and the computed control is compared against 90.
                                    Dim dc = Genericas.CalcularDigitoControlBancario(CInt(valorstr.Substring(0, 4)), CInt(valorstr.Substring(4, 4)), CDbl(valorstr.Substring(10, 10)))
                                    If dc <> valorstr.Substring(8, 2) Then
                                        ev = New ErrorValidacion("cuentabancaria", sender, "El dígito de control bancario es erroneo.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                    Else
                                        Dim ibancalculado As String
                                        ibancalculado = Genericas.CalcularIBAN("ES", valorstr.Substring(0, 4), valorstr.Substring(4, 4), valorstr.Substring(8, 2), valorstr.Substring(10, 10))
                                        ' A valid domestic number is replaced on the row by the
                                        ' IBAN computed with country ES. Setting
                                        ' ValorOriginalCambiado tells the host that the entered
                                        ' value was changed.
                                        fila.IBAN = ibancalculado
                                        ValorOriginalCambiado = True
                                    End If
                                End If
                            Else
                                ' The 24-character layout is country 0-1 and IBAN check digits
                                ' 2-3, followed by the same four domestic parts shifted by four
                                ' positions, so the domestic check digits sit at 12-13.
                                Dim dc = Genericas.CalcularDigitoControlBancario(CInt(valorstr.Substring(4, 4)), CInt(valorstr.Substring(8, 4)), CDbl(valorstr.Substring(14, 10)))
                                If dc <> valorstr.Substring(12, 2) Then
                                    ev = New ErrorValidacion("cuentabancaria", sender, "El dígito de control bancario es erroneo.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                Else
                                    Dim codCalculado As String
                                    codCalculado = Genericas.CalcularIBAN(valorstr.Substring(0, 2), valorstr.Substring(4, 4), valorstr.Substring(8, 4), valorstr.Substring(12, 2), valorstr.Substring(14, 10))
                                    ' The IBAN is recomputed from the entered country and domestic
                                    ' parts, and its check digits are compared with the ones typed
                                    ' at positions 2-3.
                                    If codCalculado.Substring(2, 2) <> valorstr.Substring(2, 2) Then ev = New ErrorValidacion("cuentabancaria", sender, "Los digitos bancarios no son válidos.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                End If
                            End If
                        End If
                    End If

            End Select
        End If
    End Sub

#Region "Implementacion ApCabLin"
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Partido Politico"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDPARTIDOPOLITICO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "PARTIDOSPOLITICOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions use the same AP.ADMINISTRATIVOS key as the general concepts list and are
        ' checked for the host's current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim ent As PARTIDOSPOLITICOS = apCL.DataContext
        Return ent.NOMBRE
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim ent As PARTIDOSPOLITICOS
        ' When no index value is given, a new entity is created instead of querying the database.
        If ValorCampoIndice Is Nothing Then
            ent = New PARTIDOSPOLITICOS
        Else
            Dim idpar As Integer = CInt(ValorCampoIndice)
            Dim consulta = From p In bd.PARTIDOSPOLITICOS Where p.IDPARTIDOPOLITICO = idpar
            ' First throws when no party has that id, so the caller gets an exception rather than
            ' Nothing.
            ent = consulta.First
        End If
        Return ent
    End Function

#End Region

End Class
