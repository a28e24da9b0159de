''' <summary>
''' The startup menu form. On load it initializes the game, loads the graphics and restores the key
''' bindings from a file beside the executable, using default keys when that file does not exist.
''' The bindings file stores one integer per line for sixteen actions in a fixed order, and
''' LoadControls and SaveControls must keep that same order or the keys shift between actions. The
''' buttons open the new-game, help and key-binding forms, load a saved game, or end the program.
''' </summary>
Public Class Gentrieve_Startup
    ''' <summary>
    ''' The path is built from the executable's folder, so it does not depend on the current working
    ''' directory.
    ''' </summary>
    Public ControlsFile As String = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\controls.dat"

    ''' <summary>
    ''' Reads the lines in the order SaveControls writes them. If a line is missing or not numeric,
    ''' CInt throws partway through, and the bindings read before that point stay assigned.
    ''' </summary>
    Private Sub LoadControls()
        Dim Reader As New IO.StreamReader(ControlsFile)
        CustomKey(CUSTOM_KEY.JUMP) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.MOVE_LEFT) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.MOVE_RIGHT) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.ROLLERBALL_TOGGLE) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.WEAPON_UP) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.WEAPON_DOWN) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.FIRE_PRIMARY) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.FIRE_SECONDARY) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.PICKUP_OBJECT) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.USE_TELEPORTER) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.PLACE_TELEPORTER) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.AIM_DOWN) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.AIM_LEFT) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.AIM_UP) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.AIM_RIGHT) = CInt(Reader.ReadLine)
        CustomKey(CUSTOM_KEY.TOGGLE_MAP) = CInt(Reader.ReadLine)
        Reader.Close()
    End Sub

    Sub SaveControls()
        ' Passing False overwrites the whole file instead of appending to it, so the file always
        ' holds exactly the sixteen current values.
        Dim Writer As New IO.StreamWriter(ControlsFile, False)
        Writer.WriteLine(CustomKey(CUSTOM_KEY.JUMP))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.MOVE_LEFT))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.MOVE_RIGHT))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.ROLLERBALL_TOGGLE))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.WEAPON_UP))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.WEAPON_DOWN))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.FIRE_PRIMARY))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.FIRE_SECONDARY))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.PICKUP_OBJECT))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.USE_TELEPORTER))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.PLACE_TELEPORTER))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.AIM_DOWN))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.AIM_LEFT))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.AIM_UP))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.AIM_RIGHT))
        Writer.WriteLine(CustomKey(CUSTOM_KEY.TOGGLE_MAP))
        Writer.Close()
    End Sub

    Private Sub Gentrieve_Startup_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' The status text is shown during each startup step and cleared once the images are
        ' loaded.
        LoadingStatus(True, "Graphics init...")
        GentrieveGame.InitializeGentrieve()
        LoadingStatus(True, "Loading images...")
        LoadImages("Graphics")

        LoadingStatus(False, "")

        ' On a first run with no file, the defaults are used, and nothing here writes them to
        ' disk.
        If IO.File.Exists(ControlsFile) Then
            LoadControls()
        Else
            Call SetDefaultKeys()
        End If
    End Sub

    Private Sub NewGameButton_Click(sender As System.Object, e As System.EventArgs) Handles NewGameButton.Click
        ' The menu is disabled while the new-game form is open, and that form is reset after Show
        ' so it starts fresh each time.
        Me.Enabled = False
        NewGame.Show()
        NewGame.ResetNewGame()
        NewGame.Owner = Me
    End Sub


    Private Sub ExitButton_Click(sender As System.Object, e As System.EventArgs) Handles ExitButton.Click
        End
    End Sub

    Private Sub LoadGameButton_Click(sender As System.Object, e As System.EventArgs) Handles LoadGameButton.Click
        ' LoadGame receives only the bare name, for example "slot1" from a chosen file
        ' "slot1.sav", so it must rebuild the full path itself.
        OpenFileDiag.InitialDirectory = GentrieveGame.GameSaver.saveDir
        If OpenFileDiag.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The menu is hidden before the load and is shown again only when the load fails.
            Me.Hide()
            GentrieveGame.GameSaver.LoadGame(IO.Path.GetFileNameWithoutExtension(OpenFileDiag.FileName))
            ' A failed load leaves no player: back to the menu.
            If GentrieveGame.PlayerActor Is Nothing Then Me.Show() : Exit Sub
            GentrieveGame.StartGame(False)
        End If
    End Sub

    Private Sub HelpButton_Click(sender As System.Object, e As System.EventArgs) Handles HelpButton.Click
        ' Focus brings the help form to the front if it is already open.
        GTHelp.Show()
        GTHelp.Focus()
    End Sub

    Private Sub CreditsLabel_Click(sender As System.Object, e As System.EventArgs) Handles CreditsLabel.Click
        Dim Credits As String = "Game design and implementation by Sam Porter. Special thanks to the Pivot Stickfigure Animator application and Droidz.org for graphics. Thank you FindSounds.com for sound effects! I also used some Creative Commons music from Jamendo.com: Paul Renard (Wood Album), north-signal (Earth Album), Otto Brandt (Rtec i limfa Album), and Silence. Music 'In A Heartbeat' also used from incompetech.com. Also many thanks go out to the Super Metroid team for the inspiration for Gentrieve. :)"
        MsgBox(Credits, , "Gentrieve Credits")
    End Sub

    Private Sub CKButton_Click(sender As System.Object, e As System.EventArgs) Handles CKButton.Click
        CustomControlForm.Show()
        CustomControlForm.Focus()
        ' Filled after Show so the form displays the current CustomKey values, including any just
        ' loaded from the file.
        CustomControlForm.PopulateCurrentKeys()
        CustomControlForm.Owner = Me
    End Sub
End Class
