''' <summary>
''' These tests cover two startup steps: how the menu sets the custom keys when it is shown, and how
''' CheckRefreshRate acts on each answer to its question. The key test runs twice. The first time
''' there is no controls file, so showing the menu must set the default keys and must not create the
''' file. The second time the saved values must win over the defaults. The refresh rate test sets a
''' rate of 75 and puts the display and WaitFrame back to their old values afterwards.
''' </summary>
<Collection("Game")>
Public Class StartupTests
    <Fact>
    Public Sub MenuReadsTheSavedControlsFileOrSetsTheDefaultKeys()
        GameThread.Run(
            Sub()
                Dim controlsFile As String = Path.Combine(SaveRoot, "controls.dat")
                Directory.CreateDirectory(SaveRoot)
                If File.Exists(controlsFile) Then File.Delete(controlsFile)
                ' Every key is filled with a value that is not a default, so the checks below show
                ' that Show replaced them.
                For i As Integer = 0 To CUSTOM_KEY_COUNT - 1
                    CustomKey(i) = 100 + i
                Next
                Dim firstStart As New Gentrieve_Startup() With {.ControlsFile = controlsFile}
                firstStart.Show()
                Assert.Equal(87, CustomKey(CUSTOM_KEY.JUMP))
                Assert.Equal(77, CustomKey(CUSTOM_KEY.TOGGLE_MAP))
                Assert.False(File.Exists(controlsFile))

                For i As Integer = 0 To CUSTOM_KEY_COUNT - 1
                    CustomKey(i) = 100 + i
                Next
                firstStart.SaveControls()
                firstStart.Close()
                ' The keys are reset to their defaults before the second start, so the loop below
                ' can only pass if the values 100 + i were read back from the file.
                SetDefaultKeys()
                Dim nextStart As New Gentrieve_Startup() With {.ControlsFile = controlsFile}
                nextStart.Show()
                For i As Integer = 0 To CUSTOM_KEY_COUNT - 1
                    Assert.Equal(100 + i, CustomKey(i))
                Next
                nextStart.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub RefreshRateQuestionSetsTheFrameWaitOrTheDisplayTo60Hz()
        GameThread.Run(
            Sub()
                Dim display As Microsoft.Xna.Framework.Graphics.DisplayMode = Globals.GraphicsDevice.DisplayMode
                Dim oldWait As Integer = WaitFrame
                ' DisplayMode.RefreshRate is read back through Globals.GraphicsDevice below and
                ' gives 75, so this change reaches CheckRefreshRate.
                display.RefreshRate = 75
                Try
                    ' Answering No keeps the display at 75 Hz and sets WaitFrame to 4.
                    Assert.Equal("Refresh Rate Setting", AnswerMessageBox(AddressOf CheckRefreshRate, Windows.Forms.DialogResult.No))
                    Assert.Equal(4, WaitFrame)
                    Assert.Equal(75, Globals.GraphicsDevice.DisplayMode.RefreshRate)
                    ' Answering Yes switches the display itself to 60 Hz.
                    Assert.Equal("Refresh Rate Setting", AnswerMessageBox(AddressOf CheckRefreshRate, Windows.Forms.DialogResult.Yes))
                    Assert.Equal(60, Globals.GraphicsDevice.DisplayMode.RefreshRate)
                Finally
                    display.RefreshRate = 60
                    WaitFrame = oldWait
                End Try
            End Sub)
    End Sub
End Class
