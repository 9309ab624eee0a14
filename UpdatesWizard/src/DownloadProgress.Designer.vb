Partial Class DownloadProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents CancelButt As System.Windows.Forms.Button
    Friend WithEvents ProgressLabel1 As System.Windows.Forms.Label
    Friend WithEvents ProgressLabel2 As System.Windows.Forms.Label
    Friend WithEvents ProgressLabel3 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Bar = New System.Windows.Forms.ProgressBar
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.ProgressLabel1 = New System.Windows.Forms.Label
        Me.CancelButt = New System.Windows.Forms.Button
        Me.ProgressLabel2 = New System.Windows.Forms.Label
        Me.ProgressLabel3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Bar
        '
        Me.Bar.Location = New System.Drawing.Point(24, 40)
        Me.Bar.Name = "Bar"
        Me.Bar.Size = New System.Drawing.Size(312, 23)
        Me.Bar.Step = 5
        Me.Bar.TabIndex = 0
        Me.Bar.Value = 1
        '
        'TitleLabel
        '
        Me.TitleLabel.Location = New System.Drawing.Point(24, 16)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(304, 16)
        Me.TitleLabel.TabIndex = 1
        Me.TitleLabel.Text = "Downloading Update ..."
        '
        'ProgressLabel1
        '
        Me.ProgressLabel1.Location = New System.Drawing.Point(24, 72)
        Me.ProgressLabel1.Name = "ProgressLabel1"
        Me.ProgressLabel1.Size = New System.Drawing.Size(312, 16)
        Me.ProgressLabel1.TabIndex = 2
        '
        'CancelButt
        '
        Me.CancelButt.Location = New System.Drawing.Point(296, 96)
        Me.CancelButt.Name = "CancelButt"
        Me.CancelButt.Size = New System.Drawing.Size(48, 24)
        Me.CancelButt.TabIndex = 3
        Me.CancelButt.Text = "cancel"
        '
        'ProgressLabel2
        '
        Me.ProgressLabel2.Location = New System.Drawing.Point(24, 88)
        Me.ProgressLabel2.Name = "ProgressLabel2"
        Me.ProgressLabel2.Size = New System.Drawing.Size(264, 16)
        Me.ProgressLabel2.TabIndex = 4
        '
        'ProgressLabel3
        '
        Me.ProgressLabel3.Location = New System.Drawing.Point(24, 104)
        Me.ProgressLabel3.Name = "ProgressLabel3"
        Me.ProgressLabel3.Size = New System.Drawing.Size(264, 16)
        Me.ProgressLabel3.TabIndex = 5
        '
        'DownloadProgress
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(358, 132)
        Me.Controls.Add(Me.ProgressLabel3)
        Me.Controls.Add(Me.ProgressLabel2)
        Me.Controls.Add(Me.CancelButt)
        Me.Controls.Add(Me.ProgressLabel1)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.Bar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "DownloadProgress"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Downloading"
        Me.ResumeLayout(False)

    End Sub

End Class
