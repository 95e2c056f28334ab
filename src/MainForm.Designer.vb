Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents InputTextBox As TextBox
    Friend WithEvents IdBox As TextBox
    Friend WithEvents ClockTextBox As TextBox
    Friend WithEvents StartBox As TextBox
    Friend WithEvents TimeCaptionLabel As Label
    Friend WithEvents StartCaptionLabel As Label
    Friend WithEvents IdCaptionLabel As Label
    Friend WithEvents CodeTextBox As TextBox
    Friend WithEvents StatusLabel2 As Label
    Friend WithEvents FirstButton As Button
    Friend WithEvents StatusLabel As Label
    Friend WithEvents PollTimer As Timer
    Friend WithEvents SubmitButton As Button
    Friend WithEvents ActionTextBox As TextBox
    Friend WithEvents PriceLabel As Label
    Friend WithEvents TitleLabel As Label
    Friend WithEvents PostTimeBox As TextBox
    Friend WithEvents CheckButton As Button
    Friend WithEvents ConfirmButton As Button
    Friend WithEvents AutoRetryCheckBox As CheckBox
    Friend WithEvents AdvBox As TextBox
    Friend WithEvents FirstCaptionLabel As Label
    Friend WithEvents SecondButton As Button
    Friend WithEvents RedoButton As Button
    Friend WithEvents PathTextBox As TextBox
    Friend WithEvents RedoCaptionLabel As Label
    Friend WithEvents RefreshButton As Button
    Friend WithEvents NameTextBox As TextBox
    Friend WithEvents RefreshCaptionLabel As Label
    Friend WithEvents ManualButton As Button
    Friend WithEvents NoticeBox As TextBox
    Friend WithEvents StartButton As Button
    Friend WithEvents SyncButton As Button
    Friend WithEvents AnswerPicLabel As Label
    Friend WithEvents ProxyCheckBox As CheckBox
    Public WithEvents PageImageBox As PictureBox
    Friend WithEvents BackgroundLabel As Label
    Friend WithEvents ChannelCheckBox As CheckBox
    Private WithEvents MySubclass As MessageWindow

    Private Sub InitializeComponent()
        Me.CheckButton = New Button()
        Me.SubmitButton = New Button()
        Me.SuspendLayout()
        Me.CheckButton.Location = New Point(12, 12)
        Me.CheckButton.Name = "CheckButton"
        Me.CheckButton.Text = "Check"
        Me.SubmitButton.Location = New Point(93, 12)
        Me.SubmitButton.Name = "SubmitButton"
        Me.SubmitButton.Text = "Submit"
        Me.ClientSize = New Size(180, 47)
        Me.Controls.Add(Me.CheckButton)
        Me.Controls.Add(Me.SubmitButton)
        Me.Name = "MainForm"
        Me.Text = "App"
        Me.ResumeLayout(False)
    End Sub

End Class
