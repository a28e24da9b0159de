<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GTHelp
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GTHelp))
        Me.HelpPicture = New System.Windows.Forms.PictureBox()
        Me.CloseHelpButton = New System.Windows.Forms.Button()
        Me.HelpText = New System.Windows.Forms.Label()
        Me.PrevButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        CType(Me.HelpPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HelpPicture
        '
        Me.HelpPicture.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpPicture.Location = New System.Drawing.Point(113, 55)
        Me.HelpPicture.Name = "HelpPicture"
        Me.HelpPicture.Size = New System.Drawing.Size(444, 314)
        Me.HelpPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.HelpPicture.TabIndex = 0
        Me.HelpPicture.TabStop = False
        '
        'CloseHelpButton
        '
        Me.CloseHelpButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CloseHelpButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseHelpButton.Location = New System.Drawing.Point(646, 23)
        Me.CloseHelpButton.Name = "CloseHelpButton"
        Me.CloseHelpButton.Size = New System.Drawing.Size(41, 38)
        Me.CloseHelpButton.TabIndex = 1
        Me.CloseHelpButton.Text = "X"
        Me.CloseHelpButton.UseVisualStyleBackColor = False
        '
        'HelpText
        '
        Me.HelpText.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpText.Location = New System.Drawing.Point(110, 391)
        Me.HelpText.Name = "HelpText"
        Me.HelpText.Size = New System.Drawing.Size(313, 94)
        Me.HelpText.TabIndex = 2
        Me.HelpText.Text = "Label1"
        '
        'PrevButton
        '
        Me.PrevButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PrevButton.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrevButton.Location = New System.Drawing.Point(493, 482)
        Me.PrevButton.Name = "PrevButton"
        Me.PrevButton.Size = New System.Drawing.Size(102, 44)
        Me.PrevButton.TabIndex = 3
        Me.PrevButton.Text = "Previous"
        Me.PrevButton.UseVisualStyleBackColor = False
        '
        'NextButton
        '
        Me.NextButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.NextButton.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NextButton.Location = New System.Drawing.Point(601, 482)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(102, 44)
        Me.NextButton.TabIndex = 4
        Me.NextButton.Text = "Next"
        Me.NextButton.UseVisualStyleBackColor = False
        '
        'GTHelp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(728, 550)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.PrevButton)
        Me.Controls.Add(Me.HelpText)
        Me.Controls.Add(Me.CloseHelpButton)
        Me.Controls.Add(Me.HelpPicture)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "GTHelp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gentrieve Help"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.HelpPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HelpPicture As System.Windows.Forms.PictureBox
    Friend WithEvents CloseHelpButton As System.Windows.Forms.Button
    Friend WithEvents HelpText As System.Windows.Forms.Label
    Friend WithEvents PrevButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
End Class
