Imports System.Linq

''' <summary>Members of a payroll header that are not columns.</summary>
Partial Public Class NOMINATRABAJADORCABECERA

    ''' <summary>
    ''' Whether Otra is another header of the same person in a payroll of the same month and year as
    ''' this one (the SILTRA file then marks the worker's data as complementary).
    ''' </summary>
    Public Function ING(ByVal Otra As NOMINATRABAJADORCABECERA) As Boolean
        Return Otra IsNot Me AndAlso Otra.IDPERSONA = IDPERSONA AndAlso Otra.NOMINAS IsNot Nothing AndAlso NOMINAS IsNot Nothing AndAlso
            Otra.IDNOMINA <> IDNOMINA AndAlso Otra.NOMINAS.AÑO = NOMINAS.AÑO AndAlso Otra.NOMINAS.MES = NOMINAS.MES
    End Function

    ''' <summary>NIF of the payslip's person (liquidaciones.CompletaPeriodosSiltra matches sick-leave stretches by it).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public ReadOnly Property DNITRABAJADOR As String
        Get
            Return If(PERSONAS Is Nothing, Nothing, PERSONAS.NIF)
        End Get
    End Property

    ''' <summary>As ING (used for the solidarity contribution lines).</summary>
    Public Function inh(ByVal Otra As NOMINATRABAJADORCABECERA) As Boolean
        Return ING(Otra)
    End Function

End Class
