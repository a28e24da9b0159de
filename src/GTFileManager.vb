Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports Microsoft.Xna.Framework.Audio

''' <summary>
''' Writes and reads a game save as a folder named after the world under saveDir, holding a
''' serialized .info file, a text .tiles file and an optional .bgtile file per sector, plus
''' world.meta and player.meta text files. The player object goes to a separate name.player file
''' beside that folder. LoadGame finds both the player file and the folder from one name, so a save
''' loads only when the player and the world were saved under the same name.
''' </summary>
Public Class GTFileManager

    ''' <summary>
    ''' One formatter instance is shared by every Serialize and Deserialize call in this class.
    ''' </summary>
    Private BinarySaver As New BinaryFormatter

    ''' <summary>
    ''' Folder beside the executable, ending in a backslash so that file and folder names can be
    ''' appended directly.
    ''' </summary>
    Public saveDir As String = Path.GetDirectoryName(Application.ExecutablePath) & "\SavedGames\"

    Public Sub SavePlayer(ByRef world As GTWorld, ByRef player As GTActor)
        If Directory.Exists(saveDir) = False Then Directory.CreateDirectory(saveDir)
        ' Meta data is written before the EndGame check, so it is saved even when the rest of the
        ' save is skipped.
        SaveMetaData(player, world)

        If GentrieveGame.EndGame = True Then Exit Sub

        Dim closeLoading As Boolean
        ' closeLoading records that this call opened the loading screen, so it hides the screen at
        ' the end only in that case and leaves a screen opened by the caller alone.
        If LoadingScreen.Visible = False Then LoadingStatus(True, "Saving Player...") : closeLoading = True

        Dim playerStream As FileStream
        Dim playerfile As String = saveDir & player.Name & ".player"
        ' FileMode.Create overwrites any earlier save of this player.
        playerStream = New FileStream(playerfile, FileMode.Create)
        BinarySaver.Serialize(playerStream, player)
        playerStream.Close()

        ' Only the currently loaded sector is re-saved here; other sectors keep the files written
        ' by SaveWorld or by earlier saves.
        If Not GentrieveGame.LoadedSector Is Nothing Then SaveSector(GentrieveGame.LoadedSector, world)

        If closeLoading = True Then LoadingStatus(False, "")
    End Sub

    ''' <summary>
    ''' world.meta holds, one per line, the name, StartX, StartY, TotalItems, TotalRooms,
    ''' ItemDropRate and HealthPackIncrease, then one sector,room index pair per explored room.
    ''' LoadWorld reads the lines back in this same order, so the two must change together.
    ''' </summary>
    Private Sub SaveMetaData(ByRef player As GTActor, ByRef world As GTWorld)
        Dim metafile, worldmetafile As String
        worldmetafile = saveDir & world.Name & "\"
        metafile = worldmetafile & "world.meta"
        Dim metaWriter As StreamWriter
        metaWriter = New StreamWriter(metafile, False)
        metaWriter.WriteLine(world.Name)
        metaWriter.WriteLine(world.StartX)
        metaWriter.WriteLine(world.StartY)
        metaWriter.WriteLine(world.TotalItems)
        metaWriter.WriteLine(world.TotalRooms)
        metaWriter.WriteLine(GentrieveGame.ItemDropRate)
        metaWriter.WriteLine(GentrieveGame.HealthPackIncrease)

        ' For example, the third room of the second sector is written as 1,2 when it has been
        ' explored.
        For Each sector As GTSector In world.AllSectors
            For Each room As GTRoom In sector.AllRooms
                If room.Explored = EXPLORED_TYPE.EXPLORED Then
                    metaWriter.WriteLine(world.AllSectors.IndexOf(sector).ToString & "," & sector.AllRooms.IndexOf(room).ToString)
                End If
            Next
        Next

        metaWriter.Close()

        'SAVE PLAYER META
        If player Is Nothing = False Then
            ' player.meta holds the position of each mouse action within player.Abilities, then
            ' teleport X, Y, sector index and timer, then the death count. LoadGame accepts a
            ' mouse index only from 0 to Abilities.Count - 1, so an action that is not among the
            ' abilities leaves that button unassigned on load.
            metafile = worldmetafile & "player.meta"
            metaWriter = New StreamWriter(metafile, False)
            metaWriter.WriteLine(player.Abilities.IndexOf(GentrieveGame.MouseAction(PRIMARY_ACTION)))
            metaWriter.WriteLine(player.Abilities.IndexOf(GentrieveGame.MouseAction(SECONDARY_ACTION)))
            metaWriter.WriteLine(world.TeleportX)
            metaWriter.WriteLine(world.TeleportY)
            metaWriter.WriteLine(world.TeleportSectorIndex)
            metaWriter.WriteLine(world.TeleportTimer)
            metaWriter.WriteLine(player.DiedCount)
            metaWriter.Close()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the files in an existing world folder (subfolders are left) or creates the folder.
    ''' This keeps sector files from an earlier, larger world from surviving, because LoadWorld
    ''' reads numbered sector files until the first one that is missing.
    ''' </summary>
    Public Sub SaveWorld(ByRef world As GTWorld)
        Dim worldDir As String = saveDir & world.Name & "\"
        Dim oldFile As String

        If Directory.Exists(worldDir) = True Then
            For Each oldFile In Directory.GetFiles(worldDir)
                File.Delete(oldFile)
            Next
        Else
            Directory.CreateDirectory(worldDir)
        End If

        ' Passing Nothing as the player means player.meta is not written here.
        SaveMetaData(Nothing, world)

        If GentrieveGame.EndGame = True Then Exit Sub

        For Each sector In world.AllSectors
            SaveSector(sector, world)
        Next
    End Sub

    Public Sub SaveSector(ByRef s As GTSector, ByRef world As GTWorld)
        If GentrieveGame.EndGame = True Then Exit Sub
        ' Doors of the current room that have LockedTiles are unlocked first, so the sector is
        ' serialized with those doors already open.
        If Not s.CurrentRoom Is Nothing Then
            For Each dr As GTRoomPassage In s.CurrentRoom.RoomDoors
                If dr.LockedTiles Is Nothing = False Then dr.UnlockDoor()
            Next
        End If

        Dim infoStream As FileStream
        Dim worldDir As String = saveDir & world.Name & "\"
        ' The file base name uses the sector's position in world.AllSectors, so the first sector
        ' becomes sector0. LoadWorld relies on this numbering to rebuild the list in the same
        ' order.
        Dim sectorFileName As String = worldDir & "sector" & world.AllSectors.IndexOf(s).ToString
        infoStream = New FileStream(sectorFileName & ".info", FileMode.Create)
        BinarySaver.Serialize(infoStream, s)
        infoStream.Close()

        Dim outStream As StreamWriter
        outStream = New StreamWriter(sectorFileName & ".tiles", False)
        ' Both loops run from 0 to SECTOR_SIZE_TILES inclusive, so SECTOR_SIZE_TILES + 1 tiles per
        ' side are written, in i-then-j order, which is the order LoadWorld reads them back.
        For i As Integer = 0 To SECTOR_SIZE_TILES
            For j As Integer = 0 To SECTOR_SIZE_TILES
                s.Tiles(i, j).SaveTile(outStream)
            Next
        Next
        outStream.Close()
        ' BGTile2 is written whenever BGTile exists, and LoadWorld reads exactly two tiles from
        ' this file.
        If s.BGTile Is Nothing = False Then
            outStream = New StreamWriter(sectorFileName & ".bgtile", False)
            s.BGTile.SaveTile(outStream)
            s.BGTile2.SaveTile(outStream)
            outStream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the folder is missing. Sectors are read as sector0, sector1 and so on
    ''' until the first missing .info file, so the numbering must have no gaps.
    ''' </summary>
    Private Function LoadWorld(ByRef name As String) As GTWorld
        Dim folder As String = saveDir & name & "\"
        If Directory.Exists(folder) = False Then Return Nothing

        Dim newWorld As New GTWorld(name)
        Dim count As Integer = 0

        While True
            Dim worldFile As String = folder & "sector" & count.ToString & ".info"
            If File.Exists(worldFile) = False Then Exit While

            Dim infoStream As FileStream = New FileStream(worldFile, FileMode.Open)
            Dim sector As GTSector = BinarySaver.Deserialize(infoStream)
            newWorld.AllSectors.Add(sector)
            infoStream.Close()

            ' The .tiles path is the .info path with its extension swapped.
            Dim inStream As New StreamReader(Path.GetDirectoryName(worldFile) & "\" & Path.GetFileNameWithoutExtension(worldFile) & ".tiles")
            ' The tile array is rebuilt with the same bound used when saving. Each tile is built
            ' with its coordinates and then reads its own data from the shared stream.
            sector.Tiles = New GTTile(SECTOR_SIZE_TILES, SECTOR_SIZE_TILES) {}
            For i As Integer = 0 To SECTOR_SIZE_TILES
                For j As Integer = 0 To SECTOR_SIZE_TILES
                    Dim tile As New GTTile(i, j)
                    tile.LoadTile(inStream)
                    sector.Tiles(i, j) = tile
                Next
            Next
            inStream.Close()

            worldFile = folder & "sector" & count.ToString & ".bgtile"
            If File.Exists(worldFile) Then
                inStream = New StreamReader(worldFile)
                sector.BGTile = New GTTile(0, 0)
                sector.BGTile2 = New GTTile(0, 0)
                sector.BGTile.LoadTile(inStream)
                sector.BGTile2.LoadTile(inStream)
                inStream.Close()
            Else
                ' Without a .bgtile file only BGTile is cleared; BGTile2 keeps its deserialized
                ' value.
                sector.BGTile = Nothing
            End If

            count += 1
        End While

        ' Meta is read after the sectors because the explored pairs index into the sectors and
        ' rooms just loaded.
        Dim metafile As String = folder & "world.meta"
        Dim parser As New StreamReader(metafile)
        newWorld.Name = parser.ReadLine
        newWorld.StartX = CDbl(parser.ReadLine)
        newWorld.StartY = CDbl(parser.ReadLine)
        newWorld.TotalItems = CInt(parser.ReadLine)
        newWorld.TotalRooms = CInt(parser.ReadLine)
        ' ItemDropRate and HealthPackIncrease are game-wide values restored from the world file.
        GentrieveGame.ItemDropRate = CInt(parser.ReadLine)
        GentrieveGame.HealthPackIncrease = CDbl(parser.ReadLine)

        While parser.EndOfStream = False
            Dim line As String = parser.ReadLine
            Dim indexPair() As String = line.Split(New Char() {","c})
            ' Val parses leading digits and gives 0 for text with none.
            Dim sectorIndex As Integer = Val(indexPair(0))
            Dim roomIndex As Integer = Val(indexPair(1))

            newWorld.AllSectors(sectorIndex).AllRooms(roomIndex).Explored = EXPLORED_TYPE.EXPLORED
        End While

        parser.Close()

        ' The first room of the first sector is the starting room, and the portal tile is the tile
        ' at StartX, StartY in that sector.
        newWorld.StartingRoom = newWorld.AllSectors(0).AllRooms(0)
        newWorld.PortalTile = newWorld.AllSectors(0).GetTile(newWorld.StartX, newWorld.StartY)

        Return newWorld
    End Function

    ''' <summary>
    ''' The steps run in order: reset the game, open the player file, load the world, deserialize
    ''' the player, apply player.meta, rebuild runtime data for each sector, then place the player
    ''' at the portal tile.
    ''' </summary>
    Public Sub LoadGame(ByVal name As String)
        GentrieveGame.ResetGame()
        LoadingStatus(True, "Loading World...")

        Dim fileName As String = saveDir & name & ".player"
        ' With no player file, it hides the loading screen, shows a message and returns before
        ' anything is loaded.
        If File.Exists(fileName) = False Then LoadingStatus(False) : MsgBox("Player file (" & fileName & ") does not exist!", vbOKOnly, "File Not Found") : Exit Sub

        Dim inStream As FileStream = New FileStream(fileName, FileMode.Open)

        GentrieveGame.LoadedWorld = LoadWorld(name)
        ' The player stream, already open, is closed before returning when the world folder is
        ' missing.
        If GentrieveGame.LoadedWorld Is Nothing Then inStream.Close() : LoadingStatus(False) : MsgBox("World directory (" & name & ") does not exist!", vbOKOnly, "Directory Not Found") : Exit Sub
        LoadingStatus(True, "Loading Player...")
        GentrieveGame.PlayerActor = BinarySaver.Deserialize(inStream)
        ' Every load puts the player in the starting room's sector at full health, wherever the
        ' player was when saved.
        GentrieveGame.LoadedSector = GentrieveGame.LoadedWorld.SectorForRoom(GentrieveGame.LoadedWorld.StartingRoom)
        GentrieveGame.PlayerActor.Health = GentrieveGame.PlayerActor.MaxHealth
        inStream.Close()

        Dim metafile As String = saveDir & name & "/player.meta"
        If File.Exists(metafile) = True Then
            Dim parser As StreamReader = New StreamReader(metafile)
            Dim mouse1, mouse2 As Integer
            mouse1 = CInt(parser.ReadLine)
            mouse2 = CInt(parser.ReadLine)
            ' A player.meta file holding only the two mouse lines is accepted; teleport and death
            ' data are read only when more lines follow.
            If parser.EndOfStream = False Then
                GentrieveGame.LoadedWorld.TeleportX = CDbl(parser.ReadLine)
                GentrieveGame.LoadedWorld.TeleportY = CDbl(parser.ReadLine)
                GentrieveGame.LoadedWorld.TeleportSectorIndex = CInt(parser.ReadLine)
                GentrieveGame.LoadedWorld.TeleportTimer = CInt(parser.ReadLine)
                GentrieveGame.PlayerActor.DiedCount = CInt(parser.ReadLine)
            End If
            parser.Close()
            'set mouse controls
            If mouse1 > -1 And mouse1 < GentrieveGame.PlayerActor.Abilities.Count Then GentrieveGame.MouseAction(PRIMARY_ACTION) = GentrieveGame.PlayerActor.Abilities(mouse1)
            If mouse2 > -1 And mouse2 < GentrieveGame.PlayerActor.Abilities.Count Then GentrieveGame.MouseAction(SECONDARY_ACTION) = GentrieveGame.PlayerActor.Abilities(mouse2)
        Else
            'set mouse controls
            GentrieveGame.MouseAction(PRIMARY_ACTION) = GentrieveGame.PlayerActor.Abilities(0)
        End If

        LoadingStatus(True, "Preparing World...")
        'NOW RECREATE ALL INFO NOT STORED IN CLASSES

        For Each sector As GTSector In GentrieveGame.LoadedWorld.AllSectors
            ' Rebuilds per sector what the saved objects do not carry: lists, item and container
            ' images, room portal labels, each tile's setup for its position, and background
            ' images from their image groups.
            sector.PrepareLists()
            For Each item As GTItem In sector.AllItems
                item.Sprite.PrepareImage()
                If item.ItemContainer Is Nothing = False Then item.ItemContainer.PrepareImage()
            Next
            For Each room As GTRoom In sector.AllRooms
                room.PreparePortalLabel()
            Next
            For i As Integer = 0 To SECTOR_SIZE_TILES
                For j As Integer = 0 To SECTOR_SIZE_TILES
                    sector.Tiles(i, j).PrepareTile(sector, i, j)
                Next
            Next
            If sector.BGTile Is Nothing = False Then
                sector.BGTile.TileImage = GetImage(sector.BGTile.ImageGroup, 0, False)
                sector.BGTile2.TileImage = GetImage(sector.BGTile2.ImageGroup, 0, False)
            End If
            'remove duplicate sector items
            For Each item In sector.AllItems
                ' The match is on the text of the item type's name, so any type whose name
                ' contains SMALL is queued in RemoveItems.
                If item.Type.ToString.Contains("SMALL") Then sector.RemoveItems.Add(item)
            Next
        Next

        GentrieveGame.PlayerActor.Sprite.PrepareImage()
        ' A player saved in the middle of a roll is taken out of the rolling state.
        If GentrieveGame.PlayerActor.IsRolling = True Then GentrieveGame.PlayerActor.SetRoll(False, True)
        ' X is the portal tile's column times TILE_SIZE plus half the sprite's width. For example,
        ' column 4 with a TILE_SIZE of 32 and a 24-wide sprite gives 128 + 12 = 140. Y is the
        ' tile's top edge.
        GentrieveGame.PlayerActor.X = (GentrieveGame.LoadedWorld.PortalTile.MyX * TILE_SIZE) + (GentrieveGame.PlayerActor.Sprite.TotalSizeX / 2)
        GentrieveGame.PlayerActor.Y = (GentrieveGame.LoadedWorld.PortalTile.MyY * TILE_SIZE)
        GentrieveGame.PlayerActor.PrepareShieldObjects()

        ' Inserted into LoadedSector, which was set above to the starting room's sector.
        GentrieveGame.PlayerActor.InsertInto(GentrieveGame.LoadedSector)

        LoadingStatus(False, "")
    End Sub

End Class
