Partial Public Class UserControl1
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Docked to fill, the list resizes with the whole control.
    ''' </summary>
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.ForeColor = System.Drawing.Color.Black
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Name = "ListBox1"
        '
        'UserControl1
        '
        Me.Controls.Add(Me.ListBox1)
        Me.Name = "UserControl1"
        Me.Size = New System.Drawing.Size(250, 300)
        Me.ResumeLayout(False)
    End Sub
End Class
