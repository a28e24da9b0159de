<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewGame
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewGame))
        Me.StartButton = New System.Windows.Forms.Button()
        Me.MyCancelButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GameName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GameLength = New System.Windows.Forms.ComboBox()
        Me.CustomGameGroup = New System.Windows.Forms.GroupBox()
        Me.ItemsToInclude = New System.Windows.Forms.CheckedListBox()
        Me.RPITextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RevealMapCB = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GameDifficulty = New System.Windows.Forms.ComboBox()
        Me.BeginWithItem = New System.Windows.Forms.CheckBox()
        Me.CustomGameGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'StartButton
        '
        Me.StartButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.StartButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartButton.Location = New System.Drawing.Point(175, 166)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(75, 37)
        Me.StartButton.TabIndex = 21
        Me.StartButton.Text = "Start"
        Me.StartButton.UseVisualStyleBackColor = False
        '
        'MyCancelButton
        '
        Me.MyCancelButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.MyCancelButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyCancelButton.Location = New System.Drawing.Point(90, 166)
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.Size = New System.Drawing.Size(79, 37)
        Me.MyCancelButton.TabIndex = 20
        Me.MyCancelButton.Text = "Cancel"
        Me.MyCancelButton.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Name:"
        '
        'GameName
        '
        Me.GameName.Location = New System.Drawing.Point(56, 12)
        Me.GameName.MaxLength = 11
        Me.GameName.Name = "GameName"
        Me.GameName.Size = New System.Drawing.Size(194, 20)
        Me.GameName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Game Length:"
        '
        'GameLength
        '
        Me.GameLength.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GameLength.FormattingEnabled = True
        Me.GameLength.Items.AddRange(New Object() {"Short", "Normal", "Long", "Full", "Custom..."})
        Me.GameLength.Location = New System.Drawing.Point(92, 47)
        Me.GameLength.Name = "GameLength"
        Me.GameLength.Size = New System.Drawing.Size(158, 21)
        Me.GameLength.TabIndex = 1
        '
        'CustomGameGroup
        '
        Me.CustomGameGroup.Controls.Add(Me.ItemsToInclude)
        Me.CustomGameGroup.Controls.Add(Me.RPITextBox)
        Me.CustomGameGroup.Controls.Add(Me.Label3)
        Me.CustomGameGroup.Location = New System.Drawing.Point(15, 169)
        Me.CustomGameGroup.Name = "CustomGameGroup"
        Me.CustomGameGroup.Size = New System.Drawing.Size(235, 213)
        Me.CustomGameGroup.TabIndex = 7
        Me.CustomGameGroup.TabStop = False
        Me.CustomGameGroup.Text = "Custom Game Options"
        Me.CustomGameGroup.Visible = False
        '
        'ItemsToInclude
        '
        Me.ItemsToInclude.CheckOnClick = True
        Me.ItemsToInclude.FormattingEnabled = True
        Me.ItemsToInclude.Location = New System.Drawing.Point(18, 61)
        Me.ItemsToInclude.Name = "ItemsToInclude"
        Me.ItemsToInclude.Size = New System.Drawing.Size(199, 139)
        Me.ItemsToInclude.TabIndex = 9
        Me.ItemsToInclude.ThreeDCheckBoxes = True
        '
        'RPITextBox
        '
        Me.RPITextBox.Location = New System.Drawing.Point(174, 28)
        Me.RPITextBox.Name = "RPITextBox"
        Me.RPITextBox.Size = New System.Drawing.Size(43, 20)
        Me.RPITextBox.TabIndex = 8
        Me.RPITextBox.Text = "3"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 31)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(153, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Generate # of Rooms per Item:"
        '
        'RevealMapCB
        '
        Me.RevealMapCB.AutoSize = True
        Me.RevealMapCB.Location = New System.Drawing.Point(15, 111)
        Me.RevealMapCB.Name = "RevealMapCB"
        Me.RevealMapCB.Size = New System.Drawing.Size(222, 17)
        Me.RevealMapCB.TabIndex = 3
        Me.RevealMapCB.Text = "Fully Revealed Map? (Except for Secrets)"
        Me.RevealMapCB.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 83)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Game Difficulty:"
        '
        'GameDifficulty
        '
        Me.GameDifficulty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GameDifficulty.FormattingEnabled = True
        Me.GameDifficulty.Items.AddRange(New Object() {"Easy", "Normal", "Hard"})
        Me.GameDifficulty.Location = New System.Drawing.Point(99, 80)
        Me.GameDifficulty.Name = "GameDifficulty"
        Me.GameDifficulty.Size = New System.Drawing.Size(151, 21)
        Me.GameDifficulty.TabIndex = 2
        '
        'BeginWithItem
        '
        Me.BeginWithItem.AutoSize = True
        Me.BeginWithItem.Location = New System.Drawing.Point(15, 135)
        Me.BeginWithItem.Name = "BeginWithItem"
        Me.BeginWithItem.Size = New System.Drawing.Size(196, 17)
        Me.BeginWithItem.TabIndex = 4
        Me.BeginWithItem.Text = "Begin with Random Additional Item?"
        Me.BeginWithItem.UseVisualStyleBackColor = True
        '
        'NewGame
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(266, 220)
        Me.ControlBox = False
        Me.Controls.Add(Me.BeginWithItem)
        Me.Controls.Add(Me.GameDifficulty)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.RevealMapCB)
        Me.Controls.Add(Me.CustomGameGroup)
        Me.Controls.Add(Me.GameLength)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.GameName)
        Me.Controls.Add(Me.MyCancelButton)
        Me.Controls.Add(Me.Label1)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "NewGame"
        Me.Text = "Start a New Gentrieve Game"
        Me.CustomGameGroup.ResumeLayout(False)
        Me.CustomGameGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents MyCancelButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GameName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GameLength As System.Windows.Forms.ComboBox
    Friend WithEvents CustomGameGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ItemsToInclude As System.Windows.Forms.CheckedListBox
    Friend WithEvents RPITextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RevealMapCB As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GameDifficulty As System.Windows.Forms.ComboBox
    Friend WithEvents BeginWithItem As System.Windows.Forms.CheckBox
End Class
