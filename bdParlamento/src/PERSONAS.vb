Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Configuration
Imports System.DirectoryServices
Imports System.Linq

''' <summary>Members of a person that are not columns.</summary>
Partial Public Class PERSONAS

    ''' <summary>Free texts that the listings fill on the person they print (not stored).</summary>
    <NotMapped> Public Property LibreAlfabetico1 As String
    <NotMapped> Public Property LibreAlfabetico2 As String
    <NotMapped> Public Property LibreAlfabetico3 As String
    <NotMapped> Public Property LibreAlfabetico4 As String
    <NotMapped> Public Property LibreAlfabetico5 As String
    <NotMapped> Public Property LibreAlfabetico6 As String
    <NotMapped> Public Property LibreAlfabetico7 As String
    <NotMapped> Public Property LibreAlfabetico8 As String
    <NotMapped> Public Property LibreAlfabetico9 As String
    <NotMapped> Public Property LibreAlfabetico10 As String

    Public Const ErrorLecturaLdap As String = "** ERROR EN LA LECTURA LDAP **"

    ''' <summary>
    ''' The person's e-mail address as the directory has it: the mail of the directory entry whose
    ''' employeeID is the person's NIF, on the server of the setting LDAP.Servidor
    ''' (e.g. LDAP://127.0.0.1/DC=parlamento). Any failure gives ErrorLecturaLdap.
    ''' </summary>
    Public ReadOnly Property CORREOELECTRONICOLDAP As String
        Get
            Try
                Using raiz As New DirectoryEntry(ConfigurationManager.AppSettings("LDAP.Servidor"))
                    Using buscador As New DirectorySearcher(raiz, "(employeeID=" & NIF & ")", {"mail"})
                        Return buscador.FindOne().Properties("mail")(0).ToString()
                    End Using
                End Using
            Catch ex As Exception
                Return ErrorLecturaLdap
            End Try
        End Get
    End Property

    ''' <summary>The political party of the person's legislature membership in force on Fecha.</summary>
    Public Function IDPARTIDOPOLITICO(ByVal Fecha As Date?) As Integer?
        Return PERSONASLEGISLATURAS.Where(Function(x) x.FECHAINICIO <= Fecha AndAlso (x.FECHAFIN Is Nothing OrElse x.FECHAFIN >= Fecha)).
            OrderByDescending(Function(x) x.FECHAINICIO).Select(Function(x) x.IDPARTIDOPOLITICO).FirstOrDefault()
    End Function

    ''' <summary>Town and province of the postal address, from the municipality CODIGOMUNICIPIO (blank without one).</summary>
    Public Sub ActualizaPoblacionProvincia()
        Dim m = Municipio(CODIGOMUNICIPIO)
        POBLACION = m?.NOMBRE
        PROVINCIA = m?.PROVINCIAS?.NOMBRE
    End Sub

    ''' <summary>As ActualizaPoblacionProvincia, for the notification address and its municipality CODIGOMUNICIPIONOTIFICACION.</summary>
    Public Sub ActualizaPoblacionProvinciaNotificaciones()
        Dim m = Municipio(CODIGOMUNICIPIONOTIFICACION)
        POBLACIONNOTIFICACIONES = m?.NOMBRE
        PROVINCIANOTIFICACIONES = m?.PROVINCIAS?.NOMBRE
    End Sub

    Private Function Municipio(codigo As String) As MUNICIPIOS
        If String.IsNullOrEmpty(codigo) Then Return Nothing
        If MUNICIPIOS Is Nothing OrElse MUNICIPIOS.CODIGOMUNICIPIO <> codigo Then Return Nothing
        Return MUNICIPIOS
    End Function

    ''' <summary>
    ''' Takes the person's tax situation back to the previous IRPF calculation: the newest IRPF record
    ''' (the one of the current situation) is deleted and the retention types of the one before it
    ''' become the current ones. Fails when there is no earlier record.
    ''' </summary>
    Public Sub EstableceSituacionIRPFAnterior(ByVal bd As parlamentoEntities)
        Dim historicos = HISTORICOIRPF.OrderByDescending(Function(x) x.FECHACALCULO).ThenByDescending(Function(x) x.IDHISTORICOIRPF).ToList()
        If historicos.Count < 2 OrElse SITUACIONACTUALIRPF Is Nothing Then Throw New InvalidOperationException("No hay una situación de IRPF anterior para " & APELLIDOSNOMBRE)
        Dim anterior = historicos(1)
        SITUACIONACTUALIRPF.TIPODERETENCIONCALCULADO = anterior.TIPODERETENCIONCALCULADO
        SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR = anterior.TIPODERETENCIONAAPLICAR
        For Each h In historicos(0).HIJOSHISTORICOIRPF.ToList() : bd.DeleteObject(h) : Next
        For Each a In historicos(0).ASCENDIENTESHISTORICOIRPF.ToList() : bd.DeleteObject(a) : Next
        bd.DeleteObject(historicos(0))
    End Sub

End Class
