<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared WithEvents so that handler methods can attach to it with a Handles
    ''' clause. Every one stays Nothing until InitializeComponent runs, so no code may touch a
    ''' control before that call.
    ''' </summary>
    Friend WithEvents resultsBox As System.Windows.Forms.TextBox
    Friend WithEvents timeBox As System.Windows.Forms.TextBox
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents aTextBox As System.Windows.Forms.TextBox
    Friend WithEvents answerLabel As System.Windows.Forms.Label
    Friend WithEvents button1 As System.Windows.Forms.Button
    Friend WithEvents infoLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can read and write the
    ''' controls directly without marshalling.
    ''' </summary>
    Friend WithEvents tickTimer As System.Windows.Forms.Timer
    Friend WithEvents percentBox As System.Windows.Forms.TextBox
    Friend WithEvents confirmTimeButton As System.Windows.Forms.Button
    Friend WithEvents zeroTimeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents button2 As System.Windows.Forms.Button
    Friend WithEvents redoBox As System.Windows.Forms.TextBox
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents refreshBox As System.Windows.Forms.TextBox
    Friend WithEvents label6 As System.Windows.Forms.Label
    Friend WithEvents resultTextBox As System.Windows.Forms.TextBox
    Friend WithEvents romeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents questionImage As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' This state is shared by the form's handlers and is not set anywhere here. Each field
    ''' therefore starts at 0, False or Nothing until a handler assigns it.
    ''' </summary>
    Private _startTicks As Integer
    Private _currentTicks As Integer
    Private _elapsedTicks As Integer
    Private _firstText As String
    Private _quaternaryCounter As Integer
    Private _lastUpdateTicks As Integer
    Private _lastValue As String
    Private _thirdText As String
    Private _fourthText As String
    Private _fifthText As String
    Private _retryCount As Integer
    Private _clockText As String
    Private _flagOne As Boolean
    Private _flagTwo As Boolean
    Private _septenaryCounter As Integer

    ''' <summary>
    ''' Order matters here. The controls are built first, and only then is the message window
    ''' attached to the form's handle.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Reading Me.Handle forces the form's native window to be created if it does not exist
        ' yet, so MessageWindow always receives a valid handle.
        MySubclass = New MessageWindow(Me.Handle)
        MySubclass.HandlingEnabled = True
        AppState.GetState(1)
    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block ensures the base Form is always disposed, even if disposing the
        ' component container throws.
        Try
            ' Components are released only on an explicit Dispose call, not from the finalizer.
            ' _components stays Nothing when the designer added no components.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
