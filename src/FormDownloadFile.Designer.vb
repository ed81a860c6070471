<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDownloadFile
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.LabelDownloadProgressValue = New System.Windows.Forms.Label()
        Me.LabelDownloadSpeedValue = New System.Windows.Forms.Label()
        Me.LabelPercentCompleteValue = New System.Windows.Forms.Label()
        Me.LabelDownloadProgress = New System.Windows.Forms.Label()
        Me.LabelDownloadSpeed = New System.Windows.Forms.Label()
        Me.LabelPercentComplete = New System.Windows.Forms.Label()
        Me.LabelEstimatedTimeRemainingValue = New System.Windows.Forms.Label()
        Me.LabelEstimatedTimeRemaining = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(149, 249)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(143, 26)
        Me.btnCancel.TabIndex = 17
        Me.btnCancel.Text = "Cancel Download"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(37, 186)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(384, 35)
        Me.ProgressBar.TabIndex = 15
        '
        'LabelDownloadProgressValue
        '
        Me.LabelDownloadProgressValue.AutoSize = True
        Me.LabelDownloadProgressValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownloadProgressValue.Location = New System.Drawing.Point(239, 104)
        Me.LabelDownloadProgressValue.Name = "LabelDownloadProgressValue"
        Me.LabelDownloadProgressValue.Size = New System.Drawing.Size(89, 20)
        Me.LabelDownloadProgressValue.TabIndex = 14
        Me.LabelDownloadProgressValue.Text = "<progress>"
        '
        'LabelDownloadSpeedValue
        '
        Me.LabelDownloadSpeedValue.AutoSize = True
        Me.LabelDownloadSpeedValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownloadSpeedValue.Location = New System.Drawing.Point(239, 71)
        Me.LabelDownloadSpeedValue.Name = "LabelDownloadSpeedValue"
        Me.LabelDownloadSpeedValue.Size = New System.Drawing.Size(143, 20)
        Me.LabelDownloadSpeedValue.TabIndex = 13
        Me.LabelDownloadSpeedValue.Text = "<download speed>"
        '
        'LabelPercentCompleteValue
        '
        Me.LabelPercentCompleteValue.AutoSize = True
        Me.LabelPercentCompleteValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPercentCompleteValue.Location = New System.Drawing.Point(239, 38)
        Me.LabelPercentCompleteValue.Name = "LabelPercentCompleteValue"
        Me.LabelPercentCompleteValue.Size = New System.Drawing.Size(150, 20)
        Me.LabelPercentCompleteValue.TabIndex = 12
        Me.LabelPercentCompleteValue.Text = "<percent complete>"
        '
        'LabelDownloadProgress
        '
        Me.LabelDownloadProgress.AutoSize = True
        Me.LabelDownloadProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownloadProgress.Location = New System.Drawing.Point(82, 104)
        Me.LabelDownloadProgress.Name = "LabelDownloadProgress"
        Me.LabelDownloadProgress.Size = New System.Drawing.Size(151, 20)
        Me.LabelDownloadProgress.TabIndex = 11
        Me.LabelDownloadProgress.Text = "Download Progress:"
        '
        'LabelDownloadSpeed
        '
        Me.LabelDownloadSpeed.AutoSize = True
        Me.LabelDownloadSpeed.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownloadSpeed.Location = New System.Drawing.Point(99, 71)
        Me.LabelDownloadSpeed.Name = "LabelDownloadSpeed"
        Me.LabelDownloadSpeed.Size = New System.Drawing.Size(135, 20)
        Me.LabelDownloadSpeed.TabIndex = 10
        Me.LabelDownloadSpeed.Text = "Download Speed:"
        '
        'LabelPercentComplete
        '
        Me.LabelPercentComplete.AutoSize = True
        Me.LabelPercentComplete.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPercentComplete.Location = New System.Drawing.Point(93, 38)
        Me.LabelPercentComplete.Name = "LabelPercentComplete"
        Me.LabelPercentComplete.Size = New System.Drawing.Size(140, 20)
        Me.LabelPercentComplete.TabIndex = 9
        Me.LabelPercentComplete.Text = "Percent Complete:"
        '
        'LabelEstimatedTimeRemainingValue
        '
        Me.LabelEstimatedTimeRemainingValue.AutoSize = True
        Me.LabelEstimatedTimeRemainingValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEstimatedTimeRemainingValue.Location = New System.Drawing.Point(239, 137)
        Me.LabelEstimatedTimeRemainingValue.Name = "LabelEstimatedTimeRemainingValue"
        Me.LabelEstimatedTimeRemainingValue.Size = New System.Drawing.Size(50, 20)
        Me.LabelEstimatedTimeRemainingValue.TabIndex = 19
        Me.LabelEstimatedTimeRemainingValue.Text = "<eta>"
        '
        'LabelEstimatedTimeRemaining
        '
        Me.LabelEstimatedTimeRemaining.AutoSize = True
        Me.LabelEstimatedTimeRemaining.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEstimatedTimeRemaining.Location = New System.Drawing.Point(33, 137)
        Me.LabelEstimatedTimeRemaining.Name = "LabelEstimatedTimeRemaining"
        Me.LabelEstimatedTimeRemaining.Size = New System.Drawing.Size(203, 20)
        Me.LabelEstimatedTimeRemaining.TabIndex = 18
        Me.LabelEstimatedTimeRemaining.Text = "Estimated Time Remaining:"
        '
        'FormDownloadFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(463, 306)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelEstimatedTimeRemainingValue)
        Me.Controls.Add(Me.LabelEstimatedTimeRemaining)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.LabelDownloadProgressValue)
        Me.Controls.Add(Me.LabelDownloadSpeedValue)
        Me.Controls.Add(Me.LabelPercentCompleteValue)
        Me.Controls.Add(Me.LabelDownloadProgress)
        Me.Controls.Add(Me.LabelDownloadSpeed)
        Me.Controls.Add(Me.LabelPercentComplete)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDownloadFile"
        Me.Text = "Downloading File ..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelDownloadProgressValue As System.Windows.Forms.Label
    Friend WithEvents LabelDownloadSpeedValue As System.Windows.Forms.Label
    Friend WithEvents LabelPercentCompleteValue As System.Windows.Forms.Label
    Friend WithEvents LabelDownloadProgress As System.Windows.Forms.Label
    Friend WithEvents LabelDownloadSpeed As System.Windows.Forms.Label
    Friend WithEvents LabelPercentComplete As System.Windows.Forms.Label
    Friend WithEvents LabelEstimatedTimeRemainingValue As System.Windows.Forms.Label
    Friend WithEvents LabelEstimatedTimeRemaining As System.Windows.Forms.Label
End Class
