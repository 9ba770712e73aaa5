Imports bdParlamento
Imports zendaVex

''' <summary>
''' One person's payslip (NOMINATRABAJADORCABECERA by IDNOMINATRABAJADOR) with its lines, read-only; opened from the
''' person file's payslip grids (ucPersona.Liquidaciones) and from the payslip e-mail screens.
''' </summary>
Public Class ucNominaPersona
    Implements IApCabLin
    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Nómina"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDNOMINATRABAJADOR"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens the context on the first database of the connection data only, with
        ' NivelLogs.Normal rather than ucNomina's read-only level; ObtieneDataContext queries this
        ' same bd, so this call must come before it.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    ''' <summary>As ucSalHor: only Consultar.</summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Fixed permissions with no database lookup, so unlike the other screens this needs
        ' neither bd nor apCL to be set first.
        Return New Permisos With {.Consultar = True, .Eliminar = False, .Nuevos = False, .Modificar = False, .Otros = False}
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' DataContext must hold the NOMINATRABAJADORCABECERA from ObtieneDataContext; the title
        ' joins month and year with a slash, then the person's APELLIDOSNOMBRE through the
        ' PERSONAS navigation.
        Dim n As NOMINATRABAJADORCABECERA = apCL.DataContext
        Return "Nómina " & n.MESNOMINA & "/" & n.AÑONOMINA & " " & n.PERSONAS.APELLIDOSNOMBRE
    End Function

    ''' <summary>
    ''' This screen has no lookup lists to fill.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' There is no new-record case: the index must convert to Integer, and First throws when no
        ' payslip has that id.
        Dim id = CInt(ValorCampoIndice)
        Return bd.NOMINATRABAJADORCABECERA.First(Function(x) x.IDNOMINATRABAJADOR = id)
    End Function

End Class
