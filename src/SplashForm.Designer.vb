Partial Class SplashForm
    Private components As System.ComponentModel.IContainer
    Private progressBar As System.Windows.Forms.ProgressBar
    Private titleLabel As System.Windows.Forms.Label
    Private copyrightLabel As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing Then _background.Dispose()

        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.progressBar = New System.Windows.Forms.ProgressBar()
        Me.titleLabel = New System.Windows.Forms.Label()
        Me.copyrightLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        ' 
        ' progressBar
        ' 
        Me.progressBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left _
            Or System.Windows.Forms.AnchorStyles.Right
        Me.progressBar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.progressBar.Location = New System.Drawing.Point(0, 97)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New System.Drawing.Size(420, 3)
        Me.progressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.progressBar.TabIndex = 12
        ' 
        ' titleLabel
        ' 
        Me.titleLabel.AutoSize = True
        Me.titleLabel.BackColor = System.Drawing.Color.Transparent
        Me.titleLabel.Font = New System.Drawing.Font("Arial", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.titleLabel.ForeColor = System.Drawing.Color.White
        Me.titleLabel.Location = New System.Drawing.Point(43, 20)
        Me.titleLabel.Name = "titleLabel"
        Me.titleLabel.Size = New System.Drawing.Size(227, 22)
        Me.titleLabel.TabIndex = 13
        Me.titleLabel.Text = "label2"
        ' 
        ' copyrightLabel
        ' 
        Me.copyrightLabel.AutoSize = True
        Me.copyrightLabel.BackColor = System.Drawing.Color.Transparent
        Me.copyrightLabel.ForeColor = System.Drawing.Color.White
        Me.copyrightLabel.Location = New System.Drawing.Point(44, 51)
        Me.copyrightLabel.Name = "copyrightLabel"
        Me.copyrightLabel.Size = New System.Drawing.Size(205, 13)
        Me.copyrightLabel.TabIndex = 14
        Me.copyrightLabel.Text = "Copyright © Example Author 2005-2013"
        ' 
        ' SplashForm
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(420, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.copyrightLabel)
        Me.Controls.Add(Me.titleLabel)
        Me.Controls.Add(Me.progressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SplashForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "label2"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
