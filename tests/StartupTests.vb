Imports Gentrieve.Globals

<Collection("Game")>
Public Class StartupTests
    <Fact>
    Public Sub ControlsFileIsWrittenAndReadBackInTheSameSlots()
        GameThread.Run(
            Sub()
                Dim menu As New Gentrieve_Startup()
                menu.ControlsFile = Path.Combine(SaveRoot, "controls.dat")
                Directory.CreateDirectory(SaveRoot)
                For i As Integer = 0 To CUSTOM_KEY_COUNT - 1
                    CustomKey(i) = 100 + i
                Next
                menu.SaveControls()
                SetDefaultKeys()
                GetType(Gentrieve_Startup).GetMethod("LoadControls", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(menu, Nothing)
                For i As Integer = 0 To CUSTOM_KEY_COUNT - 1
                    Assert.Equal(100 + i, CustomKey(i))
                Next
            End Sub)
    End Sub
End Class
