' Partial WPF user control code that loads its XAML markup once and binds named elements to
' fields. InitializeComponent loads the markup, and the WPF loader then calls Connect once per
' connection id to assign each element.
Imports bd = bdParlamento
Imports System.ComponentModel
Imports DevExpress.Xpf.Grid
Imports zendaVex

Partial Public Class ucGeneracion190
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin, System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set before loading, so any later InitializeComponent call returns early instead of loading
    ''' the markup again.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/GestionParlamento;component/ucgeneracion190.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Ids 1 to 3 each assign one field and return.
        If (connectionId = 1) Then
            Me.contenido = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.lgDatosClase = CType(target, DevExpress.Xpf.LayoutControl.LayoutGroup)
            Return
        End If
        If (connectionId = 3) Then
            Me.teAño = CType(target, DevExpress.Xpf.Editors.TextEdit)
            ' Id 3 also subscribes teAño_Validate to the editor's Validate event.
            AddHandler CType(Me.teAño, DevExpress.Xpf.Editors.BaseEdit).Validate, New DevExpress.Xpf.Editors.Validation.ValidateEventHandler(AddressOf Me.teAño_Validate)
            Return
        End If
        ' Only reached for ids other than 1 to 3.
        Me._contentLoaded = True
    End Sub
End Class
