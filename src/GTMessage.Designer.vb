<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GTMessage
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
        Me.GTMsg = New System.Windows.Forms.Label
        Me.GTMButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'GTMsg
        '
        Me.GTMsg.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GTMsg.Location = New System.Drawing.Point(3, 6)
        Me.GTMsg.Name = "GTMsg"
        Me.GTMsg.Size = New System.Drawing.Size(297, 153)
        Me.GTMsg.TabIndex = 0
        Me.GTMsg.Text = "Label1"
        Me.GTMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GTMButton
        '
        Me.GTMButton.Location = New System.Drawing.Point(103, 165)
        Me.GTMButton.Name = "GTMButton"
        Me.GTMButton.Size = New System.Drawing.Size(107, 30)
        Me.GTMButton.TabIndex = 1
        Me.GTMButton.Text = "OK"
        Me.GTMButton.UseVisualStyleBackColor = True
        '
        'GTMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(306, 204)
        Me.ControlBox = False
        Me.Controls.Add(Me.GTMButton)
        Me.Controls.Add(Me.GTMsg)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "GTMessage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GTMsg As System.Windows.Forms.Label
    Friend WithEvents GTMButton As System.Windows.Forms.Button
End Class
