Imports System.Windows.Forms

<Collection("Game")>
Public Class MenuTests
    ''' <summary>
    ''' Calls the protected Control.OnKeyDown through reflection, so the form's KeyDown handlers run
    ''' as if Windows had delivered the key, with no focus or message loop needed.
    ''' </summary>
    Private Shared Sub PressKeyOn(form As Form, key As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub KeysAreReboundEscapeKeepsTheOldOneAndPresetsReplaceAll()
        ' ResetButton runs first so the expected default bindings do not depend on what earlier
        ' tests left in CustomKey.
        GameThread.Run(
            Sub()
                Dim keysForm As CustomControlForm = Gentrieve.My.MyProject.Forms.CustomControlForm
                keysForm.Show()
                keysForm.ResetButton.PerformClick()
                Dim jump As InputButton = keysForm.Controls.OfType(Of InputButton)().First(Function(b) b.Name = "jump")
                Dim fire As InputButton = keysForm.Controls.OfType(Of InputButton)().First(Function(b) b.Name = "fire_primary")
                Assert.Equal(16, keysForm.Controls.OfType(Of InputButton)().Count())
                Assert.Equal("W", jump.Text)
                Assert.Equal("OemSemicolon", fire.Text)

                ' Clicking a key button arms it, shown by the PRESS KEY caption; the next key
                ' press on the form stores that key's code in CustomKey and puts the key's name
                ' back on the button.
                jump.PerformClick()
                Assert.Equal("PRESS KEY", jump.Text)
                PressKeyOn(keysForm, Keys.U)
                Assert.Equal(CInt(Keys.U), CustomKey(CUSTOM_KEY.JUMP))
                Assert.Equal("U", jump.Text)
                ' Arming again and pressing Escape cancels the rebind: the binding and the caption
                ' both stay at U.
                jump.PerformClick()
                PressKeyOn(keysForm, Keys.Escape)
                Assert.Equal(CInt(Keys.U), CustomKey(CUSTOM_KEY.JUMP))
                Assert.Equal("U", jump.Text)
                ' With no rebind pending, a key press changes nothing.
                PressKeyOn(keysForm, Keys.Z)
                Assert.Equal(CInt(Keys.U), CustomKey(CUSTOM_KEY.JUMP))

                ' The preset replaces every binding at once, jump to J and primary fire to K, and
                ' the reset button brings W back.
                keysForm.SuperMetroidKeys.PerformClick()
                Assert.Equal("J", jump.Text)
                Assert.Equal(CInt(Keys.K), CustomKey(CUSTOM_KEY.FIRE_PRIMARY))
                keysForm.ResetButton.PerformClick()
                Assert.Equal("W", jump.Text)

                Dim menu As Gentrieve_Startup = Gentrieve.My.MyProject.Forms.Gentrieve_Startup
                ' The controls file is pointed into the run's save folder, which ArtBesideHost
                ' deletes when the run ends; the folder is created first so OK can write the file
                ' there.
                menu.ControlsFile = Path.Combine(SaveRoot, "keys.dat")
                Directory.CreateDirectory(SaveRoot)
                keysForm.OKButton.PerformClick()
                ' The first line of the saved file holds a key code as decimal text, here 87 for
                ' W.
                Assert.Equal(CStr(CInt(Keys.W)), File.ReadLines(menu.ControlsFile).First())
            End Sub)
    End Sub

    <Fact>
    Public Sub JoyToKeyLinkHandsItsAddressToTheDesktopOpener()
        ' The script stands in for the desktop opener: placed first on PATH, it writes the
        ' arguments it receives to a .part file and renames it, so the polling loop below never
        ' reads a half-written address.
        Dim openerDir As String = Path.Combine(SaveRoot, "opener")
        Dim handed As String = Path.Combine(openerDir, "handed.txt")
        Directory.CreateDirectory(openerDir)
        Dim opener As String = Path.Combine(openerDir, "xdg-open")
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "printf '%s' ""$*"" > """ & handed & """.part && mv """ & handed & ".part"" """ & handed & """" & vbLf)
        ' The script must be executable for the opener lookup to run it.
        Process.Start(New ProcessStartInfo("chmod", "+x """ & opener & """") With {.UseShellExecute = False}).WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", openerDir & Path.PathSeparator & oldPath)
        Try
            GameThread.Run(
                Sub()
                    Dim keysForm As CustomControlForm = Gentrieve.My.MyProject.Forms.CustomControlForm
                    keysForm.Show()
                    ' Raises LinkClicked for the label's first link through the protected
                    ' OnLinkClicked, as a mouse click on it would.
                    GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(keysForm.LinkLabel1, {New LinkLabelLinkClickedEventArgs(keysForm.LinkLabel1.Links(0))})
                    Assert.True(keysForm.Visible)
                End Sub)
            ' The opener runs as a separate process and may finish after Run returns, so the test
            ' polls for up to ten seconds before reading the file.
            Dim waited As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            Do Until File.Exists(handed) OrElse waited.Elapsed.TotalSeconds > 10
                Threading.Thread.Sleep(50)
            Loop
            Assert.Equal("https://downloads.example/Gentrieve/jtk374en.zip", File.ReadAllText(handed))
        Finally
            ' PATH is restored in Finally so processes started later do not find the fake opener.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    <Fact>
    Public Sub HelpPagesStepForwardRoundAndStopAtTheFirst()
        GameThread.Run(
            Sub()
                Dim help As GTHelp = Gentrieve.My.MyProject.Forms.GTHelp
                help.Show()
                ' The help opens on its first page with a picture, loaded from the help images
                ' ArtBesideHost placed beside the host.
                Assert.StartsWith("This is the game screen.", help.HelpText.Text)
                Assert.NotNull(help.HelpPicture.Image)
                ' Prev on the first page stays there instead of wrapping to the last page.
                help.PrevButton.PerformClick()
                Assert.StartsWith("This is the game screen.", help.HelpText.Text)
                help.NextButton.PerformClick()
                Assert.StartsWith("This is the game map.", help.HelpText.Text)
                help.NextButton.PerformClick()
                Assert.StartsWith("Collect items", help.HelpText.Text)
                ' Next on the third page wraps round to the first, so the pages cycle forward.
                help.NextButton.PerformClick()
                Assert.StartsWith("This is the game screen.", help.HelpText.Text)
                help.CloseHelpButton.PerformClick()
                Assert.False(help.Visible)
            End Sub)
    End Sub
End Class
