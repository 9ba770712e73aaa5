''' <summary>
''' The context of one clock's database. Without arguments it is built on an empty MySQL connection
''' that is never opened (ucReloj and Comun keep one until Utilidades.Conectar gives a connected one).
''' </summary>
Public Class controlhorarioEntities
    Inherits ObjectContext

    Public Sub New()
        Me.New(Utilidades.Modelo.ConexionSinAbrir())
    End Sub

    ''' <summary>Called by DbCompiledModel.CreateObjectContext.</summary>
    Public Sub New(conexion As EntityConnection)
        MyBase.New(conexion)
        ContextOptions.LazyLoadingEnabled = True
    End Sub

    Public ReadOnly Property personas As ObjectSet(Of personas) = CreateObjectSet(Of personas)()
    Public ReadOnly Property tarjetas As ObjectSet(Of tarjetas) = CreateObjectSet(Of tarjetas)()
    Public ReadOnly Property picadas As ObjectSet(Of picadas) = CreateObjectSet(Of picadas)()
    Public ReadOnly Property incidencias As ObjectSet(Of incidencias) = CreateObjectSet(Of incidencias)()
    Public ReadOnly Property acciones As ObjectSet(Of acciones) = CreateObjectSet(Of acciones)()
    Public ReadOnly Property cuentascorreo As ObjectSet(Of cuentascorreo) = CreateObjectSet(Of cuentascorreo)()
    Public ReadOnly Property enumeraciones As ObjectSet(Of enumeracion) = CreateObjectSet(Of enumeracion)()
End Class
