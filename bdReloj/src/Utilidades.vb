Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.Common
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Infrastructure.DependencyResolution
Imports System.Data.Entity.ModelConfiguration.Conventions
Imports MySql.Data.Entity
Imports MySql.Data.MySqlClient

' A namespace, not a class: with a class, files importing both bdParlamento and bdReloj could not
' name bdParlamento.Utilidades as plain "Utilidades" (VB reports an ambiguous import).
Namespace Utilidades

    Public Module Conexion

        ''' <summary>The context of the clock database at that address (MySQL/MariaDB); the connection opens on first use.</summary>
        Public Function Conectar(IP As String, BaseDatos As String, Usuario As String, Contraseña As String, Puerto As Integer) As controlhorarioEntities
            Dim cs As New MySqlConnectionStringBuilder With {.Server = IP, .Port = CUInt(Puerto), .Database = BaseDatos, .UserID = Usuario, .Password = Contraseña}
            Return Modelo.Compilado.Value.CreateObjectContext(Of controlhorarioEntities)(New MySqlConnection(cs.ConnectionString))
        End Function

    End Module

    ''' <summary>The code-first model of a clock database, built once for the MySql.Data provider.</summary>
    Friend Module Modelo
        Private Const Proveedor As String = "MySql.Data.MySqlClient"
        Friend ReadOnly Compilado As New Lazy(Of DbCompiledModel)(AddressOf Compila)

        Friend Function ConexionSinAbrir() As EntityConnection
            Return CType(Compilado.Value.CreateObjectContext(Of ObjectContext)(New MySqlConnection()).Connection, EntityConnection)
        End Function

        Private Function Compila() As DbCompiledModel
            Try
                ' Handlers add to whatever configuration is in force (bdParlamento registers its own).
                AddHandler DbConfiguration.Loaded, AddressOf RegistraProveedor
            Catch ex As InvalidOperationException
                ' EF is already in use with a configuration that holds the provider.
            End Try
            Dim mb As New DbModelBuilder()
            mb.Conventions.Remove(Of PluralizingTableNameConvention)()
            mb.Conventions.Remove(Of PluralizingEntitySetNameConvention)()
            mb.Entity(Of incidencias)()
            mb.Entity(Of acciones)()
            mb.Entity(Of cuentascorreo)()
            mb.Entity(Of enumeracion)().HasEntitySetName("enumeraciones").ToTable("enumeraciones")
            mb.Entity(Of tarjetas)().HasOptional(Function(t) t.personas).WithMany(Function(p) p.tarjetas).HasForeignKey(Function(t) t.IdPersona).WillCascadeOnDelete(True)
            mb.Entity(Of picadas)().HasOptional(Function(x) x.personas).WithMany(Function(p) p.picadas).HasForeignKey(Function(x) x.IdPersona).WillCascadeOnDelete(True)
            mb.Entity(Of picadas)().HasOptional(Function(x) x.tarjetas).WithMany(Function(t) t.picadas).HasForeignKey(Function(x) x.IdTarjeta).WillCascadeOnDelete(True)
            Return mb.Build(New DbProviderInfo(Proveedor, "5.6")).Compile()
        End Function

        Private Sub RegistraProveedor(sender As Object, e As DbConfigurationLoadedEventArgs)
            e.AddDependencyResolver(New SingletonDependencyResolver(Of DbProviderServices)(New MySqlProviderServices(), Proveedor), False)
            e.AddDependencyResolver(New SingletonDependencyResolver(Of DbProviderFactory)(MySqlClientFactory.Instance, Proveedor), False)
            e.AddDependencyResolver(New SingletonDependencyResolver(Of IProviderInvariantName)(New NombreProveedor, MySqlClientFactory.Instance), False)
        End Sub

        Private Class NombreProveedor
            Implements IProviderInvariantName
            Public ReadOnly Property Name As String = Proveedor Implements IProviderInvariantName.Name
        End Class
    End Module

End Namespace
