<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GentrieveGame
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GentrieveGame))
        Me.InfoPanel = New System.Windows.Forms.Panel
        Me.SWColor = New System.Windows.Forms.Panel
        Me.PWColor = New System.Windows.Forms.Panel
        Me.ShieldStatus = New System.Windows.Forms.Label
        Me.MapButton = New System.Windows.Forms.Button
        Me.HealthInfo = New System.Windows.Forms.Label
        Me.HealthPercent = New System.Windows.Forms.Label
        Me.SecondaryAmmo = New System.Windows.Forms.Label
        Me.PrimaryAmmo = New System.Windows.Forms.Label
        Me.SecondaryAction = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.PrimaryAction = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.AbilityList = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.WeaponList = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.NameLabel = New System.Windows.Forms.Label
        Me.ExitGameButton = New System.Windows.Forms.Button
        Me.SectorLabel = New System.Windows.Forms.Label
        Me.InfoPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'InfoPanel
        '
        Me.InfoPanel.BackColor = System.Drawing.Color.Black
        Me.InfoPanel.Controls.Add(Me.SWColor)
        Me.InfoPanel.Controls.Add(Me.PWColor)
        Me.InfoPanel.Controls.Add(Me.ShieldStatus)
        Me.InfoPanel.Controls.Add(Me.MapButton)
        Me.InfoPanel.Controls.Add(Me.HealthInfo)
        Me.InfoPanel.Controls.Add(Me.HealthPercent)
        Me.InfoPanel.Controls.Add(Me.SecondaryAmmo)
        Me.InfoPanel.Controls.Add(Me.PrimaryAmmo)
        Me.InfoPanel.Controls.Add(Me.SecondaryAction)
        Me.InfoPanel.Controls.Add(Me.Label4)
        Me.InfoPanel.Controls.Add(Me.PrimaryAction)
        Me.InfoPanel.Controls.Add(Me.Label3)
        Me.InfoPanel.Controls.Add(Me.AbilityList)
        Me.InfoPanel.Controls.Add(Me.Label1)
        Me.InfoPanel.Controls.Add(Me.WeaponList)
        Me.InfoPanel.Controls.Add(Me.Label2)
        Me.InfoPanel.Controls.Add(Me.NameLabel)
        Me.InfoPanel.ForeColor = System.Drawing.Color.White
        Me.InfoPanel.Location = New System.Drawing.Point(433, 30)
        Me.InfoPanel.Name = "InfoPanel"
        Me.InfoPanel.Size = New System.Drawing.Size(201, 668)
        Me.InfoPanel.TabIndex = 0
        '
        'SWColor
        '
        Me.SWColor.Location = New System.Drawing.Point(150, 276)
        Me.SWColor.Name = "SWColor"
        Me.SWColor.Size = New System.Drawing.Size(36, 33)
        Me.SWColor.TabIndex = 19
        '
        'PWColor
        '
        Me.PWColor.Location = New System.Drawing.Point(150, 211)
        Me.PWColor.Name = "PWColor"
        Me.PWColor.Size = New System.Drawing.Size(36, 33)
        Me.PWColor.TabIndex = 18
        '
        'ShieldStatus
        '
        Me.ShieldStatus.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShieldStatus.ForeColor = System.Drawing.Color.DodgerBlue
        Me.ShieldStatus.Location = New System.Drawing.Point(6, 395)
        Me.ShieldStatus.Name = "ShieldStatus"
        Me.ShieldStatus.Size = New System.Drawing.Size(180, 18)
        Me.ShieldStatus.TabIndex = 17
        Me.ShieldStatus.Text = "Shields: --"
        Me.ShieldStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ShieldStatus.Visible = False
        '
        'MapButton
        '
        Me.MapButton.BackColor = System.Drawing.Color.DimGray
        Me.MapButton.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapButton.Location = New System.Drawing.Point(36, 617)
        Me.MapButton.Name = "MapButton"
        Me.MapButton.Size = New System.Drawing.Size(127, 33)
        Me.MapButton.TabIndex = 16
        Me.MapButton.Text = "Display Map"
        Me.MapButton.UseVisualStyleBackColor = False
        '
        'HealthInfo
        '
        Me.HealthInfo.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HealthInfo.Location = New System.Drawing.Point(6, 380)
        Me.HealthInfo.Name = "HealthInfo"
        Me.HealthInfo.Size = New System.Drawing.Size(180, 18)
        Me.HealthInfo.TabIndex = 15
        Me.HealthInfo.Text = "Health: 10"
        Me.HealthInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'HealthPercent
        '
        Me.HealthPercent.Font = New System.Drawing.Font("Courier New", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HealthPercent.Location = New System.Drawing.Point(6, 337)
        Me.HealthPercent.Name = "HealthPercent"
        Me.HealthPercent.Size = New System.Drawing.Size(180, 53)
        Me.HealthPercent.TabIndex = 14
        Me.HealthPercent.Text = "100%"
        Me.HealthPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SecondaryAmmo
        '
        Me.SecondaryAmmo.AutoSize = True
        Me.SecondaryAmmo.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondaryAmmo.ForeColor = System.Drawing.Color.PaleTurquoise
        Me.SecondaryAmmo.Location = New System.Drawing.Point(5, 306)
        Me.SecondaryAmmo.Name = "SecondaryAmmo"
        Me.SecondaryAmmo.Size = New System.Drawing.Size(89, 17)
        Me.SecondaryAmmo.TabIndex = 13
        Me.SecondaryAmmo.Text = "Ammo: N/A"
        '
        'PrimaryAmmo
        '
        Me.PrimaryAmmo.AutoSize = True
        Me.PrimaryAmmo.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrimaryAmmo.ForeColor = System.Drawing.Color.LightSalmon
        Me.PrimaryAmmo.Location = New System.Drawing.Point(5, 241)
        Me.PrimaryAmmo.Name = "PrimaryAmmo"
        Me.PrimaryAmmo.Size = New System.Drawing.Size(89, 17)
        Me.PrimaryAmmo.TabIndex = 12
        Me.PrimaryAmmo.Text = "Ammo: N/A"
        '
        'SecondaryAction
        '
        Me.SecondaryAction.BackColor = System.Drawing.Color.Black
        Me.SecondaryAction.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondaryAction.ForeColor = System.Drawing.Color.PaleTurquoise
        Me.SecondaryAction.Location = New System.Drawing.Point(6, 283)
        Me.SecondaryAction.Name = "SecondaryAction"
        Me.SecondaryAction.ReadOnly = True
        Me.SecondaryAction.Size = New System.Drawing.Size(135, 20)
        Me.SecondaryAction.TabIndex = 9
        Me.SecondaryAction.Text = "Nothing"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.PaleTurquoise
        Me.Label4.Location = New System.Drawing.Point(3, 268)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 14)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Right-Click Weapon:"
        '
        'PrimaryAction
        '
        Me.PrimaryAction.BackColor = System.Drawing.Color.Black
        Me.PrimaryAction.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrimaryAction.ForeColor = System.Drawing.Color.LightSalmon
        Me.PrimaryAction.Location = New System.Drawing.Point(6, 218)
        Me.PrimaryAction.Name = "PrimaryAction"
        Me.PrimaryAction.ReadOnly = True
        Me.PrimaryAction.Size = New System.Drawing.Size(135, 20)
        Me.PrimaryAction.TabIndex = 7
        Me.PrimaryAction.Text = "Nothing"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.LightSalmon
        Me.Label3.Location = New System.Drawing.Point(3, 203)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(133, 14)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Left-Click Weapon:"
        '
        'AbilityList
        '
        Me.AbilityList.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.AbilityList.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AbilityList.ForeColor = System.Drawing.Color.White
        Me.AbilityList.FormattingEnabled = True
        Me.AbilityList.ItemHeight = 18
        Me.AbilityList.Location = New System.Drawing.Point(8, 445)
        Me.AbilityList.Name = "AbilityList"
        Me.AbilityList.Size = New System.Drawing.Size(178, 148)
        Me.AbilityList.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 427)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 14)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Passive Abilities:"
        '
        'WeaponList
        '
        Me.WeaponList.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.WeaponList.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WeaponList.ForeColor = System.Drawing.Color.White
        Me.WeaponList.FormattingEnabled = True
        Me.WeaponList.ItemHeight = 18
        Me.WeaponList.Location = New System.Drawing.Point(8, 46)
        Me.WeaponList.Name = "WeaponList"
        Me.WeaponList.Size = New System.Drawing.Size(178, 148)
        Me.WeaponList.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Weapons:"
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameLabel.Location = New System.Drawing.Point(5, 5)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Size = New System.Drawing.Size(68, 18)
        Me.NameLabel.TabIndex = 1
        Me.NameLabel.Text = "Name: "
        '
        'ExitGameButton
        '
        Me.ExitGameButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ExitGameButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExitGameButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ExitGameButton.Location = New System.Drawing.Point(604, 6)
        Me.ExitGameButton.Name = "ExitGameButton"
        Me.ExitGameButton.Size = New System.Drawing.Size(32, 28)
        Me.ExitGameButton.TabIndex = 1
        Me.ExitGameButton.Text = "X"
        Me.ExitGameButton.UseVisualStyleBackColor = False
        '
        'SectorLabel
        '
        Me.SectorLabel.AutoSize = True
        Me.SectorLabel.Font = New System.Drawing.Font("Courier New", 24.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SectorLabel.ForeColor = System.Drawing.Color.Gray
        Me.SectorLabel.Location = New System.Drawing.Point(133, 72)
        Me.SectorLabel.Name = "SectorLabel"
        Me.SectorLabel.Size = New System.Drawing.Size(169, 37)
        Me.SectorLabel.TabIndex = 2
        Me.SectorLabel.Text = "Sector 0"
        '
        'GentrieveGame
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(646, 710)
        Me.Controls.Add(Me.SectorLabel)
        Me.Controls.Add(Me.ExitGameButton)
        Me.Controls.Add(Me.InfoPanel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "GentrieveGame"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gentrieve"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.InfoPanel.ResumeLayout(False)
        Me.InfoPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InfoPanel As System.Windows.Forms.Panel
    Friend WithEvents AbilityList As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents WeaponList As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents SecondaryAction As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PrimaryAction As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SecondaryAmmo As System.Windows.Forms.Label
    Friend WithEvents PrimaryAmmo As System.Windows.Forms.Label
    Friend WithEvents MapButton As System.Windows.Forms.Button
    Friend WithEvents HealthInfo As System.Windows.Forms.Label
    Friend WithEvents HealthPercent As System.Windows.Forms.Label
    Friend WithEvents ShieldStatus As System.Windows.Forms.Label
    Friend WithEvents ExitGameButton As System.Windows.Forms.Button
    Friend WithEvents SectorLabel As System.Windows.Forms.Label
    Friend WithEvents SWColor As System.Windows.Forms.Panel
    Friend WithEvents PWColor As System.Windows.Forms.Panel
End Class
