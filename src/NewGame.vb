''' <summary>
''' Setup dialog for a new run. ResetNewGame must run right after Show, once Load has kept the
''' starting layout and before any handler runs, since it fills allPossibleItems and the checklist
''' that the other handlers index into.
''' </summary>
Public Class NewGame
    Public generateTheseItems As List(Of ITEM_TYPE)
    Public generateRoomsPerItem As Integer
    Public startingSize As Size
    Public startingButtonY As Integer

    Public allPossibleItems As New List(Of ITEM_TYPE)
    Public RandomStartItem As ITEM_TYPE

    Private Sub MyCancelButton_Click(sender As System.Object, e As System.EventArgs) Handles MyCancelButton.Click
        'go back to startup menu
        Gentrieve_Startup.Show()
        Gentrieve_Startup.Enabled = True
        Me.Close()
    End Sub

    Private Sub StartButton_Click(sender As System.Object, e As System.EventArgs) Handles StartButton.Click
        'validate game name
        If GameName.Text.Length < 3 Then
            MsgBox("Name is too short!", , "Name Too Short")
            Exit Sub
        End If

        If ItemsToInclude.CheckedItems.Count < 1 Then
            MsgBox("Must have at least 1 item checked!", , "No Items Checked")
            Exit Sub
        End If

        ' Val gives 0 for text that is not a number, so that is rejected too. The range is 1 to 6
        ' inclusive.
        If Val(RPITextBox.Text) < 1 Or Val(RPITextBox.Text) > 6 Then
            MsgBox("Rooms per item must be a number between 1 and 6.", , "Generate Rooms per Item Error")
            Exit Sub
        End If

        'validate random additional items beginning selection
        If BeginWithItem.Checked Then
            ' Redraws until it gets one of the 11 allowed items out of 17, so the loop ends. The
            ' pick may not be among the checked items.
            Do
                RandomStartItem = allPossibleItems(Rand.Next(0, allPossibleItems.Count))
            Loop Until Not (RandomStartItem = ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK _
                Or RandomStartItem = ITEM_TYPE.BIG_MEGA_JUMP _
                Or RandomStartItem = ITEM_TYPE.BIG_ROLLERBALL_JUMP _
                Or RandomStartItem = ITEM_TYPE.BIG_WEAP_SUPER_BOMB _
                Or RandomStartItem = ITEM_TYPE.BIG_WEAP_SUPER_GRENADE _
                Or RandomStartItem = ITEM_TYPE.BIG_WEAP_SUPER_MISSILE) 'these last stuff shouldn't be a random start item
        End If

        'continue to another form which actually begins the game
        Me.Hide()
        Gentrieve_Startup.Hide()
        Gentrieve_Startup.Enabled = True
        Dim generateTheseItems As New List(Of ITEM_TYPE)

        ' CheckedIndices can index allPossibleItems because ResetNewGame adds the names in the
        ' same order as that list.
        For Each i As Integer In ItemsToInclude.CheckedIndices() 'itemstoinclude contains all the items that you check
            generateTheseItems.Add(allPossibleItems(i))
        Next
        GentrieveGame.BeginNewGame(GameName.Text, generateTheseItems, Val(RPITextBox.Text), RevealMapCB.Checked, RandomStartItem)

        Me.Close()
    End Sub

    Public Sub ResetNewGame()
        'reset all the items
        allPossibleItems.Clear()
        ' allPossibleItems must be filled before the checklist is repopulated and before
        ' GameLength is set below.
        allPossibleItems.Add(ITEM_TYPE.BIG_DOUBLE_JUMP)
        allPossibleItems.Add(ITEM_TYPE.BIG_LAVA_SUIT)
        allPossibleItems.Add(ITEM_TYPE.BIG_MEGA_JUMP)
        allPossibleItems.Add(ITEM_TYPE.BIG_ROLLERBALL)
        allPossibleItems.Add(ITEM_TYPE.BIG_ROLLERBALL_JUMP)
        allPossibleItems.Add(ITEM_TYPE.BIG_SWIM_SUIT)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_BOMB)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_FIRE_SHOT)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_GRENADE)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_ICE_SHOT)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_MULTI_SHOT)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_MISSILE)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_SUPER_BOMB)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_SUPER_GRENADE)
        allPossibleItems.Add(ITEM_TYPE.BIG_WEAP_SUPER_MISSILE)

        GameName.Text = "Anonymous"
        ' Stays NONE when the random-start box is left unchecked.
        Me.RandomStartItem = ITEM_TYPE.NONE
        BeginWithItem.Checked = False
        RevealMapCB.Checked = False
        'repopulate the itemstoinclude
        ItemsToInclude.Items.Clear()
        For Each i In allPossibleItems
            ItemsToInclude.Items.Add(GTAbility.GetName(i))
        Next

        GameLength.SelectedItem = "Normal" 'triggers an update to all the stuff
        GameDifficulty.SelectedItem = "Normal"
        'selecting the combobox value triggers an update that checks all the checkboxes
    End Sub

    Private Sub NewGame_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Captured before any Custom resize, so switching back restores the compact layout.
        startingSize = Me.Size
        startingButtonY = MyCancelButton.Location.Y
    End Sub

    Private Sub SetAllCheckBoxes(checked As Boolean)
        For c As Integer = 0 To ItemsToInclude.Items.Count - 1
            ItemsToInclude.SetItemChecked(c, checked)
        Next
    End Sub
    ''' <summary>
    ''' Count must be between 0 and the number of items (17 here), or the loop never ends. The
    ''' rollerball link can check or uncheck a second box, so one step may overshoot; later passes
    ''' correct that.
    ''' </summary>
    Private Sub RandomChecks(ByVal count As Integer)
        SetAllCheckBoxes(False)

        Do
            If ItemsToInclude.CheckedItems.Count < count Then
                'add checks until we have the right amount
                ItemsToInclude.SetItemChecked(Rand.Next(0, ItemsToInclude.Items.Count), True)
            ElseIf ItemsToInclude.CheckedItems.Count > count Then
                'remove checks until we have the right amount
                ItemsToInclude.SetItemChecked(Rand.Next(0, ItemsToInclude.Items.Count), False)
            End If
        Loop Until ItemsToInclude.CheckedItems.Count = count
    End Sub

    Private Sub GameLength_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GameLength.SelectedIndexChanged
        'change number of items we generate rooms for based on game length
        Select Case GameLength.SelectedItem
            Case "Short"
                RPITextBox.Text = "2"
                RandomChecks(4)
            Case "Normal"
                RPITextBox.Text = "3" 'generate @ 3 rooms per item
                RandomChecks(8)
            Case "Long"
                RPITextBox.Text = "3"
                RandomChecks(12)
            Case "Full"
                RPITextBox.Text = "4"
                SetAllCheckBoxes(True)
        End Select

        'autoresize form if they're selecting a custom game, else re-size it back to as before
        If GameLength.SelectedItem = "Custom..." Then
            ' With designer values, the buttons move to 166 + 213 + 9 = 388, just below the group
            ' box.
            Me.Size = New Size(Me.Size.Width, Me.startingSize.Height + CustomGameGroup.Size.Height)
            'move the other controls down
            MyCancelButton.Location = New Point(Me.MyCancelButton.Location.X, Me.startingButtonY + Me.CustomGameGroup.Size.Height + 9)
            StartButton.Location = New Point(Me.StartButton.Location.X, Me.startingButtonY + Me.CustomGameGroup.Size.Height + 9)
            CustomGameGroup.Visible = True
        Else
            Me.Size = New Size(Me.Size.Width, Me.startingSize.Height)
            MyCancelButton.Location = New Point(Me.MyCancelButton.Location.X, Me.startingButtonY)
            StartButton.Location = New Point(Me.StartButton.Location.X, Me.startingButtonY)
            CustomGameGroup.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the game's shared values as soon as a choice is made, not when Start is pressed.
    ''' </summary>
    Private Sub GameDifficulty_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GameDifficulty.SelectedIndexChanged
        Select Case GameDifficulty.SelectedItem
            Case "Easy"
                GentrieveGame.PlayerStartHealth = 60
                GentrieveGame.ItemDropRate = EASY_DROP_RATE
                GentrieveGame.HealthPackIncrease = 45
            Case "Normal"
                GentrieveGame.PlayerStartHealth = 50
                GentrieveGame.ItemDropRate = NORMAL_DROP_RATE
                GentrieveGame.HealthPackIncrease = 40
            Case "Hard"
                GentrieveGame.PlayerStartHealth = 40
                GentrieveGame.ItemDropRate = HARD_DROP_RATE
                GentrieveGame.HealthPackIncrease = 35
        End Select
    End Sub

    ''' <summary>
    ''' Checking ROLLERBALL JUMP also checks ROLLERBALL, and unchecking ROLLERBALL also unchecks the
    ''' jump. The nested SetItemChecked raises this event again for the other index, but that call
    ''' does nothing further, so it cannot loop. If either name is missing from the list, IndexOf
    ''' gives -1, which never matches e.Index, so nothing is linked.
    ''' </summary>
    Private Sub ItemsToInclude_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles ItemsToInclude.ItemCheck
        'not allowing user to check rollerball jump without rollerball being checked
        Dim rollerballJumpIndex = ItemsToInclude.Items.IndexOf("ROLLERBALL JUMP")
        Dim rollerBallIndex = ItemsToInclude.Items.IndexOf("ROLLERBALL")

        'user is trying to check roller ball jump
        If e.Index = rollerballJumpIndex Then
            'check if they are checking the box (as opposed to unchecking it)
            If e.NewValue = CheckState.Checked Then
                ItemsToInclude.SetItemChecked(rollerBallIndex, True)
            End If
            'user is trying to UNCHECK roller ball.
        ElseIf e.Index = rollerBallIndex Then
            If e.NewValue = CheckState.Unchecked Then
                'in this case, we want to uncheck the rollerball jump item as well
                ItemsToInclude.SetItemChecked(rollerballJumpIndex, False)
                'if the user wasn't trying to uncheck it, don't do anything.
            End If
        End If
    End Sub

End Class
