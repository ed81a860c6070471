<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUnhandledException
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
    Friend WithEvents LabelOops As System.Windows.Forms.Label
    Friend WithEvents tbText As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelOops = New System.Windows.Forms.Label()
        Me.tbText = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelOops
        '
        Me.LabelOops.AutoSize = True
        Me.LabelOops.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelOops.Location = New System.Drawing.Point(177, 19)
        Me.LabelOops.Name = "LabelOops"
        Me.LabelOops.Size = New System.Drawing.Size(256, 25)
        Me.LabelOops.TabIndex = 0
        Me.LabelOops.Text = "Something went wrong!"
        '
        'tbText
        '
        Me.tbText.Location = New System.Drawing.Point(34, 72)
        Me.tbText.Multiline = True
        Me.tbText.Name = "tbText"
        Me.tbText.ReadOnly = True
        Me.tbText.Size = New System.Drawing.Size(543, 223)
        Me.tbText.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(259, 323)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(93, 34)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'FormUnhandledException
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(611, 384)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.tbText)
        Me.Controls.Add(Me.LabelOops)
        Me.Name = "FormUnhandledException"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Unhandled Exception"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
