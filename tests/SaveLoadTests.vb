Imports System.Windows.Forms

<Collection("Game")>
Public Class SaveLoadTests
    <Fact>
    Public Sub SavedGameLoadsBackWithTheSameWorldAndPlayer()
        GameThread.Run(
            Sub()
                ' StartWorld is given the save name and two item types and returns the player; the
                ' world it builds is then read back through Game.LoadedWorld.
                Dim player As GTActor = StartWorld("saved", ITEM_TYPE.BIG_WEAP_MISSILE, ITEM_TYPE.BIG_DOUBLE_JUMP)
                Dim world As GTWorld = Game.LoadedWorld
                Dim missiles As GTAbility = player.AddAbility(ITEM_TYPE.BIG_WEAP_MISSILE, 7, 7)
                ' The count is set below the maximum so that the later ability check proves that
                ' Count and MaxCount are saved separately.
                missiles.Count = 3
                player.MaxHealth += 40
                player.ItemsCollected = 2
                player.GameTime = 1234
                player.DiedCount = 2
                ' Only slot 1 is assigned here; slot 0 is left alone and is checked after loading
                ' to be the power shot.
                Game.MouseAction(1) = missiles
                world.TeleportSectorIndex = 0
                world.TeleportX = 777
                world.TeleportY = 333
                ' The last room of the last sector is marked explored so that the check after
                ' loading shows room exploration is written with the world.
                Dim explored As GTRoom = world.AllSectors.Last().AllRooms.Last()
                explored.Explored = EXPLORED_TYPE.EXPLORED
                Game.GameSaver.SavePlayer(world, player)
                ' Loading resets the world in play, so its sectors are kept aside for comparing.
                Dim sectors As List(Of GTSector) = world.AllSectors.ToList()

                ' LoadGame takes the save name by itself; it must rebuild both the world and the
                ' player from what SavePlayer wrote.
                Game.GameSaver.LoadGame("saved")
                Dim loaded As GTWorld = Game.LoadedWorld
                Dim back As GTActor = Game.PlayerActor
                ' A new world object, not the old one reused, must come back, so every equality
                ' check below compares rebuilt data.
                Assert.NotSame(world, loaded)
                Assert.Equal(sectors.Count, loaded.AllSectors.Count)
                For s As Integer = 0 To sectors.Count - 1
                    Dim before As GTSector = sectors(s), after As GTSector = loaded.AllSectors(s)
                    Assert.Equal(before.AllRooms.Select(Function(r) (r.X, r.Y, r.SizeX, r.SizeY, r.ProvidesItem, r.Explored)),
                                 after.AllRooms.Select(Function(r) (r.X, r.Y, r.SizeX, r.SizeY, r.ProvidesItem, r.Explored)))
                    Assert.Equal(before.AllItems.Select(Function(i) i.Type), after.AllItems.Select(Function(i) i.Type))
                    ' Both bounds are inclusive, so each sector is compared over 151 by 151 tiles.
                    For x As Integer = 0 To 150
                        For y As Integer = 0 To 150
                            Assert.Equal(before.Tiles(x, y).Name, after.Tiles(x, y).Name)
                            Assert.Equal(before.Tiles(x, y).Destruction, after.Tiles(x, y).Destruction)
                        Next
                    Next
                    Assert.Equal(before.BackColor, after.BackColor)
                    ' Tile names and colours alone do not prove images were reloaded, so the
                    ' background tile image is checked separately.
                    Assert.NotNull(after.BGTile.TileImage)
                Next
                ' The portal tile object must be the tile at the old world's start position in the
                ' first sector.
                Assert.Same(loaded.PortalTile, loaded.AllSectors(0).GetTile(world.StartX, world.StartY))
                Assert.Equal("Portal", loaded.PortalTile.Name)
                Assert.Equal(EXPLORED_TYPE.EXPLORED, loaded.AllSectors.Last().AllRooms.Last().Explored)

                Assert.Equal(player.Abilities.Select(Function(a) (a.Type, a.Count, a.MaxCount)), back.Abilities.Select(Function(a) (a.Type, a.Count, a.MaxCount)))
                Assert.Equal(player.MaxHealth, back.MaxHealth)
                ' Health is not set before saving, and after loading it must equal the maximum.
                Assert.Equal(back.MaxHealth, back.Health)
                Assert.Equal(2, back.ItemsCollected)
                Assert.Equal(1234, back.GameTime)
                Assert.Equal(2, back.DiedCount)
                Assert.Equal(ITEM_TYPE.BIG_WEAP_POWER_SHOT, Game.MouseAction(0).Type)
                Assert.Equal(ITEM_TYPE.BIG_WEAP_MISSILE, Game.MouseAction(1).Type)
                Assert.Equal(777, loaded.TeleportX)
                Assert.Equal(333, loaded.TeleportY)
                Assert.Equal(0, loaded.TeleportSectorIndex)
                ' The player must stand on the portal tile; the X used is the player's X minus
                ' half the sprite's total width, so the tile under the sprite's centre is checked.
                Assert.Same(loaded.PortalTile, Game.LoadedSector.GetTile(back.X - back.Sprite.TotalSizeX / 2, back.Y))
            End Sub)
    End Sub

    <Fact>
    Public Sub MissingPlayerFileOrWorldFolderGivesItsMessageAndNoGame()
        GameThread.Run(
            Sub()
                ' With no save of that name, loading must show "File Not Found" and leave no
                ' player actor.
                Assert.Equal("File Not Found", AnswerMessageBox(Sub() Game.GameSaver.LoadGame("nobody")))
                Assert.Null(Game.PlayerActor)

                Dim player As GTActor = StartWorld("orphan")
                Game.GameSaver.SavePlayer(Game.LoadedWorld, player)
                ' The player file stays and only the world folder is deleted, so loading must fail
                ' on the folder and show "Directory Not Found".
                Directory.Delete(Path.Combine(SaveRoot, "orphan"), True)
                Assert.Equal("Directory Not Found", AnswerMessageBox(Sub() Game.GameSaver.LoadGame("orphan")))
                Assert.Null(Game.PlayerActor)
                ' After a failed load the loading screen must not stay on screen.
                Assert.False(Gentrieve.My.MyProject.Forms.LoadingScreen.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosingTheGameWindowSavesThePlayerAndShowsTheMenu()
        GameThread.Run(
            Sub()
                Dim menu As Gentrieve_Startup = Gentrieve.My.MyProject.Forms.Gentrieve_Startup
                ' The menu's controls file is pointed into the test save folder.
                menu.ControlsFile = Path.Combine(SaveRoot, "closing-keys.dat")
                StartWorld("closing")
                Dim playerFile As String = Path.Combine(SaveRoot, "closing.player")
                ' Any existing player file is deleted first, so the check after closing passes
                ' only if closing wrote it.
                If File.Exists(playerFile) Then File.Delete(playerFile)
                ' The menu is hidden first, so its visibility afterwards shows that closing the
                ' game window brought it back.
                menu.Hide()
                Game.Show()
                Game.Close()
                Assert.True(File.Exists(playerFile))
                Assert.False(Game.Visible)
                Assert.True(menu.Visible)
                menu.Hide()
            End Sub)
    End Sub
End Class
