' Edits one TIPOSTRAMOS record, keyed by IDTIPOTRAMOS. ObtieneContexto must run first because bd
' is shared with the permission lookup, the combo loading and the record fetch.
' EstableceOrigenDatosAuxiliares fills the lookups from ENUMERACIONES groups and from the tramos
' table itself. ObtieneDataContext then returns either a new record with default day counts or the
' stored one.
Imports bdParlamento
Imports zendaVex
Imports norbeno
Imports System.Data.Objects
Imports DevExpress.Xpf.Docking

Public Class ucTramo
    Implements IApCabLin
    Private WithEvents apCL As ApCabLin
    Private bd As parlamentoEntities

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Tramo"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDTIPOTRAMOS"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "TIPOSTRAMOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.NingunLog, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user; this relies
        ' on both bd and apCL already being set.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim u As TIPOSTRAMOS = apCL.DataContext
        Return u.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' The XML file type combo stores the entry's id, through which the SILTRA bases file reads it; the regime combo
        ' stores the CODIGO.
        Dim tipoficheroxml = (From enumeracion In bd.ENUMERACIONES
                              Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPTRAXML").ToList

        cbTipoFicheroXML.ItemsSource = tipoficheroxml
        ' The accumulated-tramo combo lists every tramo ordered by CODIGO, including the one being
        ' edited.
        Dim tramosacumulados = (From cta In bd.TIPOSTRAMOS
                                Order By cta.CODIGO).ToList
        cbCodigoTramoAcumulado.ItemsSource = tramosacumulados

        Dim regimen = (From enumeracion In bd.ENUMERACIONES
                       Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "REGAPL").ToList

        cbRegimenAplicacion.ItemsSource = regimen

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim t As TIPOSTRAMOS

        ' A Nothing key means a new record. It is given 3 preceptive and 2 non-preceptive days and
        ' is not added to bd here.
        If IsNothing(ValorCampoIndice) Then
            t = New TIPOSTRAMOS With {
            .DIASPRECEPTIVOS = 3,
            .DIASNOPRECEPTIVOS = 2
            }
            Return t
        Else
            ' CInt throws if the key cannot be converted to an integer.
            Dim id = CInt(ValorCampoIndice)
            Dim q = From tt In bd.TIPOSTRAMOS Where tt.IDTIPOTRAMOS = id


            ' First throws when no tramo has this id, instead of returning Nothing.
            Return q.First
        End If

    End Function

End Class
