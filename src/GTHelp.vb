Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Help window with three pages, each pairing the image HelpN.png from the executable's folder with
''' fixed text. Next and Prev change HelpPage and then call LoadHelpPage, which keeps the page in
''' range.
''' </summary>
Public Class GTHelp

    ''' <summary>
    ''' Current page, kept within 1 to 3 by LoadHelpPage.
    ''' </summary>
    Private HelpPage As Integer = 1

    Public Sub LoadHelpPage()
        ' Going past page 3 wraps to page 1, while going below page 1 stays on page 1 instead of
        ' wrapping to page 3.
        If HelpPage > 3 Then HelpPage = 1
        If HelpPage < 1 Then HelpPage = 1

        ' Image.FromFile throws if the image file for the page is missing.
        HelpPicture.Image = Image.FromFile(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Help" & HelpPage.ToString & ".png"))

        Select Case HelpPage
            Case 1
                HelpText.Text = "This is the game screen. Hold W to jump, A to run left and D to run right. The mouse controls the Aim Target (which you will fire at). Q, E and the mousewheel cycle available weapons. You may return to the Home Portal to refill basic ammo and health. Doors will open when shot with the appropriate weapon. You may assign weapons to mouse buttons by right/left clicking them within the menu."
            Case 2
                HelpText.Text = "This is the game map. Toggle viewing it with the M key, or the lower-right button. The Home Portal room is green. Doors show how rooms are connected. Sector portal rooms are labeled with the sector they teleport you to. Your position is shown by a blinking orange dot. Rooms with dots are item rooms, and rooms with lines require a certain item to pass. Dim rooms have not been explored yet. A pink blinking dot shows a placed personal teleporter."
            Case 3
                HelpText.Text = "Collect items to improve abilities and access new areas. Some items may be hidden behind secret doors. Enemies will grow in power as you explore new areas. Saving is handled automatically when you die, exit or pickup an item. You will restart at the Home Portal after death or a load. You may pickup rocks and enemies with the SPACEBAR, and throw them with the mouse buttons. If you have a personal teleporter, P places a portal, and T teleports to it."
        End Select
    End Sub

    Private Sub CloseHelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseHelpButton.Click
        Me.Close()
    End Sub

    Private Sub GTHelp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        HelpPicture.Location = New Drawing.Point(10, 10)
        ' Layout follows the screen's working area, not the form's client size. The picture takes
        ' 92.5% of the width and 85% of the height; on a 1600x900 area that gives 1480x765.
        HelpPicture.Size = New Drawing.Size(My.Computer.Screen.WorkingArea.Size.Width * 0.925, My.Computer.Screen.WorkingArea.Size.Height * 0.85)
        ' Close sits at the top-right, Next at the bottom-right, and Prev directly to the left of
        ' Next.
        CloseHelpButton.Location = New Drawing.Point(My.Computer.Screen.WorkingArea.Size.Width - CloseHelpButton.Size.Width, 0)
        NextButton.Location = New Drawing.Point(My.Computer.Screen.WorkingArea.Size.Width - NextButton.Width, My.Computer.Screen.WorkingArea.Size.Height - NextButton.Height)
        PrevButton.Location = New Drawing.Point(My.Computer.Screen.WorkingArea.Size.Width - NextButton.Width - PrevButton.Width, My.Computer.Screen.WorkingArea.Size.Height - PrevButton.Height)
        ' The text starts 5 pixels below the picture and fills the space left of the buttons; on a
        ' 1600x900 area it starts at y = 780 and is 900 - 10 - 765 - 10 = 115 high.
        HelpText.Location = New Drawing.Point(10, HelpPicture.Location.Y + HelpPicture.Size.Height + 5)
        HelpText.Size = New Drawing.Size((My.Computer.Screen.WorkingArea.Size.Width - NextButton.Size.Width - PrevButton.Size.Width) - 15, (My.Computer.Screen.WorkingArea.Size.Height - HelpPicture.Location.Y) - HelpPicture.Size.Height - 10)
    End Sub

    Private Sub GTHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form opens on the current page, which is page 1 at first.
        LoadHelpPage()
    End Sub

    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' No range check here, because LoadHelpPage handles the wrap.
        HelpPage += 1
        LoadHelpPage()
    End Sub

    Private Sub PrevButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevButton.Click
        HelpPage -= 1
        LoadHelpPage()
    End Sub
End Class
