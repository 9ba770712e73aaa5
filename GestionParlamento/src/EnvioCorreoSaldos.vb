Imports System.Data.Objects.DataClasses
Imports bdParlamento
Imports norbeno.Extensiones
''' <summary>
''' EntityObject supplies the OnPropertyChanged used by the string setters. SaldoSemestreFinal and
''' SaldoSemestreAdetraer have no string counterpart, so they can only be read or set as TimeSpan?.
''' </summary>
Public Class EnvioCorreoSaldos
    Inherits EntityObject
    'Esta clase la creo con los datos extraidos de la base de datos para poder generar las plantillas con los saldos de 
    'horas y enviárselas a cada persona

    ' Declaración de propiedades
    ' [1] Saldo semestre anterior
    Public Property SaldoSemestreAnterior As TimeSpan?
    ' [2] Saldo semestre anterior horas recuperables
    Public Property SaldoSemestreAnteriorHorasRecuperables As TimeSpan?
    ' [3] Saldo semestre total
    Public Property SaldoSemestre As TimeSpan?
    ' 20250731 Saldo semestre final
    Public Property SaldoSemestreFinal As TimeSpan?
    ' 20250801 Saldo semestre a detraer
    Public Property SaldoSemestreAdetraer As TimeSpan?
    ' 20250801 CAMBIO 20250530 No computaran las horas recuperables en el saldo del mes
    ' Saldo semestre final horas recuperables
    Public Property SaldoSemestreFinalHorasRecuperables As TimeSpan?
    ' [4] Saldo semestre total horas recuperables
    Public Property SaldoSemestreHorasRecuperables As TimeSpan?
    ' [ ] Compensación semestre anterior
    Public Property CompensacionSemestreAnterior As TimeSpan?
    ' [5] Saldo mes
    Public Property SaldoMes As TimeSpan?
    ' CAMBIO 20250530 No computaran las horas recuperables en el saldo del mes
    ' Saldo mes horas recuperables
    Public Property SaldoMesHorasRecuperables As TimeSpan?

    Public Property TipoCorreo As Integer
    Public Property Correo As String
    Public Property ApellidosNombre As String
    Public Property Idpersona As Integer
    Public Property Idhorasmes As Integer

    ' Declaración de propiedades que retornaran string en base al valor de un TimeSpan?
    ' [1s] Saldo semestre anterior
    Public Property SALDOSEMESTREANTERIORSTRING As String
        Get
            ' The text is rebuilt from the TimeSpan? on every read and never stored, so the
            ' nullable value is the only source for both properties.
            Return SaldoSemestreAnterior.TimeSpanAHoraString()
        End Get
        Set(value As String)
            SaldoSemestreAnterior = value.HoraStringATimeSpan()
            ' Change notification is raised only under the string property's name, so anything
            ' bound to the TimeSpan? property is not told. The literal must match the property
            ' name exactly or the binding will not refresh.
            OnPropertyChanged("SALDOSEMESTREANTERIORSTRING")
        End Set
    End Property
    ' [2s] Saldo semestre anterior horas recuperables
    Public Property SALDOSEMESTREANTERIORHORASRECUPERABLESSTRING As String
        Get
            Return SaldoSemestreAnteriorHorasRecuperables.TimeSpanAHoraString()
        End Get
        Set(value As String)
            SaldoSemestreAnteriorHorasRecuperables = value.HoraStringATimeSpan()
            OnPropertyChanged("SALDOSEMESTREANTERIORHORASRECUPERABLESSTRING")
        End Set
    End Property
    ' [3s] Saldo semestre total
    Public Property SALDOSEMESTRESTRING As String
        Get
            Return SaldoSemestre.TimeSpanAHoraString()
        End Get
        Set(value As String)
            SaldoSemestre = value.HoraStringATimeSpan()
            OnPropertyChanged("SALDOSEMESTRESTRING")
        End Set
    End Property
    ' [4s] Saldo semestre total horas recuperables
    Public Property SALDOSEMESTREHORASRECUPERABLESSTRING As String
        Get
            Return SaldoSemestreHorasRecuperables.TimeSpanAHoraString()
        End Get
        Set(value As String)
            SaldoSemestreHorasRecuperables = value.HoraStringATimeSpan()
            OnPropertyChanged("SALDOSEMESTREHORASRECUPERABLESSTRING")
        End Set
    End Property
    ' [5s] Saldo mes
    Public Property SALDOMESSTRING As String
        Get
            Return SaldoMes.TimeSpanAHoraString()
        End Get
        Set(value As String)
            SaldoMes = value.HoraStringATimeSpan()
            OnPropertyChanged("SALDOMESSTRING")
        End Set
    End Property
    ' [5s] Saldo mes horas recuperables
    Public Property SALDOMESHORASRECUPERABLESSTRING As String
        Get
            ' The recoverable-hour month balance is kept apart from SaldoMes, and nothing here
            ' adds one into the other.
            Return SaldoMesHorasRecuperables.TimeSpanAHoraString()
        End Get
        Set(value As String)
            SaldoMesHorasRecuperables = value.HoraStringATimeSpan()
            OnPropertyChanged("SALDOMESHORASRECUPERABLESSTRING")
        End Set
    End Property
    ' [ ] Compensación semestre anterior
    Public Property COMPENSACIONSEMESTREANTERIORSTRING As String
        Get
            Return CompensacionSemestreAnterior.TimeSpanAHoraString()
        End Get
        Set(value As String)
            ' Any string the setter receives is parsed straight into the stored TimeSpan?, so a
            ' later read returns the formatted value, not the text that was written.
            CompensacionSemestreAnterior = value.HoraStringATimeSpan()
            OnPropertyChanged("COMPENSACIONSEMESTREANTERIORSTRING")
        End Set
    End Property

    Dim bd As parlamentoEntities

End Class
