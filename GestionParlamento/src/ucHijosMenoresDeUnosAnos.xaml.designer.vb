Option Strict Off
Option Explicit On

Partial Public Class ucHijosMenoresDeUnosAnos
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas, System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''contenido Campo.
    '''</summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents contenido As System.Windows.Controls.Grid
    
    '''<summary>
    '''lgFiltro Campo.
    '''</summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lgFiltro As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''teAño Campo.
    '''</summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents teAño As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''gcTipo Campo.
    '''</summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcTipo As zendaVex.tsGridControl
    
    '''<summary>
    '''tvTipo Campo.
    '''</summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvTipo As DevExpress.Xpf.Grid.TableView
    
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
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/GestionParlamento;component/uchijosmenoresdeunosanos.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.contenido = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.lgFiltro = CType(target,DevExpress.Xpf.LayoutControl.LayoutGroup)
            Return
        End If
        If (connectionId = 3) Then
            Me.teAño = CType(target,DevExpress.Xpf.Editors.TextEdit)
            
            AddHandler CType(Me.teAño,DevExpress.Xpf.Editors.BaseEdit).Validate, New DevExpress.Xpf.Editors.Validation.ValidateEventHandler(AddressOf Me.teAño_Validate)
            Return
        End If
        If (connectionId = 4) Then
            Me.gcTipo = CType(target,zendaVex.tsGridControl)
            Return
        End If
        If (connectionId = 5) Then
            Me.tvTipo = CType(target,DevExpress.Xpf.Grid.TableView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
