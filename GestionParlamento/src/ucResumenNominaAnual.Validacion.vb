Imports zendaVex
Imports DevExpress.XtraPrinting
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ucResumenNominaAnual
    Inherits UserControl
    Implements IApLineas

    Private ElementosSeleccionados As New SelectionHelper(Of Integer)

    ''' <summary>
    ''' Validation handler for the year editor: it only sets e.IsValid and leaves the entered value
    ''' unchanged.
    ''' </summary>
    Private Sub teAño_Validate(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs)
        Dim año As Integer
        ' e.Value arrives as Object and is implicitly converted to Integer before the range check.
        año = e.Value
        ' Bounds are inclusive: 2015 and 2099 pass, while 2014 or 2100 mark the entry invalid.
        If año < 2015 Or año > 2099 Then
            e.IsValid = False
        Else
            e.IsValid = True
        End If
    End Sub

End Class
