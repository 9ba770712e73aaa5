' Report class that wires its footer's BeforePrint event to an empty handler.
Imports DevExpress.XtraReports.UI
Imports System.ComponentModel

Public Class xrpNominilla


    ''' <summary>
    ''' Leaves e.Cancel unset, so the footer still prints.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(sender As Object, e As CancelEventArgs) Handles ReportFooter.BeforePrint

    End Sub

End Class
