Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.ModelConfiguration
Imports System.Data.Entity.ModelConfiguration.Conventions
Imports System.Linq.Expressions
Imports System.Reflection

''' <summary>Registers the MySql.Data provider (MariaDB) for Entity Framework.</summary>
Public Class ConfiguracionEF
    Inherits DbConfiguration
    Public Sub New()
        SetProviderFactory("MySql.Data.MySqlClient", New MySql.Data.MySqlClient.MySqlClientFactory())
        SetProviderServices("MySql.Data.MySqlClient", New MySql.Data.MySqlClient.MySqlProviderServices())
    End Sub
End Class

''' <summary>
''' MySql.Data.Entity 6.9.5 writes Contains/StartsWith/EndsWith of a variable as LIKE '%p__linq__0%', the
''' parameter's name inside the text: this puts the parameter back in its place.
''' </summary>
Friend Class CorrigeLike
    Inherits System.Data.Entity.Infrastructure.Interception.DbCommandInterceptor
    Private Shared ReadOnly Patron As New Text.RegularExpressions.Regex("'(%?)(p__linq__\d+)(%?)'")
    Public Overrides Sub ReaderExecuting(command As DbCommand, interceptionContext As System.Data.Entity.Infrastructure.Interception.DbCommandInterceptionContext(Of DbDataReader))
        command.CommandText = Patron.Replace(command.CommandText, "CONCAT('$1', @$2, '$3')")
    End Sub
End Class

''' <summary>Names the model's entity container parlamentoEntities, as the context expects.</summary>
Friend Class NombreContenedor
    Implements IConceptualModelConvention(Of System.Data.Entity.Core.Metadata.Edm.EntityContainer)
    Public Sub Apply(ByVal item As System.Data.Entity.Core.Metadata.Edm.EntityContainer, ByVal model As DbModel) Implements IConceptualModelConvention(Of System.Data.Entity.Core.Metadata.Edm.EntityContainer).Apply
        item.GetType().GetProperty("Name").GetSetMethod(True).Invoke(item, {"parlamentoEntities"})
    End Sub
End Class

''' <summary>
''' The entity model of parlamentoEntities, built once by code-first mapping: each entity class maps
''' to the table of its set's name, keyed by its key column, with the relations listed in
''' Modelo.Relaciones.vb.
''' </summary>
Partial Friend Class Modelo

    Private ReadOnly Compilado As DbCompiledModel

    Public Sub New()
        Try
            DbConfiguration.SetConfiguration(New ConfiguracionEF())
        Catch ex As InvalidOperationException
            ' EF is already in use in this process with a configuration of its own (which must hold the provider)
        End Try
        System.Data.Entity.Infrastructure.Interception.DbInterception.Add(New CorrigeLike())
        Dim mb As New DbModelBuilder()
        mb.Conventions.Remove(Of PluralizingTableNameConvention)()
        mb.Conventions.Remove(Of PluralizingEntitySetNameConvention)()
        mb.Conventions.Add(New NombreContenedor())
        mb.Conventions.Remove(Of OneToManyCascadeDeleteConvention)()
        mb.Properties(Of Decimal)().Configure(Sub(c) c.HasPrecision(18, 4))
        Dim registra = GetType(Modelo).GetMethod("Registra", BindingFlags.NonPublic Or BindingFlags.Static)
        For Each nombre In Claves.Keys
            registra.MakeGenericMethod(If(GetType(Modelo).Assembly.GetType(GetType(Modelo).Namespace & "." & nombre), GetType(PERMISOS))).Invoke(Nothing, {mb})
        Next
        Relaciones(mb)
        mb.Entity(Of PERSONAS)().Property(Function(p) p.APELLIDOSNOMBRE).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.Computed)
        mb.Entity(Of PERSONAS)().Property(Function(p) p.TIPOPERSONALDESCRIPCION).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.Computed)
        mb.Entity(Of PERSONAS)().Property(Function(p) p.GRUPOFUNCIONARIODESCRIPCION).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.Computed)
        mb.Entity(Of HORASEXTRAS)().Property(Function(p) p.HORASASUMAR_D).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.Computed)
        mb.Entity(Of HORASMES)().Property(Function(p) p.SALDOJORNADAHABITUAL_D).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.Computed)
        mb.Entity(Of HORASMES)().Property(Function(p) p.SALDOSEMESTRE_D).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.Computed)
        Compilado = mb.Build(New DbProviderInfo("MySql.Data.MySqlClient", "5.7")).Compile()
    End Sub

    Public Function CreaContexto(ByVal cn As DbConnection) As parlamentoEntities
        Return Compilado.CreateObjectContext(Of parlamentoEntities)(cn)
    End Function

    ''' <summary>Maps the entity T to the table of its name, keyed by its key column.</summary>
    Private Shared Sub Registra(Of T As Class)(ByVal mb As DbModelBuilder)
        Dim p = Expression.Parameter(GetType(T), "x")
        mb.Entity(Of T)().ToTable(GetType(T).Name).HasKey(Expression.Lambda(Of Func(Of T, Integer))(Expression.Property(p, Claves(GetType(T).Name)), p))
    End Sub

    ''' <summary>
    ''' A relation: the dependent C refers to the principal P through the foreign key fk; nav and coll
    ''' are its two navigation properties (either may be Nothing). A nullable key makes it optional.
    ''' </summary>
    Private Shared Sub R(Of C As Class, P As Class)(ByVal mb As DbModelBuilder, ByVal nav As Expression(Of Func(Of C, P)), ByVal coll As Expression(Of Func(Of P, ICollection(Of C))), ByVal fk As Expression(Of Func(Of C, Object)))
        Dim tipoFk = DirectCast(DirectCast(If(TryCast(fk.Body, UnaryExpression)?.Operand, fk.Body), MemberExpression).Member, PropertyInfo).PropertyType
        Dim opcional = Nullable.GetUnderlyingType(tipoFk) IsNot Nothing
        If nav IsNot Nothing Then
            Dim e = mb.Entity(Of C)()
            If opcional Then
                If coll Is Nothing Then e.HasOptional(nav).WithMany().HasForeignKey(fk) Else e.HasOptional(nav).WithMany(coll).HasForeignKey(fk)
            Else
                If coll Is Nothing Then e.HasRequired(nav).WithMany().HasForeignKey(fk) Else e.HasRequired(nav).WithMany(coll).HasForeignKey(fk)
            End If
        Else
            If opcional Then mb.Entity(Of P)().HasMany(coll).WithOptional().HasForeignKey(fk) Else mb.Entity(Of P)().HasMany(coll).WithRequired().HasForeignKey(fk)
        End If
    End Sub

End Class
