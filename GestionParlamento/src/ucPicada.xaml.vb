Imports System.Windows
Imports bdParlamento
Imports zendaVex

Public Class ucPicada
    Implements zendaVex.IApCabLin

    Private bd As parlamentoEntities
    ''' <summary>
    ''' Assigned by EstableceApCabLin; ObtienePermisos reads the user id and ObtieneTituloPestaña
    ''' reads the current record from it, so EstableceApCabLin must run before either of those.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Nullable; passed to RegistrosControlHorario.ObtienePicada together with the key value when a
    ''' record is loaded.
    ''' </summary>
    Friend IDPERSONA As Integer?
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Picada "
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' ObtieneDataContext receives the value of this field as ValorCampoIndice.
            Return "IDPICADA"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "PICADAS"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' bd is created here and used by the other members, so this must run before permissions,
        ' lists or records are loaded.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions use the "AP.ADMINISTRATIVOS" key for the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim R As PICADAS = CType(apCL.DataContext, PICADAS)
        ' For record 15, this gives "15 ", then the person's name, a space and the surnames; it
        ' throws if PERSONAS is Nothing.
        Return R.IDPICADA & " " & R.PERSONAS.NOMBRE & " " & ((R.PERSONAS.APELLIDOS))

    End Function
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Each call runs a new query and replaces the whole incident list, sorted by DESCRIPCION.
        cbIncidencia.ItemsSource = (From x In bd.INCIDENCIASCONTROLHORARIO Order By x.DESCRIPCION).ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' R is dereferenced on the next line, so a lookup that returns Nothing raises an exception
        ' there.
        Dim R As PICADAS = RegistrosControlHorario.ObtienePicada(bd, ValorCampoIndice, IDPERSONA)
        ' The photo binds to the person, not to the clock-in record.
        Foto.DataContext = R.PERSONAS
        Return R
    End Function
End Class
