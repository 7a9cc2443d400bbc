''' <summary>
''' The "Custom settings" tab of the Drafting Settings dialog: shows m_DraftingSetting and stores the
''' edited text there when the dialog's OK runs OnOk.
''' </summary>
Partial Class draftingSettingsTabCtrl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    Public Sub New()
        InitializeComponent()
        TextBox1.Text = Webcast_8_Demos.m_DraftingSetting
    End Sub

    Public Sub OnOk()
        Webcast_8_Demos.m_DraftingSetting = TextBox1.Text
    End Sub

    Private Sub InitializeComponent()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 12)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(220, 20)
        '
        'draftingSettingsTabCtrl
        '
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "draftingSettingsTabCtrl"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
