Imports System.Data.Objects
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports bdParlamento
Imports zendaVex

Public Class ucHoraExtra
    Implements IApCabLin
    ''' <summary>
    ''' Database context created by ObtieneContexto and reused by ObtienePermisos and
    ''' ObtieneDataContext; it stays Nothing until ObtieneContexto has run.
    ''' </summary>
    Dim bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Passed along with the key value to RegistrosControlHorario.ObtieneHoraExtra; it may be
    ''' Nothing.
    ''' </summary>
    Friend IDPERSONA As Integer?

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Hora Extra "
        End Get
    End Property

    ''' <summary>
    ''' Names the key field whose value the host hands to ObtieneDataContext as ValorCampoIndice.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDHORASEXTRA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "HORASEXTRAS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        ' Kept so later calls can read the host's DataContext and its dsc.idUsuario.
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database of the connection is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), CType(2, NivelLogs), "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Needs bd from ObtieneContexto and apCL from EstableceApCabLin to be set first.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' CType throws InvalidCastException if the host's DataContext is not a HORASEXTRAS record.
        Dim registro = CType(apCL.DataContext, HORASEXTRAS)
        ' Reads PERSONAS, which the new-record branch assigns itself so the title also works
        ' before saving.
        Return registro.IDHORASEXTRA & " " & registro.PERSONAS.NOMBRE & " " & registro.PERSONAS.APELLIDOS
    End Function

    ''' <summary>
    ''' Loads no auxiliary data sources, so BackGround has no effect.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub


    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Needs bd from ObtieneContexto.
        Dim registro = RegistrosControlHorario.ObtieneHoraExtra(bd, ValorCampoIndice, IDPERSONA)
        ' Binds the photo area to the record's person; a Nothing registro would throw here before
        ' anything is returned.
        Foto.DataContext = registro.PERSONAS
        Return registro
    End Function
End Class
