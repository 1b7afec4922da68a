<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class ucEventEditor
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''txtDescription name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents txtDescription As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''spRunEvery name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents spRunEvery As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''intRunEvery name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents intRunEvery As Global.Xceed.Wpf.Toolkit.IntegerUpDown
    
    '''<summary>
    '''tbRunsOnly name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tbRunsOnly As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''cboInterval name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cboInterval As Global.System.Windows.Controls.ComboBox
    
    '''<summary>
    '''spRunAt name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents spRunAt As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''TimePic name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TimePic As Global.Xceed.Wpf.Toolkit.DateTimeUpDown
    
    '''<summary>
    '''DatePic name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents DatePic As Global.Xceed.Wpf.Toolkit.DateTimePicker
    
    '''<summary>
    '''btnOK name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btnOK As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''btnCancel name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btnCancel As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''brdLastRun name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents brdLastRun As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''txtLastRun name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents txtLastRun As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''lstTasks name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lstTasks As Global.System.Windows.Controls.ListBox
    
    '''<summary>
    '''cmnuEdit name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cmnuEdit As Global.System.Windows.Controls.MenuItem
    
    '''<summary>
    '''cmnuRun name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cmnuRun As Global.System.Windows.Controls.MenuItem
    
    '''<summary>
    '''cmnuDeleteTask name field
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cmnuDeleteTask As Global.System.Windows.Controls.MenuItem
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/DvdpScheduler3;component/uceventeditor.xaml", Global.System.UriKind.Relative)
        
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.txtDescription = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 2) Then
            Me.spRunEvery = CType(target,Global.System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 3) Then
            Me.intRunEvery = CType(target,Global.Xceed.Wpf.Toolkit.IntegerUpDown)
            Return
        End If
        If (connectionId = 4) Then
            Me.tbRunsOnly = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.cboInterval = CType(target,Global.System.Windows.Controls.ComboBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.spRunAt = CType(target,Global.System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 7) Then
            Me.TimePic = CType(target,Global.Xceed.Wpf.Toolkit.DateTimeUpDown)
            Return
        End If
        If (connectionId = 8) Then
            Me.DatePic = CType(target,Global.Xceed.Wpf.Toolkit.DateTimePicker)
            Return
        End If
        If (connectionId = 9) Then
            Me.btnOK = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 10) Then
            Me.btnCancel = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 11) Then
            Me.brdLastRun = CType(target,Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 12) Then
            Me.txtLastRun = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.lstTasks = CType(target,Global.System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.cmnuEdit = CType(target,Global.System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 15) Then
            Me.cmnuRun = CType(target,Global.System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 16) Then
            Me.cmnuDeleteTask = CType(target,Global.System.Windows.Controls.MenuItem)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
