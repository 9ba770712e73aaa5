' Nested helper classes hold filter parameters for this control's queries over bdParlamento
' entities and expose them as Boolean predicates that fit Func delegates. pt tests
' DIFERENCIATRIENIOS rows against the dates fal and fat, and picks INCIDENCIAS by year, month and
' concept, reading the year through its pu reference. py filters payroll headers and their lines
' by id lists and general concept ids, and runs the same date test with fbu and fcc. pu, pv, pw,
' px and py have copy constructors that leave defaults when the source is Nothing. All fields are
' public and must be filled before any predicate runs.
Imports System.Data.Objects.DataClasses
Imports zendaVex

Partial Public Class ucHijosMenoresDeUnosAnos
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

    Partial Friend NotInheritable Class pt
        Public fal As Date
        Public fat As Date
        Public fau As Integer
        Public fav As Integer
        ''' <summary>
        ''' Shared year holder. It must be assigned before fbk or fbl is called, or reading fax.fbm
        ''' throws NullReferenceException.
        ''' </summary>
        Public fax As pu

        ''' <summary>
        ''' The comparisons on nullable dates give a Boolean?, and .Value unwraps it. A row with no
        ''' FECHABAJA passes through the first clause. For example, a row that starts on or before
        ''' fal and ends after fat passes through the third clause. And does not short-circuit, so
        ''' every comparison is evaluated.
        ''' </summary>
        Friend Function fbi(x As bdParlamento.DIFERENCIATRIENIOS) As Boolean
            Return ((x.FECHABAJA Is Nothing OrElse (x.FECHAALTA >= fal And x.FECHABAJA >= fat)) Or
                    (x.FECHAALTA >= fal And x.FECHABAJA <= fat) Or
                    (x.FECHAALTA <= fal And x.FECHABAJA >= fal And x.FECHABAJA >= fat) Or
                    (x.FECHAALTA <= fal And x.FECHABAJA <= fat)).Value
        End Function

        ''' <summary>
        ''' Same test as fbi, with the same fields and clauses.
        ''' </summary>
        Friend Function fbj(x As bdParlamento.DIFERENCIATRIENIOS) As Boolean
            Return ((x.FECHABAJA Is Nothing OrElse (x.FECHAALTA >= fal And x.FECHABAJA >= fat)) Or
                    (x.FECHAALTA >= fal And x.FECHABAJA <= fat) Or
                    (x.FECHAALTA <= fal And x.FECHABAJA >= fal And x.FECHABAJA >= fat) Or
                    (x.FECHAALTA <= fal And x.FECHABAJA <= fat)).Value
        End Function

        Friend Function fbk(x As bdParlamento.INCIDENCIAS) As Boolean
            ' Matches incidences in the year held by fax whose payroll month is 3, 9 or 10 and
            ' whose concept is fau.
            Return (x.AÑONOMINA = fax.fbm And (x.MESNOMINA = 3 Or x.MESNOMINA = 9 Or x.MESNOMINA = 10) And x.IDCONCEPTONOMINA = fau).Value
        End Function

        Friend Function fbl(x As bdParlamento.INCIDENCIAS) As Boolean
            ' Matches incidences in the same year but only for month 12, with concept fav instead
            ' of fau.
            Return (x.AÑONOMINA = fax.fbm And x.MESNOMINA = 12 And x.IDCONCEPTONOMINA = fav).Value
        End Function
    End Class

    Friend NotInheritable Class pu
        Public fbm As Integer

        Public Sub New(source As pu)
            If source IsNot Nothing Then
                fbm = source.fbm
            End If
        End Sub
    End Class

    Friend NotInheritable Class pv
        Public fbn As Integer?

        Public Sub New(source As pv)
            If source IsNot Nothing Then
                fbn = source.fbn
            End If
        End Sub
    End Class

    Friend NotInheritable Class pw
        Public fbo As Integer?

        Public Sub New(source As pw)
            If source IsNot Nothing Then
                fbo = source.fbo
            End If
        End Sub
    End Class

    Friend NotInheritable Class px
        Public fbp As bdParlamento.PERSONAS
        Public fbq As pt

        ''' <summary>
        ''' Only fbp is copied. fbq stays Nothing in the new instance.
        ''' </summary>
        Public Sub New(source As px)
            If source IsNot Nothing Then
                fbp = source.fbp
            End If
        End Sub
    End Class

    Partial Friend NotInheritable Class py
        Public fbr As Integer
        Public fbs As Integer
        Public fbt As Integer
        Public fbu As Date
        Public fbv As Date
        Public fbw As Integer
        Public fbx As Integer
        Public fby As List(Of Integer)
        Public fbz As List(Of Integer)
        Public fca As Integer
        Public fcb As Integer
        Public fcc As Date
        Public fcd As Integer
        Public fce As Integer
        Public fcf As Integer
        Public fcg As Object
        Public fch As Func(Of bdParlamento.NOMINATRABAJADORCABECERA, Boolean)
        Public fci As Func(Of bdParlamento.NOMINATRABAJADORLINEA, Boolean)
        Public fcj As Func(Of bdParlamento.NOMINATRABAJADORCABECERA, IEnumerable(Of bdParlamento.NOMINATRABAJADORLINEA))
        Public fck As Func(Of bdParlamento.DIFERENCIATRIENIOS, Boolean)
        Public fcl As Func(Of bdParlamento.DIFERENCIATRIENIOS, Boolean)
        Public fcm As Func(Of bdParlamento.INCIDENCIAS, Boolean)
        Public fcn As Func(Of bdParlamento.INCIDENCIAS, Boolean)

        ''' <summary>
        ''' fby and fbz are List references, so the copy and the source share the same lists. The
        ''' delegate fields fch to fcn and fcg are not copied, so they start as Nothing.
        ''' </summary>
        Public Sub New(source As py)
            If source IsNot Nothing Then
                fbr = source.fbr
                fbs = source.fbs
                fbt = source.fbt
                fbu = source.fbu
                fbv = source.fbv
                fbw = source.fbw
                fbx = source.fbx
                fby = source.fby
                fbz = source.fbz
                fca = source.fca
                fcb = source.fcb
                fcc = source.fcc
                fcd = source.fcd
                fce = source.fce
                fcf = source.fcf
            End If
        End Sub

        Friend Function fco(x As bdParlamento.NOMINATRABAJADORCABECERA) As Boolean
            ' Selects headers whose IDNOMINA is in fby, excluding deputy settlements.
            ' IDNOMINA.Value throws if the id is Nothing.
            Return fby.Contains(x.IDNOMINA.Value) And Not x.ESLIQUIDACIONDIPUTADO
        End Function

        Friend Function fcp(x As bdParlamento.NOMINATRABAJADORCABECERA) As IEnumerable(Of bdParlamento.NOMINATRABAJADORLINEA)
            Dim lineas As ICollection(Of bdParlamento.NOMINATRABAJADORLINEA) = x.NOMINATRABAJADORLINEA
            ' The line filter is built on the first call and reused afterwards. It reads fbz, fca
            ' and fcb each time it is evaluated, not when it is created.
            If fci Is Nothing Then
                fci = Function(y As bdParlamento.NOMINATRABAJADORLINEA) fbz.Contains(y.NOMINATRABAJADORCABECERA.IDNOMINA.Value) And Not y.NOMINATRABAJADORCABECERA.ESLIQUIDACIONDIPUTADO And (y.IDCONCEPTOGENERAL = fca Or y.IDCONCEPTOGENERAL = fcb)
            End If
            ' Enumerable.Where is deferred, so each line is tested through its back-reference to
            ' the header only when the result is enumerated.
            Return Enumerable.Where(Of bdParlamento.NOMINATRABAJADORLINEA)(lineas, fci)
        End Function

        ''' <summary>
        ''' Same overlap test as pt.fbi, using fbu as the start and fcc as the end.
        ''' </summary>
        Friend Function fcr(x As bdParlamento.DIFERENCIATRIENIOS) As Boolean
            Return ((x.FECHABAJA Is Nothing OrElse (x.FECHAALTA >= fbu And x.FECHABAJA >= fcc)) Or
                    (x.FECHAALTA >= fbu And x.FECHABAJA <= fcc) Or
                    (x.FECHAALTA <= fbu And x.FECHABAJA >= fbu And x.FECHABAJA >= fcc) Or
                    (x.FECHAALTA <= fbu And x.FECHABAJA <= fcc)).Value
        End Function
    End Class
End Class
