Imports System.Windows.Forms

<Collection("Game")>
Public Class NewGameTests
    <Fact>
    Public Sub GeneratedWorldGivesEachItemARoomAndPutsThePlayerAtTheHomePortal()
        GameThread.Run(
            Sub()
                ' Clears whatever earlier tests left in the shared game before generating.
                Game.ResetGame()
                Dim items As New List(Of ITEM_TYPE) From {ITEM_TYPE.BIG_DOUBLE_JUMP, ITEM_TYPE.BIG_WEAP_MISSILE, ITEM_TYPE.BIG_WEAP_SUPER_MISSILE}
                Dim world As GTWorld = GTWorld.GenerateWorld("worldgen", items, 2, False, ITEM_TYPE.NONE)

                ' The three requested items plus the generator, which comes last, make four; the
                ' missile must come before the super missile in the order.
                Assert.Equal(4, world.ListOfItemsUsed.Count)
                Assert.Equal(ITEM_TYPE.BIG_GENERATOR, world.ListOfItemsUsed.Last())
                Assert.True(world.ListOfItemsUsed.IndexOf(ITEM_TYPE.BIG_WEAP_MISSILE) < world.ListOfItemsUsed.IndexOf(ITEM_TYPE.BIG_WEAP_SUPER_MISSILE))
                ' Every used item must be given by some room in one of the sectors.
                Dim rooms = world.AllSectors.SelectMany(Function(s) s.AllRooms).ToList()
                For Each item In world.ListOfItemsUsed
                    Assert.Contains(rooms, Function(r) r.ProvidesItem = item)
                Next

                ' The portal tile lies at StartX, StartY of the first sector and inside the
                ' starting room.
                Dim home As GTSector = world.AllSectors(0)
                Assert.Same(world.PortalTile, home.GetTile(world.StartX, world.StartY))
                Assert.True(world.StartingRoom.InRoom(world.StartX, world.StartY, home))
                Dim player As GTActor = Game.PlayerActor
                ' The player is in the home sector's actor list, and the tile under the left edge
                ' of its sprite, X minus half the sprite width, is the portal, matching how
                ' CreatePlayer places it.
                Assert.Contains(player, home.AllActors)
                Assert.Same(world.PortalTile, home.GetTile(player.X - player.Sprite.TotalSizeX / 2, player.Y))
                ' Mouse action slot 0 holds the power shot the new player is armed with, and
                ' health starts at the difficulty's start health.
                Assert.Equal(ITEM_TYPE.BIG_WEAP_POWER_SHOT, Game.MouseAction(0).Type)
                Assert.Equal(Game.PlayerStartHealth, player.Health)
                ' Generation saves the world: the first sector's tiles land in a folder named
                ' after the world inside the save root set by Run.
                Assert.True(File.Exists(Path.Combine(SaveRoot, "worldgen", "sector0.tiles")))
            End Sub)
    End Sub

    <Fact>
    Public Sub EachWrongEntryGetsItsOwnMessage()
        GameThread.Run(
            Sub()
                Dim dialog As NewGame = Gentrieve.My.MyProject.Forms.NewGame
                dialog.Show()
                dialog.ResetNewGame()
                Dim start As Button = dialog.StartButton
                ' A two-letter name is refused; AnswerMessageBox closes the box and returns its
                ' title.
                dialog.GameName.Text = "ab"
                Assert.Equal("Name Too Short", AnswerMessageBox(AddressOf start.PerformClick))
                dialog.GameName.Text = "abc"
                ' Choosing Custom... shows the group where items and rooms per item are set.
                dialog.GameLength.SelectedItem = "Custom..."
                Assert.True(dialog.CustomGameGroup.Visible)
                ' With every item unchecked the start is refused.
                For i As Integer = 0 To dialog.ItemsToInclude.Items.Count - 1
                    dialog.ItemsToInclude.SetItemChecked(i, False)
                Next
                Assert.Equal("No Items Checked", AnswerMessageBox(AddressOf start.PerformClick))
                dialog.ItemsToInclude.SetItemChecked(0, True)
                ' Rooms per item of 0, 7 or text that is not a number each give the same refusal,
                ' while the dialog stays open.
                For Each rooms In {"0", "7", "x"}
                    dialog.RPITextBox.Text = rooms
                    Assert.Equal("Generate Rooms per Item Error", AnswerMessageBox(AddressOf start.PerformClick))
                Next
                Assert.True(dialog.Visible)
                ' The Short preset checks four items and sets two rooms per item.
                dialog.GameLength.SelectedItem = "Short"
                Assert.Equal(4, dialog.ItemsToInclude.CheckedItems.Count)
                Assert.Equal("2", dialog.RPITextBox.Text)
                ' Picking Easy sets the player's start health to 60 at once, before any game
                ' starts.
                dialog.GameDifficulty.SelectedItem = "Easy"
                Assert.Equal(60, Game.PlayerStartHealth)
                ' Cancel hides the dialog and leaves the menu visible and enabled; the menu is
                ' hidden afterwards so it stays out of later tests' way.
                dialog.MyCancelButton.PerformClick()
                Assert.False(dialog.Visible)
                Dim menu As Gentrieve_Startup = Gentrieve.My.MyProject.Forms.Gentrieve_Startup
                Assert.True(menu.Visible And menu.Enabled)
                menu.Hide()
            End Sub)
    End Sub
End Class
