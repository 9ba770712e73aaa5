Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.EntityClient
Imports System.Linq
Imports norbeno.Datos
Imports Renci.SshNet

''' <summary>Opening the database, the session values and shared look-ups of the program.</summary>
Public Class Utilidades

    ''' <summary>The logged-in session (set at login).</summary>
    Public Shared Property dsc As New DatosSesionCliente

    ''' <summary>Name of the logged-in user (set at login).</summary>
    Public Shared Property Usuario As String = ""

    Private Shared ReadOnly Modelo As New Lazy(Of Modelo)(Function() New Modelo())

    ''' <summary>Opens a parlamentoEntities context on the database bbdd describes.</summary>
    Public Shared Function NuevaConexion(ByVal bbdd As BBDD, Optional ByVal Nivel As NivelLogs = NivelLogs.Normal, Optional ByVal Aplicacion As String = "", Optional ByVal ip As String = "") As parlamentoEntities
        Dim cs As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder With {
            .Server = bbdd.Servidor, .Database = bbdd.BaseDatos, .UserID = bbdd.Usuario, .Password = bbdd.Contraseña,
            .CharacterSet = "utf8mb4", .SslMode = MySql.Data.MySqlClient.MySqlSslMode.None}
        If bbdd.Puerto > 0 Then cs.Port = CUInt(bbdd.Puerto)
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(cs.ConnectionString)
        Dim bd = Modelo.Value.CreaContexto(cn)
        bd.NivelLog = Nivel
        bd.Aplicacion = Aplicacion
        bd.ip = ip
        Return bd
    End Function

    ''' <summary>
    ''' The connection data of the program's database, from the application settings
    ''' (appSettings BD.Servidor, BD.Puerto, BD.BaseDatos, BD.Usuario, BD.Contraseña; s is a prefix
    ''' for another set of them).
    ''' </summary>
    Public Shared Function ObtieneCBD(Optional ByVal s As String = "") As BBDD
        Dim p = If(String.IsNullOrEmpty(s), "BD.", s & ".")
        Dim a = ConfigurationManager.AppSettings
        Return New BBDD With {.Servidor = a(p & "Servidor"), .Puerto = If(a(p & "Puerto") Is Nothing, 0, CInt(a(p & "Puerto"))),
                              .BaseDatos = a(p & "BaseDatos"), .Usuario = a(p & "Usuario"), .Contraseña = a(p & "Contraseña")}
    End Function

    ''' <summary>The database server's clock.</summary>
    Public Shared Function AhoraOracle(ByVal bd As parlamentoEntities) As Date
        Return bd.ExecuteStoreQuery(Of Date)("SELECT NOW()").First()
    End Function

    ''' <summary>One department (an enumeration of group DEP) for the department pickers.</summary>
    Public Class Departamento
        Public Property IDDEPARTAMENTO As Integer
        Public Property NOMBRE As String
    End Class

    ''' <summary>The departments (enumerations of group DEP) by name; Todos puts first an entry 0 for all of them.</summary>
    Public Shared Function ObtieneDepartamentos(ByVal bd As parlamentoEntities, ByVal Todos As Boolean) As List(Of Departamento)
        Dim l = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "DEP" Order By x.DESCRIPCION
                 Select New Departamento With {.IDDEPARTAMENTO = x.IDENUMERACION, .NOMBRE = x.DESCRIPCION}).ToList()
        If Todos Then l.Insert(0, New Departamento With {.IDDEPARTAMENTO = 0, .NOMBRE = "TODOS"})
        Return l
    End Function

    ''' <summary>
    ''' The PDF of template Plantilla (a report layout kept in its FICHEROS row) filled with Datos; a
    ''' report parameter "Fecha" gets the current time and each entry of Parametros the parameter of its key.
    ''' </summary>
    Public Shared Function ObtieneImpreso(ByVal bd As parlamentoEntities, ByVal Plantilla As PLANTILLAS, ByVal Datos As Object, ByVal Parametros As Hashtable) As Byte()
        Dim rep = DevExpress.XtraReports.UI.XtraReport.FromStream(New IO.MemoryStream(Plantilla.FICHEROS.FICHERO), True)
        Dim fecha = rep.Parameters.Cast(Of DevExpress.XtraReports.Parameters.Parameter)().FirstOrDefault(Function(p) p.Name = "Fecha")
        If fecha IsNot Nothing Then fecha.Value = Now : fecha.Visible = False
        If Parametros IsNot Nothing Then
            For Each de As DictionaryEntry In Parametros
                Dim p = rep.Parameters.Cast(Of DevExpress.XtraReports.Parameters.Parameter)().FirstOrDefault(Function(x) x.Name = CStr(de.Key))
                If p IsNot Nothing Then p.Value = de.Value
            Next
        End If
        rep.DataSource = Datos
        Using ms As New IO.MemoryStream
            rep.ExportToPdf(ms)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Connects to the program's SFTP file store. Server, port, user and password are the
    ''' enumerations CONF.SFTP-SERVIDOR (VALORALFABETICO1), CONF.SFTP-PUERTO, CONF.SFTP-USUARIO and
    ''' CONF.SFTP-CONTRASENNA. Not connected: every caller calls Connect itself (a second Connect throws).
    ''' </summary>
    Public Shared Function ConectaServidorSftp(ByVal bd As parlamentoEntities) As SftpClient
        Dim v = Function(c As String) bd.ENUMERACIONES.First(Function(x) x.CODIGO = c).VALORALFABETICO1
        Return New SftpClient(v("CONF.SFTP-SERVIDOR"), CInt(v("CONF.SFTP-PUERTO")), v("CONF.SFTP-USUARIO"), v("CONF.SFTP-CONTRASENNA"))
    End Function

End Class
