' Builds a procedurally generated world of tile sectors and rooms and then saves it and spawns the
' player. GenerateWorld orders the item list into a progression (ListOfItemsUsed) and allocates a
' starting room. It then loops over rooms that are not yet generated, expanding them with
' GenerateRoom. GenerateRoom digs the room, opens branch doors to new rooms from AllocateNewRoom
' (or portal pairs through MakePortal when a room lands in a fresh sector), and then fills the
' interior through the transition, item or general room builders. An item's position in
' ListOfItemsUsed acts as a difficulty and gating index: RoomMaxItemIndex scales enemies and
' liquids from it, ReadyForRoom decides which pending room may grow next after the last item room,
' and IsSecretValid filters secret rewards. The NonSerialized lists and counters only hold state
' for one GenerateWorld run.
Imports Microsoft.Xna.Framework.Audio

<Serializable()> Partial Public Class GTWorld

    'If you ever change this value you will need to reset your default file!
    Public Const ROOM_TYPES As Integer = 10

    Public Name As String
    ''' <summary>
    ''' A sector's index in this list is stored in portal tiles as SectorChangeIndex, so sectors are
    ''' only ever appended. Sector 0 holds the starting room and receives the player.
    ''' </summary>
    Public AllSectors As New List(Of GTSector)
    ''' <summary>
    ''' Allocated at (75, 0) in sector 0 by GenerateWorld. FillRoomType never gives it the
    ''' PLATFORM_SPIKES layout.
    ''' </summary>
    Public StartingRoom As GTRoom

    Public StartX As Double
    Public StartY As Double

    ''' <summary>
    ''' Queue of item rooms still to build, in progression order. GenerateWorld consumes it from
    ''' index 0.
    ''' </summary>
    <NonSerialized()> Public ItemsLeftToGenerate As New List(Of ITEM_TYPE)
    ''' <summary>
    ''' Pool of rewards for secret rooms. Charge shot, shields, teleporter and dash are removed once
    ''' drawn, while the weapon entries stay and can be drawn repeatedly.
    ''' </summary>
    <NonSerialized()> Public SecretItemsToPlace As New List(Of ITEM_TYPE)
    ''' <summary>
    ''' Ordered progression list; IndexOf an item is its rank. RoomMaxItemIndex, ReadyForRoom and
    ''' IsSecretValid use it, and GenerateWorld assigns transition items from it in order. The start
    ''' item is not in it, so IndexOf returns -1 for it.
    ''' </summary>
    <NonSerialized()> Public ListOfItemsUsed As New List(Of ITEM_TYPE)
    ''' <summary>
    ''' Incremented once per GenerateRoom call; TotalItems is incremented once per GenerateItemRoom
    ''' call. ResetWorld sets both back to 0.
    ''' </summary>
    Public TotalRooms As Integer
    Public TotalItems As Integer
    ''' <summary>
    ''' Number of ordinary rooms GenerateWorld builds before each item room.
    ''' </summary>
    <NonSerialized()> Public RoomsToItem As Integer
    ''' <summary>
    ''' Countdown of item rooms until a health pack is due. At 0, the next secret room receives
    ''' BIG_HEALTH_PACK and the count resets to HEALTH_PACK_EVERY_X_ITEMS. A 0 also forces
    ''' GenerateRoom to add a secret branch.
    ''' </summary>
    <NonSerialized()> Public NeedHealthPack As Integer
    ''' <summary>
    ''' Recomputed by GenerateWorld before each non-secret GenerateRoom call. GenerateRoom only adds
    ''' a secret branch while this is True.
    ''' </summary>
    <NonSerialized()> Public CanPlaceSecret As Boolean
    <NonSerialized()> Public RumbleSound As Cue

    'Teleporter variables
    <NonSerialized()> Public TeleportX As Double
    <NonSerialized()> Public TeleportY As Double
    <NonSerialized()> Public TeleportSectorIndex As Integer
    <NonSerialized()> Public TeleportTimer As Integer
    <NonSerialized()> Public TeleportSprite As GTSprite
    Public PortalTile As GTTile

    ''' <summary>
    ''' Item the player begins with. It is taken out of the progression list, required by the
    ''' starting room (and so inherited by every room), ignored by ReadyForRoom's gating, and handed
    ''' to the player at the end of GenerateWorld.
    ''' </summary>
    <NonSerialized()> Public StartItem As ITEM_TYPE

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Plain list indexer: an index outside 0..AllSectors.Count-1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Function GetSector(ByVal index As Integer) As GTSector
        Return AllSectors(index)
    End Function

    ''' <summary>
    ''' Fills room.EnemiesUsed and sets room.EnemyMaxCount. Strength grows with the room's
    ''' progression index, and boss rooms get fewer, stronger enemies. The room must already belong
    ''' to a sector, because SectorForRoom supplies the sector passed to GenerateActor.
    ''' </summary>
    Private Sub PrepareRoomEnemies(ByRef room As GTRoom, ByVal bossRoom As Boolean)
        Dim enemyNum As Integer
        Dim idx As Integer
        Dim enemy As GTActor
        Dim sctr As GTSector = SectorForRoom(room)
        Dim numTiles As Integer
        Dim rTile As GTTile


        ' Counts non-solid tiles over the room rectangle. Only the non-boss EnemyMaxCount uses
        ' this count.
        For Each rTile In sctr.GetTiles(room.X, room.Y, room.X + room.SizeX, room.Y + room.SizeY)
            If rTile.Type <> TILE_TYPE.SOLID Then
                numTiles = numTiles + 1
            End If
        Next

        ' Base strength is the room's rank times ENEMY_INCREASE_PER_ITEM. For example, a room
        ' whose highest requirement sits at index 2 has RoomMaxItemIndex 4, so it gets 4 times the
        ' constant.
        enemyNum = RoomMaxItemIndex(room) * ENEMY_INCREASE_PER_ITEM
        If bossRoom = True Then
            ' A weak boss room (enemyNum of 8 or less, since 9 * 3 = 27) always gets two bosses at
            ' double strength. Otherwise one or two bosses are drawn, at triple or double
            ' strength: enemyNum 10 gives one boss of 30 or two of 20.
            If enemyNum * 3 < 25 Then
                room.EnemyMaxCount = 2
                enemyNum = enemyNum * 2
            Else
                room.EnemyMaxCount = Rand.Next(1, 3)
                enemyNum = enemyNum * (4 - room.EnemyMaxCount)
            End If
            ' A boss room spawns exactly as many enemies as its EnemyMaxCount.
            idx = room.EnemyMaxCount
        Else
            ' Randomizes strength between 70% (floored) and 100% inclusive; for example, 10 gives
            ' 7 through 10.
            enemyNum = Rand.Next(Math.Floor(enemyNum * 0.7), enemyNum + 1)
            ' Caps by open area with CInt, which rounds to even; for example, 130 open tiles with
            ' ENEMY_DENSITY 20 gives 6.5, which becomes 6.
            room.EnemyMaxCount = CInt(numTiles / ENEMY_DENSITY)
            ' Spawns only one or two enemies now, independent of the EnemyMaxCount cap just
            ' computed.
            idx = Rand.Next(1, 3)
        End If

        For j As Integer = 1 To idx
            ' The final argument is True for rooms flooded with water or lava.
            enemy = GTActor.GenerateActor(sctr, enemyNum, -1, -1, True, room.IsSubmerged <> LIQUID_SUBMERGE.NONE)
            If bossRoom = False Then
                ' Regular enemies are scaled with a floor and capped at 45 health. Bosses are
                ' scaled with a ceiling and have no cap.
                enemy.MaxHealth = Math.Floor(enemy.MaxHealth * GENERAL_ENEMY_HEALTH_SCALE)
                If enemy.MaxHealth > 45 Then enemy.MaxHealth = 45
            Else
                enemy.MaxHealth = Math.Ceiling(enemy.MaxHealth * GENERAL_BOSS_HEALTH_SCALE)
            End If
            ' Keeps the floored scale from producing a 0-health enemy.
            If enemy.MaxHealth < 1 Then enemy.MaxHealth = 1
            enemy.Health = enemy.MaxHealth
            room.EnemiesUsed.Add(enemy)
        Next
    End Sub

    ''' <summary>
    ''' Walks every sector in order. GenerateWorld calls this with False to get the rooms still
    ''' waiting to be built, in sector-then-room order, and that order decides which ready room is
    ''' expanded first.
    ''' </summary>
    Function GetRooms(ByVal isGenerated As Boolean) As List(Of GTRoom)
        Dim result As New List(Of GTRoom)
        For Each sector In AllSectors
            For Each rm In sector.AllRooms
                If rm.Generated = isGenerated Then
                    result.Add(rm)
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Empties sectors, the item queue and the counters. ListOfItemsUsed, SecretItemsToPlace and
    ''' StartingRoom are left as they are.
    ''' </summary>
    Sub ResetWorld()
        TeleportSectorIndex = -1
        StopSounds(True)
        Name = "Default"
        AllSectors.Clear()
        ItemsLeftToGenerate.Clear()
        TotalRooms = 0
        TotalItems = 0
    End Sub

    ''' <summary>
    ''' Linear search by reference identity over every sector's AllRooms. Returns Nothing for
    ''' Nothing or for a room that AllocateNewRoom never registered.
    ''' </summary>
    Function SectorForRoom(ByRef room As GTRoom) As GTSector
        If room Is Nothing Then Return Nothing
        For Each sector In AllSectors
            For Each r In sector.AllRooms
                If r Is room Then
                    Return sector
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds floor and platform pieces inside a transition room so the path between its two doors
    ''' can be traversed. DoorDir is the wall the door sits on: DOWN means the bottom edge (room.Y +
    ''' SizeY) and UP means the top edge, as set in GenerateRoom. A True result tells
    ''' GenerateTransistionRoom to run this again for the other door.
    ''' </summary>
    Private Function MakeDoorBlock(ByRef room As GTRoom, ByRef door As GTRoomPassage, ByRef toDoor As GTRoomPassage) As Boolean
        Dim rsector As GTSector = SectorForRoom(room)
        If door.DoorDir = GTSector.DRAW_DIRECTION.DOWN Or door.DoorDir = GTSector.DRAW_DIRECTION.UP Then
            ' Both doors are on the same top or bottom wall, so a 4-tile floor column is drawn
            ' inward from the middle of the opposite wall.
            If door.DoorDir = toDoor.DoorDir Then
                If door.DoorDir = GTSector.DRAW_DIRECTION.DOWN Then
                    rsector.MakeLine(rsector.BasicFloor, CInt(room.X + room.SizeX / 2), room.Y + 1, 4, GTSector.DRAW_DIRECTION.DOWN, False, True, False, Nothing, Nothing, False)
                Else
                    rsector.MakeLine(rsector.BasicFloor, CInt(room.X + room.SizeX / 2), room.Y + room.SizeY - 1, 4, GTSector.DRAW_DIRECTION.UP, False, True, False, Nothing, Nothing, False)
                End If
            End If
            ' A 4-tile platform goes 3 tiles beside this door, on the side facing the other door,
            ' extending into the room. True asks the caller to do the same for the other door.
            If toDoor.X > door.X Then
                rsector.MakeLine(rsector.PlatformTile, door.X + 3, door.Y, 4, OppositeDir(door.DoorDir), False, True, False, Nothing, Nothing, False)
                Return True
            ElseIf toDoor.X < door.X Then
                rsector.MakeLine(rsector.PlatformTile, door.X - 3, door.Y, 4, OppositeDir(door.DoorDir), False, True, False, Nothing, Nothing, False)
                Return True
            Else
                ' The doors are vertically aligned, so one ledge is drawn from the left wall near
                ' the top and one from the right wall near the bottom. False stops the second
                ' call.
                rsector.MakeLine(rsector.PlatformTile, room.X + 1, room.Y + 4, 4, GTSector.DRAW_DIRECTION.RIGHT, False, True, False, Nothing, Nothing, False)
                rsector.MakeLine(rsector.PlatformTile, room.X + room.SizeX - 1, room.Y + room.SizeY - 4, 4, GTSector.DRAW_DIRECTION.LEFT, False, True, False, Nothing, Nothing, False)
            End If
        Else
            If door.DoorDir = toDoor.DoorDir Then
                ' Y grows downward, so this door is the lower one. A centre column hangs from the
                ' ceiling, and a ledge above this door joins a vertical platform line that runs
                ' down to 3 tiles above the floor. Falls through to return False.
                If door.Y > toDoor.Y Then
                    rsector.MakeLine(rsector.BasicFloor, CInt(room.X + room.SizeX / 2), room.Y + 1, 4, GTSector.DRAW_DIRECTION.DOWN, False, True, False, Nothing, Nothing, False)
                    Select Case door.DoorDir
                        Case GTSector.DRAW_DIRECTION.RIGHT
                            rsector.MakeLine(rsector.PlatformTile, door.X - 1, door.Y - 2, 4, OppositeDir(door.DoorDir), False, True, False, Nothing, Nothing, False)
                            rsector.MakeLine(rsector.PlatformTile, door.X - 5, door.Y - 2, Math.Abs((door.Y - 2) - (room.Y + room.SizeY - 3)), GTSector.DRAW_DIRECTION.DOWN, False, True, False, Nothing, Nothing, False)
                        Case GTSector.DRAW_DIRECTION.LEFT
                            rsector.MakeLine(rsector.PlatformTile, door.X + 1, door.Y - 2, 4, OppositeDir(door.DoorDir), False, True, False, Nothing, Nothing, False)
                            rsector.MakeLine(rsector.PlatformTile, door.X + 5, door.Y - 2, Math.Abs((door.Y - 2) - (room.Y + room.SizeY - 3)), GTSector.DRAW_DIRECTION.DOWN, False, True, False, Nothing, Nothing, False)
                    End Select
                Else
                    ' Mirror of the branch above for a door higher than its partner: the column
                    ' rises from the floor and the vertical line climbs to 3 tiles below the
                    ' ceiling.
                    rsector.MakeLine(rsector.BasicFloor, CInt(room.X + room.SizeX / 2), room.Y + room.SizeY - 1, 4, GTSector.DRAW_DIRECTION.UP, False, True, False, Nothing, Nothing, False)
                    Select Case door.DoorDir
                        Case GTSector.DRAW_DIRECTION.RIGHT
                            rsector.MakeLine(rsector.PlatformTile, door.X - 1, door.Y + 2, 4, OppositeDir(door.DoorDir), False, True, False, Nothing, Nothing, False)
                            rsector.MakeLine(rsector.PlatformTile, door.X - 5, door.Y + 2, Math.Abs((door.Y + 2) - (room.Y + 3)), GTSector.DRAW_DIRECTION.UP, False, True, False, Nothing, Nothing, False)
                        Case GTSector.DRAW_DIRECTION.LEFT
                            rsector.MakeLine(rsector.PlatformTile, door.X + 1, door.Y + 2, 4, OppositeDir(door.DoorDir), False, True, False, Nothing, Nothing, False)
                            rsector.MakeLine(rsector.PlatformTile, door.X + 5, door.Y + 2, Math.Abs((door.Y + 2) - (room.Y + 3)), GTSector.DRAW_DIRECTION.UP, False, True, False, Nothing, Nothing, False)
                    End Select
                End If
            Else
                ' Doors on opposite side walls get two 5-tile ledges from this door's wall, one
                ' near the top and one near the bottom. True makes the caller add the same ledges
                ' from the other wall.
                Select Case door.DoorDir
                    Case GTSector.DRAW_DIRECTION.LEFT
                        rsector.MakeLine(rsector.PlatformTile, room.X + 1, room.Y + 3, 5, GTSector.DRAW_DIRECTION.RIGHT, False, True, False, Nothing, Nothing, False)
                        rsector.MakeLine(rsector.PlatformTile, room.X + 1, room.Y + room.SizeY - 3, 5, GTSector.DRAW_DIRECTION.RIGHT, False, True, False, Nothing, Nothing, False)
                        Return True
                    Case GTSector.DRAW_DIRECTION.RIGHT
                        rsector.MakeLine(rsector.PlatformTile, room.X + room.SizeX - 1, room.Y + 3, 5, GTSector.DRAW_DIRECTION.LEFT, False, True, False, Nothing, Nothing, False)
                        rsector.MakeLine(rsector.PlatformTile, room.X + room.SizeX - 1, room.Y + room.SizeY - 3, 5, GTSector.DRAW_DIRECTION.LEFT, False, True, False, Nothing, Nothing, False)
                        Return True
                End Select
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Any value outside the four directions falls back to UP.
    ''' </summary>
    Shared Function OppositeDir(ByVal dir As GTSector.DRAW_DIRECTION) As GTSector.DRAW_DIRECTION
        Select Case dir
            Case GTSector.DRAW_DIRECTION.DOWN
                Return GTSector.DRAW_DIRECTION.UP
            Case GTSector.DRAW_DIRECTION.LEFT
                Return GTSector.DRAW_DIRECTION.RIGHT
            Case GTSector.DRAW_DIRECTION.RIGHT
                Return GTSector.DRAW_DIRECTION.LEFT
            Case GTSector.DRAW_DIRECTION.UP
                Return GTSector.DRAW_DIRECTION.DOWN
        End Select
        Return GTSector.DRAW_DIRECTION.UP
    End Function

    ''' <summary>
    ''' Turns the caller's item list into the progression order and empties that list, because it is
    ''' passed ByRef. Base items are shuffled and de-duplicated. Each upgrade is inserted somewhere
    ''' after its prerequisite, BIG_MEGA_JUMP comes next to last, and BIG_GENERATOR is always last.
    ''' Items not named in any case are dropped.
    ''' </summary>
    Function GetSortedItemList(ByRef itemsToUse As List(Of ITEM_TYPE)) As List(Of ITEM_TYPE)
        Dim result As New List(Of ITEM_TYPE)
        Dim unsortedList As New List(Of ITEM_TYPE)
        Dim idx As Integer
        ' Draws items at random until the input is empty. Remove deletes the first entry equal to
        ' the drawn value, which is the same value even when duplicates exist.
        While itemsToUse.Count > 0
            idx = Rand.Next(0, itemsToUse.Count)
            unsortedList.Add(itemsToUse(idx))
            itemsToUse.Remove(itemsToUse(idx))
        End While
        For Each item In unsortedList
            Select Case item
                Case ITEM_TYPE.BIG_DOUBLE_JUMP, ITEM_TYPE.BIG_LAVA_SUIT, ITEM_TYPE.BIG_ROLLERBALL, ITEM_TYPE.BIG_SWIM_SUIT, ITEM_TYPE.BIG_WEAP_BOMB, ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT, ITEM_TYPE.BIG_WEAP_FIRE_SHOT, ITEM_TYPE.BIG_WEAP_GRENADE, ITEM_TYPE.BIG_WEAP_ICE_SHOT, ITEM_TYPE.BIG_WEAP_MISSILE, ITEM_TYPE.BIG_WEAP_MULTI_SHOT
                    If result.Contains(item) = False Then
                        result.Add(item)
                    End If
            End Select
        Next

        For Each item In unsortedList
            Select Case item
                Case ITEM_TYPE.BIG_ROLLERBALL_JUMP
                    If result.Contains(item) = False And result.Contains(ITEM_TYPE.BIG_ROLLERBALL) = True Then
                        ' The upper bound passed to Rand.Next is exclusive, as used throughout
                        ' this file. The upgrade therefore lands after its prerequisite but before
                        ' the current last entry. If the prerequisite is last, Rand.Next(n, n)
                        ' gives n and the upgrade is appended. BIG_ROLLERBALL_JUMP is dropped when
                        ' BIG_ROLLERBALL is absent.
                        result.Insert(Rand.Next(result.IndexOf(ITEM_TYPE.BIG_ROLLERBALL) + 1, result.Count), item)
                    End If
                Case ITEM_TYPE.BIG_WEAP_SUPER_BOMB
                    If result.Contains(item) = False Then
                        If result.Contains(ITEM_TYPE.BIG_WEAP_BOMB) Then
                            result.Insert(Rand.Next(result.IndexOf(ITEM_TYPE.BIG_WEAP_BOMB) + 1, result.Count), item)
                        Else
                            ' Without its prerequisite, a super weapon goes anywhere except after
                            ' the last entry. With an empty result, Rand.Next(0, 0) gives 0 and
                            ' the list simply starts with it.
                            result.Insert(Rand.Next(0, result.Count), item)
                        End If
                    End If
                Case ITEM_TYPE.BIG_WEAP_SUPER_MISSILE
                    If result.Contains(item) = False Then
                        If result.Contains(ITEM_TYPE.BIG_WEAP_MISSILE) Then
                            result.Insert(Rand.Next(result.IndexOf(ITEM_TYPE.BIG_WEAP_MISSILE) + 1, result.Count), item)
                        Else
                            result.Insert(Rand.Next(0, result.Count), item)
                        End If
                    End If
                Case ITEM_TYPE.BIG_WEAP_SUPER_GRENADE
                    If result.Contains(item) = False Then
                        If result.Contains(ITEM_TYPE.BIG_WEAP_GRENADE) Then
                            result.Insert(Rand.Next(result.IndexOf(ITEM_TYPE.BIG_WEAP_GRENADE) + 1, result.Count), item)
                        Else
                            result.Insert(Rand.Next(0, result.Count), item)
                        End If
                    End If
                Case ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK
                    If result.Contains(item) = False Then
                        If result.Contains(ITEM_TYPE.BIG_DOUBLE_JUMP) Then
                            result.Insert(Rand.Next(result.IndexOf(ITEM_TYPE.BIG_DOUBLE_JUMP) + 1, result.Count), item)
                        Else
                            result.Insert(Rand.Next(0, result.Count), item)
                        End If
                    End If
            End Select
        Next
        ' Added after all upgrade insertions, so it follows every other movement item and weapon.
        If unsortedList.Contains(ITEM_TYPE.BIG_MEGA_JUMP) = True Then
            result.Add(ITEM_TYPE.BIG_MEGA_JUMP)
        End If
        ' Appended even if the input never contained it, so the generator is always the final item
        ' room.
        result.Add(ITEM_TYPE.BIG_GENERATOR)
        Return result
    End Function


    ''' <summary>
    ''' Builds the gate room for room.TransitionRoomItem. It draws shared top and bottom platform
    ''' rows, door connectors and wall platforms. It then adds either a weapon-locked wall or an
    ''' obstacle layout for the item, and finally regular enemies. Several fixed offsets (such as X
    ''' + 12 and X + 18) assume the TRANSITION_ROOM_SIZE_X room that AllocateNewRoom creates for
    ''' these branches.
    ''' </summary>
    Private Sub GenerateTransistionRoom(ByRef sector As GTSector, ByRef room As GTRoom)
        Dim doorWeapon As WEAPON_TYPE
        Dim t As GTTile
        ' Resets DoNotReplace along the two rows that the next two MakeLine calls draw over.
        For Each tl In sector.GetTiles(room.X + 5, room.Y + 4, room.X + room.SizeX - 4, room.Y + 4)
            tl.DoNotReplace = False
        Next
        For Each tl In sector.GetTiles(room.X + 5, room.Y + room.SizeY - 4, room.X + room.SizeX - 4, room.Y + room.SizeY - 4)
            tl.DoNotReplace = False
        Next

        sector.MakeLine(sector.PlatformTile, room.X + 5, room.Y + 4, room.SizeX - 9, 3, False, False, False, Nothing, Nothing, False)
        sector.MakeLine(sector.PlatformTile, room.X + 5, room.Y + room.SizeY - 4, room.SizeX - 9, 3, False, False, False, Nothing, Nothing, False)
        ' The second door is only handled when the first call returns True; aligned or same-wall
        ' cases cover both doors in one call.
        If MakeDoorBlock(room, room.RoomDoors(0), room.RoomDoors(1)) = True Then
            MakeDoorBlock(room, room.RoomDoors(1), room.RoomDoors(0))
        End If

        sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, room.Y + room.SizeY - 3, 2, room.SizeY - 8, False, False, Nothing, False, False)
        sector.MakePlatforms(sector.PlatformTile, room, room.X + room.SizeX - 4, room.Y + room.SizeY - 3, 2, room.SizeY - 8, False, False, Nothing, False, False)

        ' Items that map to a weapon (other than dash) get a solid block in the middle with a
        ' vertical door of that weapon type. Movement and suit items fall to the layouts below.
        doorWeapon = GTAbility.GetWeaponFromItem(room.TransitionRoomItem, True)
        If doorWeapon <> WEAPON_TYPE.NONE And doorWeapon <> WEAPON_TYPE.DASH Then

            sector.MakeRectangle(sector.PlatformTile, CInt(room.X + room.SizeX / 2 - 2), room.Y + 5, 4, room.SizeY - 15, True, False)

            sector.MakeLine(New GTTile(TILE_TEMPLATE.VERTICAL_DOOR, doorWeapon), CInt(room.X + room.SizeX / 2), room.Y + room.SizeY - 9, 5, GTSector.DRAW_DIRECTION.DOWN, True, False, False, Nothing, Nothing, False)
        Else
            Select Case room.TransitionRoomItem
                Case ITEM_TYPE.BIG_DOUBLE_JUMP
                    ' Double jump and mega jump draw the same spikes, except that the centre spike
                    ' column is 6 tiles for double jump and 8 for mega jump.
                    sector.MakeLine(sector.SpikedTile, room.X + 5, room.Y + 5, room.SizeX - 9, 3, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, Math.Floor(room.X + room.SizeX / 2), room.Y + room.SizeY - 5, 6, GTSector.DRAW_DIRECTION.UP, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, room.X + 8, room.Y + 5, 5, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, room.X + room.SizeX - 9, room.Y + 5, 5, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                Case ITEM_TYPE.BIG_MEGA_JUMP
                    sector.MakeLine(sector.SpikedTile, room.X + 5, room.Y + 5, room.SizeX - 9, 3, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, Math.Floor(room.X + room.SizeX / 2), room.Y + room.SizeY - 5, 8, GTSector.DRAW_DIRECTION.UP, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, room.X + 8, room.Y + 5, 5, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, room.X + room.SizeX - 9, room.Y + 5, 5, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                ' Swim suit: a water pool along the floor, spiked walls and ceiling, then a large
                ' water-filled block with a spiked column inside it.
                Case ITEM_TYPE.BIG_SWIM_SUIT
                    t = New GTTile(TILE_TEMPLATE.LIQUID, WEAPON_TYPE.NONE)
                    sector.MakePool(sector.PlatformTile, sector.PlatformTile, t, room.X + 6, room.Y + room.SizeY - 7, room.SizeX - 12, 3, 2, False, True)

                    sector.MakeLine(sector.SpikedTile, room.X + 9, room.Y + 5, room.SizeY - 11, 1, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, room.X + room.SizeX - 9, room.Y + 5, room.SizeY - 11, 1, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.SpikedTile, room.X + 10, room.Y + 5, room.SizeX - 19, 3, False, False, False, Nothing, Nothing, False)
                    sector.MakeRectangle(t, room.X + 10, room.Y + 5, room.SizeX - 20, room.SizeY - 12, True, True)
                    sector.MakeRectangle(sector.SpikedTile, room.X + 12, room.Y + 9, 1, room.SizeY - 14, True, False)
                Case ITEM_TYPE.BIG_LAVA_SUIT
                    Dim lt As New GTTile(TILE_TEMPLATE.LAVA, WEAPON_TYPE.NONE)

                    ' Lava suit: a lava pool with fixed stepping tiles, platform walls, a large
                    ' lava block and a small platform stack at X + 11 to X + 12.
                    sector.MakePool(sector.PlatformTile, sector.PlatformTile, lt, room.X + 6, room.Y + room.SizeY - 9, room.SizeX - 12, 5, 4, False, True)
                    sector.GetTile(room.X + 7, room.Y + room.SizeY - 6).SetTile(sector.PlatformTile)
                    sector.GetTile(room.X + 18, room.Y + room.SizeY - 6).SetTile(sector.PlatformTile)

                    sector.MakeLine(sector.PlatformTile, room.X + 9, room.Y + 5, room.SizeY - 11, 1, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.PlatformTile, room.X + room.SizeX - 9, room.Y + 5, room.SizeY - 11, 1, False, False, False, Nothing, Nothing, False)

                    sector.GetTile(room.X + 10, room.Y + room.SizeY - 9).SetTile(sector.PlatformTile)
                    sector.GetTile(room.X + room.SizeX - 10, room.Y + room.SizeY - 9).SetTile(sector.PlatformTile)
                    sector.MakeRectangle(lt, room.X + 10, room.Y + 6, room.SizeX - 20, room.SizeY - 12, True, True)
                    sector.MakeRectangle(sector.PlatformTile, room.X + 11, room.Y + room.SizeY - 6, 2, 1, True, False)
                    sector.GetTile(room.X + 12, room.Y + room.SizeY - 7).SetTile(sector.PlatformTile)
                    sector.GetTile(room.X + 12, room.Y + room.SizeY - 8).SetTile(sector.PlatformTile)
                ' Rollerball: a 3-wide platform block in the centre, SizeY - 11 tall, starting 5
                ' tiles below the top.
                Case ITEM_TYPE.BIG_ROLLERBALL
                    sector.MakeRectangle(sector.PlatformTile, room.X + 12, room.Y + 5, 3, room.SizeY - 11, True, False)

                Case ITEM_TYPE.BIG_ROLLERBALL_JUMP
                    ' Rollerball jump: a 6-wide block with a 2x2 air pocket carved out and a
                    ' 3-tile platform step below it.
                    Dim at As New GTTile(TILE_TEMPLATE.AIR, WEAPON_TYPE.NONE)
                    sector.MakeRectangle(sector.PlatformTile, room.X + 10, room.Y + 5, 6, room.SizeY - 11, True, False)
                    sector.MakeRectangle(at, room.X + 12, room.Y + room.SizeY - 8, 2, 2, True, False)
                    sector.MakeLine(sector.PlatformTile, room.X + 13, room.Y + room.SizeY - 7, 3, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                Case ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK
                    ' Grappling hook: spikes along the floor, long platform walls near each side,
                    ' and a 5-tile post hanging from the ceiling.
                    sector.MakeLine(sector.SpikedTile, room.X + 5, room.Y + room.SizeY - 5, room.SizeX - 9, 3, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.PlatformTile, room.X + 7, room.Y + 7, room.SizeY - 11, 1, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.PlatformTile, room.X + room.SizeX - 7, room.Y + 7, room.SizeY - 11, 1, False, False, False, Nothing, Nothing, False)
                    sector.MakeLine(sector.PlatformTile, room.X + 13, room.Y + 5, 5, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
            End Select
        End If

        PrepareRoomEnemies(room, False)
    End Sub

    ''' <summary>
    ''' Draws a room's interior layout. RANDOM picks one of the ten ROOM_TYPE values by rejection
    ''' sampling, and some layouts recurse into DOOR_PLATFORMS for their door platforms. If the room
    ''' is flooded, every air tile is turned into its liquid first. secondaryLiquid picks water or
    ''' lava for pools.
    ''' </summary>
    Private Sub FillRoomType(ByRef sector As GTSector, ByRef room As GTRoom, Optional ByVal type As ROOM_TYPE = ROOM_TYPE.RANDOM)
        Dim PlayZ As GTTile

        If type = ROOM_TYPE.RANDOM Then
            Dim itemsDoor As Boolean = False

            ' itemsDoor is True when a bottom door leads to a transition room; LARGE_POOL is then
            ' ruled out.
            For Each rd In room.RoomDoors
                If rd.DoorDir = GTSector.DRAW_DIRECTION.DOWN And rd.ToRoom.TransitionRoomItem <> ITEM_TYPE.NONE Then
                    itemsDoor = True
                    Exit For
                End If
            Next

' Rejection loop: types that fail a check jump back here. FULL_PLATFORMS, PLATFORM_VERTS,
' POOL_PIT, PLATFORMS_POOLS, TUNNELS and HILLY are never rejected, so the loop always ends.
tryAgain:
            ' Rand.Next(1, 11) yields 1 through 10, matching ROOM_TYPES.
            type = Rand.Next(1, 11)
            ' LARGE_POOL needs the swim suit to be required and no bottom door into a transition
            ' room.
            If type = ROOM_TYPE.LARGE_POOL And (room.ItemsRequired.Contains(ITEM_TYPE.BIG_SWIM_SUIT) = False Or itemsDoor = True) Then GoTo tryAgain
            ' DOOR_PLATFORMS is only drawn at random for rooms whose BossItemReward is already
            ' set.
            If type = ROOM_TYPE.DOOR_PLATFORMS And room.BossItemReward = ITEM_TYPE.NONE Then GoTo tryAgain
            If type = ROOM_TYPE.PLATFORM_SPIKES And room Is StartingRoom Then GoTo tryAgain
            ' VERTICAL_TOWERS is allowed only if the room requires the grappling hook or mega
            ' jump, or is flooded.
            If type = ROOM_TYPE.VERTICAL_TOWERS And room.ItemsRequired.Contains(ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK) = False And room.ItemsRequired.Contains(ITEM_TYPE.BIG_MEGA_JUMP) = False And room.IsSubmerged = LIQUID_SUBMERGE.NONE Then GoTo tryAgain
            ' LARGE_POOL is also rejected in flooded rooms and when a bottom door opens into a
            ' room already generated.
            If type = ROOM_TYPE.LARGE_POOL Then
                If room.IsSubmerged = LIQUID_SUBMERGE.NONE Then
                    For Each rd In room.RoomDoors
                        If rd.DoorDir = GTSector.DRAW_DIRECTION.DOWN And rd.ToRoom.Generated = True Then
                            'Leave this room open if it has an open door on the bottom
                            GoTo tryAgain
                        End If
                    Next
                Else
                    GoTo tryAgain
                End If
            End If
        End If

        Dim secondaryLiquid As GTTile
        ' Lava is used once the room is past the midpoint of the progression. For example, with 10
        ' items, Ceiling(5) = 5, so RoomMaxItemIndex 6 (a requirement at index 4) already gives
        ' lava. A lava-suit requirement also gives lava.
        If room.ItemsRequired.Contains(ITEM_TYPE.BIG_LAVA_SUIT) Or RoomMaxItemIndex(room) > Math.Ceiling(ListOfItemsUsed.Count / 2) Then
            secondaryLiquid = New GTTile(TILE_TEMPLATE.LAVA, WEAPON_TYPE.NONE)
        Else
            secondaryLiquid = New GTTile(TILE_TEMPLATE.LIQUID, WEAPON_TYPE.NONE)
        End If

        ' A flooded room uses its liquid as the fill (PlayZ) and for every pool, overriding the
        ' choice above.
        Select Case room.IsSubmerged
            Case LIQUID_SUBMERGE.NONE
                PlayZ = New GTTile(TILE_TEMPLATE.AIR, WEAPON_TYPE.NONE)
            Case LIQUID_SUBMERGE.LAVA
                PlayZ = New GTTile(TILE_TEMPLATE.LAVA, WEAPON_TYPE.NONE)
                secondaryLiquid = PlayZ
            Case LIQUID_SUBMERGE.WATER
                PlayZ = New GTTile(TILE_TEMPLATE.LIQUID, WEAPON_TYPE.NONE)
                secondaryLiquid = PlayZ
        End Select

        ' Floods every air tile in the interior. DoNotReplace is cleared around SetTile so
        ' protected door openings also fill, then the flag is restored.
        If PlayZ.Type <> TILE_TYPE.AIR Then
            For Each tl In sector.GetTiles(room.X + 1, room.Y + 1, room.X + room.SizeX - 1, room.Y + room.SizeY - 1)
                If tl.Type = TILE_TYPE.AIR Then
                    If tl.DoNotReplace = True Then
                        tl.DoNotReplace = False
                        tl.SetTile(PlayZ)
                        tl.DoNotReplace = True
                    Else
                        tl.SetTile(PlayZ)
                    End If
                End If
            Next
        End If

        Select Case type
            Case ROOM_TYPE.TUNNELS
                ' TUNNELS first solidifies the whole interior, then carves a 4x4 pocket inside
                ' each door.
                sector.MakeRectangle(sector.BasicFloor, room.X + 1, room.Y + 1, room.SizeX - 2, room.SizeY - 2, True, True)

                ' downExit ends at the lowest side-door Y, or 3 tiles above the floor if there is
                ' a bottom door. It stays at room.Y when only top doors exist.
                Dim downExit As Integer = room.Y
                For Each rmPas In room.RoomDoors
                    Select Case rmPas.DoorDir
                        Case GTSector.DRAW_DIRECTION.DOWN
                            sector.MakeRectangle(PlayZ, rmPas.X - 2, rmPas.Y - 5, 4, 4, True, False)
                            downExit = room.Y + room.SizeY - 3
                        Case GTSector.DRAW_DIRECTION.UP
                            sector.MakeRectangle(PlayZ, rmPas.X - 2, rmPas.Y + 1, 4, 4, True, False)
                        Case GTSector.DRAW_DIRECTION.LEFT
                            sector.MakeRectangle(PlayZ, rmPas.X + 1, rmPas.Y - 2, 4, 4, True, False)
                            If downExit < rmPas.Y Then downExit = rmPas.Y
                        Case GTSector.DRAW_DIRECTION.RIGHT
                            sector.MakeRectangle(PlayZ, rmPas.X - 5, rmPas.Y - 2, 4, 4, True, False)
                            If downExit < rmPas.Y Then downExit = rmPas.Y
                    End Select
                Next
                ' A 4-row corridor is cut across the room at downExit, and door platforms are
                ' drawn with SizeY temporarily shortened so they stop at the corridor. For
                ' example, room.Y 10 with a left door at Y 20 gives SizeY 13 while recursing, then
                ' the old size is restored. The restore must follow the recursive call, because
                ' later steps read room.SizeY.
                If downExit > room.Y Then
                    sector.MakeRectangle(PlayZ, room.X + 1, downExit - 2, room.SizeX - 2, 4, True, False)
                    'Clear the bottom (cut off the platforms), if there's a door that leads down
                    'Draw the platforms in for the room section, but didn't the bottom (the sides are taken care of with the normal platform calls)
                    Dim oldSizeY As Integer = room.SizeY
                    room.SizeY = (downExit + 3) - room.Y
                    FillRoomType(sector, room, ROOM_TYPE.DOOR_PLATFORMS)

                    room.SizeY = oldSizeY
                Else
                    FillRoomType(sector, room, ROOM_TYPE.DOOR_PLATFORMS)
                End If

            Case ROOM_TYPE.VERTICAL_TOWERS

                ' Spikes line the ceiling and floor rows of the tower room.
                sector.MakeLine(sector.SpikedTile, room.X + 1, room.Y + 1, room.SizeX - 1, 3, False, True, False, Nothing, Nothing, False)
                sector.MakeLine(sector.SpikedTile, room.X + 1, room.Y + room.SizeY - 1, room.SizeX - 1, 3, False, True, False, Nothing, Nothing, False)

                ' Tower lengths fall between toplow and toplow + 5. For example, SizeY 24 gives
                ' Round(6) = 6, so lengths run 6 to 11. The minimum of 3 covers small rooms.
                Dim toplow As Integer = Math.Round(room.SizeY / 2 - 6)
                If toplow < 3 Then toplow = 3
                Dim topHigh As Integer = toplow + 5

                ' Top and bottom doors get floor walls at X - 2 and X + 2 running inward. The half
                ' of the shaft on the door's side is protected so later drawing leaves it open.
                For Each rmPas In room.RoomDoors
                    If rmPas.DoorDir = GTSector.DRAW_DIRECTION.DOWN Or rmPas.DoorDir = GTSector.DRAW_DIRECTION.UP Then
                        sector.MakeLine(sector.BasicFloor, rmPas.X - 2, rmPas.Y, Rand.Next(toplow, topHigh + 1), OppositeDir(rmPas.DoorDir), False, False, False, Nothing, Nothing, False)
                        sector.MakeLine(sector.BasicFloor, rmPas.X + 2, rmPas.Y, Rand.Next(toplow, topHigh + 1), OppositeDir(rmPas.DoorDir), False, False, False, Nothing, Nothing, False)
                        Select Case rmPas.DoorDir
                            Case GTSector.DRAW_DIRECTION.DOWN
                                For Each tl In sector.GetTiles(rmPas.X - 2, CInt(room.Y + room.SizeY / 2), rmPas.X + 2, room.Y + room.SizeY)
                                    tl.DoNotReplace = True
                                Next
                            Case GTSector.DRAW_DIRECTION.UP
                                For Each tl In sector.GetTiles(rmPas.X - 2, room.Y + 1, rmPas.X + 2, CInt(room.Y + room.SizeY / 2))
                                    tl.DoNotReplace = True
                                Next
                        End Select
                    End If
                Next

                ' A tower every 5 tiles from X + 4. Each tower either hangs from the ceiling (with
                ' a 3-tile stub on the floor when the room provides an item) or rises from the
                ' floor with a 3-tile stub on the ceiling.
                For x As Integer = room.X + 4 To room.X + room.SizeX - 3 Step 5
                    Select Case Rand.Next(0, 2)
                        Case 0
                            sector.MakeLine(sector.BasicFloor, x, room.Y, Rand.Next(toplow, topHigh + 1), GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                            If room.ProvidesItem <> ITEM_TYPE.NONE Then
                                sector.MakeLine(sector.BasicFloor, x, room.Y + room.SizeY, 3, GTSector.DRAW_DIRECTION.UP, False, False, False, Nothing, Nothing, False)
                            End If
                        Case 1
                            sector.MakeLine(sector.BasicFloor, x, room.Y + room.SizeY, Rand.Next(toplow, topHigh + 1), GTSector.DRAW_DIRECTION.UP, False, False, False, Nothing, Nothing, False)
                            sector.MakeLine(sector.BasicFloor, x, room.Y, 3, GTSector.DRAW_DIRECTION.DOWN, False, False, False, Nothing, Nothing, False)
                    End Select
                Next

            Case ROOM_TYPE.LARGE_POOL

                ' highestDoor is the largest door Y plus 3, excluding bottom doors, which means
                ' the lowest such door on screen, with room.Y + 8 as the minimum. For example,
                ' room.Y 10 with doors at Y 15 and 22 gives 25. The pool fills from there to the
                ' floor.
                Dim highestDoor As Integer = room.Y + 8
                For Each d In room.RoomDoors
                    If d.Y + 3 > highestDoor And d.DoorDir <> GTSector.DRAW_DIRECTION.DOWN Then
                        highestDoor = d.Y + 3
                    End If
                Next

                ' Air tiles lose DoNotReplace so the pool can flood door pockets too.
                For Each tl In sector.GetTiles(room.X, room.Y, room.X + room.SizeX, room.Y + room.SizeY)
                    If tl.Type = TILE_TYPE.AIR Then
                        tl.DoNotReplace = False
                    End If
                Next

                Dim poolDepth As Integer = room.Y + room.SizeY - highestDoor
                If room.ItemsRequired.Contains(ITEM_TYPE.BIG_LAVA_SUIT) Then
                    sector.MakePool(sector.BasicFloor, sector.BasicFloor, New GTTile(TILE_TEMPLATE.LAVA, WEAPON_TYPE.NONE), room.X, highestDoor, room.SizeX, poolDepth, poolDepth, False, True)
                Else
                    sector.MakePool(sector.BasicFloor, sector.BasicFloor, New GTTile(TILE_TEMPLATE.LIQUID, WEAPON_TYPE.NONE), room.X, highestDoor, room.SizeX, poolDepth, poolDepth, False, True)
                End If
                ' Platforms are placed only in the air above the pool surface.
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, highestDoor - 3, room.SizeX - 6, highestDoor - 6 - room.Y, False, False, Nothing, False, False)

            Case ROOM_TYPE.POOL_PIT
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, room.Y + room.SizeY - 3, 2, room.SizeY - 7, False, False, Nothing, False, False)
                sector.MakePlatforms(sector.PlatformTile, room, room.X + room.SizeX - 4, room.Y + room.SizeY - 3, 2, room.SizeY - 7, False, False, Nothing, False, False)
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 6, room.Y + 5, room.SizeX - 11, 1, False, False, Nothing, False, False)

                Dim poolFloor As GTTile
                ' Damaging liquid (lava) gets a spiked pool floor; water gets plain floor.
                If secondaryLiquid.Flags = TILE_FLAG.DAMAGING Then
                    poolFloor = sector.SpikedTile
                Else
                    poolFloor = sector.BasicFloor
                End If
                ' A pool inset 5 tiles from the walls, below a top platform row and between two
                ' platform columns. The final argument is a coin flip.
                sector.MakePool(sector.BasicFloor, poolFloor, secondaryLiquid, room.X + 5, room.Y + 7, room.SizeX - 10, room.SizeY - 11, room.SizeY - 12, True, Rand.Next(0, 2) = 0)

            Case ROOM_TYPE.FULL_PLATFORMS
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, room.Y + room.SizeY - 3, room.SizeX - 6, room.SizeY - 7, False, False, Nothing, False, False)


            Case ROOM_TYPE.PLATFORM_SPIKES
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, room.Y + room.SizeY - 3, room.SizeX - 6, room.SizeY - 7, True, False, Nothing, False, False)

            Case ROOM_TYPE.PLATFORM_VERTS
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, room.Y + room.SizeY - 3, room.SizeX - 6, room.SizeY - 7, False, True, Nothing, False, False)

            ' Platform stacks under each top, left and right door; bottom doors get none. A side
            ' door's stack spans from 3 above the floor to 2 below the door. For example, a floor
            ' at Y 30 and a door at Y 20 gives 27 - 20 - 2 = 5.
            Case ROOM_TYPE.DOOR_PLATFORMS
                For Each rmPas In room.RoomDoors
                    Select Case rmPas.DoorDir
                        Case GTSector.DRAW_DIRECTION.UP
                            sector.MakePlatforms(sector.PlatformTile, room, rmPas.X - 2, room.Y + room.SizeY - 3, 4, room.SizeY - 7, False, False, PlayZ, True, False)
                        Case GTSector.DRAW_DIRECTION.LEFT
                            sector.MakePlatforms(sector.PlatformTile, room, rmPas.X + 1, room.Y + room.SizeY - 3, 4, (room.Y + room.SizeY - 3) - rmPas.Y - 2, False, False, PlayZ, True, False)
                        Case GTSector.DRAW_DIRECTION.RIGHT
                            sector.MakePlatforms(sector.PlatformTile, room, rmPas.X - 5, room.Y + room.SizeY - 3, 4, (room.Y + room.SizeY - 3) - rmPas.Y - 2, False, False, PlayZ, True, False)
                    End Select
                Next
            Case ROOM_TYPE.PLATFORMS_POOLS
                ' maxL and maxR are the widths of the left and right pools, and maxD and maxDR are
                ' their depths.
                Dim maxL As Integer = room.SizeX
                Dim maxR As Integer = room.SizeX
                Dim maxD As Integer = room.SizeY - 8
                Dim maxDR As Integer = room.SizeY - 8

                For Each d In room.RoomDoors
                    ' A bottom door narrows both pools so each stops 3 tiles short of the door.
                    If d.DoorDir = GTSector.DRAW_DIRECTION.DOWN Then
                        Dim ml As Integer = (d.X - 3) - room.X
                        Dim mr As Integer = (room.X + room.SizeX) - (d.X + 3)
                        If ml < maxL Then maxL = ml
                        If mr < maxR Then maxR = mr
                    End If
                    ' A left door keeps the left pool below it. If no bottom door already narrowed
                    ' the right pool, the right pool is limited to SizeX - 8 and maxL becomes 0,
                    ' which skips the left pool. The right-door branch below mirrors this.
                    If d.DoorDir = GTSector.DRAW_DIRECTION.LEFT Then
                        Dim mdy As Integer = (room.Y + room.SizeY) - (d.Y + 3)
                        If mdy < maxD Then maxD = mdy
                        If maxR > room.SizeX - 8 Then
                            maxR = room.SizeX - 8
                            maxL = 0
                        End If
                    End If
                    If d.DoorDir = GTSector.DRAW_DIRECTION.RIGHT Then
                        Dim mdy As Integer = (room.Y + room.SizeY) - (d.Y + 3)
                        If mdy < maxDR Then maxDR = mdy
                        If maxL > room.SizeX - 8 Then
                            maxL = room.SizeX - 8
                            maxR = 0
                        End If
                    End If
                Next

                ' The left pool is built only when it is at least 3 wide and 3 deep. The argument
                ' before last is True when the swim suit is not required.
                If maxD >= 3 And maxL >= 3 Then
                    sector.MakePool(sector.BasicFloor, sector.BasicFloor, secondaryLiquid, room.X, room.Y + room.SizeY - maxD, maxL, maxD, maxD - 2, room.ItemsRequired.Contains(ITEM_TYPE.BIG_SWIM_SUIT) = False, True)
                End If

                ' The right pool needs maxL below SizeX, which holds only after a door has shrunk
                ' maxL.
                If maxL < room.SizeX And maxDR >= 3 And maxR >= 3 Then
                    sector.MakePool(sector.BasicFloor, sector.BasicFloor, secondaryLiquid, room.X + room.SizeX - maxR, room.Y + room.SizeY - maxDR, maxR, maxDR, maxDR - 2, room.ItemsRequired.Contains(ITEM_TYPE.BIG_SWIM_SUIT) = False, False)
                    sector.MakePlatforms(sector.PlatformTile, room, (room.X + room.SizeX) - maxR + 2, (room.Y + room.SizeY) - maxDR - 1, maxR - 4, room.SizeY - maxDR - 4, False, False, Nothing, False, True)
                End If

                ' Platforms fill the strip between the pools and the space above the left pool.
                sector.MakePlatforms(sector.PlatformTile, room, room.X + maxL + 2, room.Y + room.SizeY - 3, room.SizeX - maxL - maxR - 3, room.SizeY - 7, False, False, Nothing, False, False)
                sector.MakePlatforms(sector.PlatformTile, room, room.X + 3, (room.Y + room.SizeY) - maxD - 1, maxL - 4, room.SizeY - maxD - 4, False, False, Nothing, False, True)

            Case ROOM_TYPE.HILLY
                ' The high bounds start at the far edge and the low bounds at the near edge. Each
                ' door tightens them to 2 tiles around itself, so sides without doors produce
                ' stairs spanning the whole wall.
                Dim polHighLeft As Integer = room.X + room.SizeX
                Dim polHighRight As Integer = room.X + room.SizeX
                Dim polLowLeft As Integer = room.X
                Dim polLowRight As Integer = room.X

                Dim polHighTop As Integer = room.Y + room.SizeY
                Dim polHighBottom As Integer = room.Y + room.SizeY
                Dim polLowTop As Integer = room.Y
                Dim polLowBottom As Integer = room.Y
                For Each d In room.RoomDoors
                    Select Case d.DoorDir
                        Case GTSector.DRAW_DIRECTION.UP
                            If d.X + 2 > polLowLeft Then polLowLeft = d.X + 2
                            If d.X - 2 < polHighLeft Then polHighLeft = d.X - 2
                        Case GTSector.DRAW_DIRECTION.DOWN
                            If d.X + 2 > polLowRight Then polLowRight = d.X + 2
                            If d.X - 2 < polHighRight Then polHighRight = d.X - 2
                        Case GTSector.DRAW_DIRECTION.LEFT
                            If d.Y + 2 > polLowTop Then polLowTop = d.Y + 2
                            If d.Y - 2 < polHighTop Then polHighTop = d.Y - 2
                        Case GTSector.DRAW_DIRECTION.RIGHT
                            If d.Y + 2 > polLowBottom Then polLowBottom = d.Y + 2
                            If d.Y - 2 < polHighBottom Then polHighBottom = d.Y - 2
                    End Select
                Next

                ' Door platforms are drawn before the four corner staircases.
                FillRoomType(sector, room, ROOM_TYPE.DOOR_PLATFORMS)

                sector.MakeStairs(sector.BasicFloor, polLowRight, room.Y + room.SizeY, room.X + room.SizeX, polLowBottom, GTSector.DRAW_DIRECTION.UP, False, False)
                sector.MakeStairs(sector.BasicFloor, room.X, polLowTop, polHighRight, room.Y + room.SizeY, GTSector.DRAW_DIRECTION.UP, False, False)
                sector.MakeStairs(sector.BasicFloor, room.X, polHighTop, polHighLeft, room.Y, GTSector.DRAW_DIRECTION.DOWN, False, False)
                sector.MakeStairs(sector.BasicFloor, polLowLeft, room.Y, room.X + room.SizeX, polHighBottom, GTSector.DRAW_DIRECTION.DOWN, False, False)

            ' Any value not handled above is redrawn through the RANDOM path.
            Case Else
                FillRoomType(sector, room, ROOM_TYPE.RANDOM) 'Shouldn't get here
        End Select

    End Sub

    ''' <summary>
    ''' An ordinary room: a random layout plus regular enemies.
    ''' </summary>
    Private Sub GenerateGeneralRoom(ByRef sector As GTSector, ByRef room As GTRoom)
        FillRoomType(sector, room)
        PrepareRoomEnemies(room, False)
    End Sub

    ''' <summary>
    ''' A non-secret item room becomes a boss arena: door platforms, boss enemies, and the item
    ''' stored as BossItemReward rather than placed now. A secret item room gets a random layout,
    ''' regular enemies and the item placed directly.
    ''' </summary>
    Sub GenerateItemRoom(ByRef sector As GTSector, ByRef room As GTRoom)

        ''Item will position itself by given x and y
        TotalItems = TotalItems + 1

        If room.IsSecret = False Then
            FillRoomType(sector, room, ROOM_TYPE.DOOR_PLATFORMS)
            PrepareRoomEnemies(room, True)
            room.BossItemReward = room.ProvidesItem
        Else
            FillRoomType(sector, room, ROOM_TYPE.RANDOM)

            PrepareRoomEnemies(room, False)

            ' The item spawns at a random pixel position at least 1.5 tiles inside the walls. For
            ' example, room.X 10 and SizeX 20 gives x from Ceiling(11.5 * TILE_SIZE) up to, but
            ' not including, Ceiling(28.5 * TILE_SIZE). MoveObjToValidSpace then moves it out of
            ' any blocked space.
            Dim itm As GTItem = GTItem.GenerateItem(sector, room.ProvidesItem, Rand.Next(Math.Ceiling((room.X + 1.5) * TILE_SIZE), Math.Ceiling((room.X + room.SizeX - 1.5) * TILE_SIZE)), Rand.Next(Math.Ceiling((room.Y + 1.5) * TILE_SIZE), Math.Ceiling((room.Y + room.SizeY - 1.5) * TILE_SIZE)))
            room.MoveObjToValidSpace(sector, itm, room.ItemsRequired.Contains(ITEM_TYPE.BIG_LAVA_SUIT), False)

        End If
    End Sub

    ''' <summary>
    ''' Adds one side of a cross-sector connection. It records a portal passage on room and builds a
    ''' door whose tile is a SECTORMOVE tile holding toSector's index and a pixel target near (toX,
    ''' toY). GenerateRoom calls it twice, once from each room. toSector must already be in
    ''' AllSectors, or IndexOf returns -1.
    ''' </summary>
    Sub MakePortal(ByRef room As GTRoom, ByRef toSector As GTSector, ByRef toRoom As GTRoom, ByVal toX As Integer, ByVal toY As Integer, ByVal mount As GTSector.DRAW_DIRECTION, ByVal doorX As Integer, ByVal doorY As Integer)
        Dim sector As GTSector = SectorForRoom(room)

        Dim pt As New GTTile(TILE_TEMPLATE.SECTORMOVE, WEAPON_TYPE.NONE)
        pt.SectorChangeIndex = AllSectors.IndexOf(toSector)
        room.RoomDoors.Add(New GTRoomPassage(doorX, doorY, toRoom, mount, True, False, pt.SectorChangeIndex))
        ' mount is the wall the door sits on. The teleport target is offset from the destination
        ' door by the player size or by 1.5 to 2.5 tiles, depending on the side.
        Select Case mount
            Case GTSector.DRAW_DIRECTION.UP
                pt.TeleportX = toX * TILE_SIZE
                pt.TeleportY = ((toY + 1) * TILE_SIZE) - PLAYER_SIZE
                ' A top door is placed one tile into the room, with floor tiles flanking it and a
                ' NORMAL_SHOT-breakable platform 4 tiles below it. That platform lies outside the
                ' protected loop range, so it gets DoNotReplace explicitly.
                sector.MakeDoor(doorX, doorY + 1, True, 3, WEAPON_TYPE.NONE, pt, False)
                sector.GetTile(doorX - 2, doorY + 1).SetTile(sector.BasicFloor)
                sector.GetTile(doorX + 2, doorY + 1).SetTile(sector.BasicFloor)
                sector.GetTile(doorX - 2, doorY + 1).DoNotReplace = True
                sector.GetTile(doorX + 2, doorY + 1).DoNotReplace = True
                Dim localTile As GTTile = sector.GetTile(doorX, doorY + 4)
                localTile.SetTile(sector.PlatformTile)
                localTile.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.NORMAL_SHOT)
                localTile.Destruction = WEAPON_TYPE.NORMAL_SHOT
                localTile.DoNotReplace = True
                For Each tl In sector.GetTiles(doorX - 1, doorY + 1, doorX + 1, doorY + 3)
                    tl.DoNotReplace = True
                Next

            Case GTSector.DRAW_DIRECTION.DOWN
                pt.TeleportX = toX * TILE_SIZE
                pt.TeleportY = (toY * TILE_SIZE) + PLAYER_SIZE
                ' Mirror of the top case: the breakable platform sits 3 tiles above the door,
                ' inside the protected range covered by the loop.
                sector.MakeDoor(doorX, doorY - 1, True, 3, WEAPON_TYPE.NONE, pt, False)
                sector.GetTile(doorX - 2, doorY - 1).SetTile(sector.BasicFloor)
                sector.GetTile(doorX + 2, doorY - 1).SetTile(sector.BasicFloor)
                sector.GetTile(doorX - 2, doorY - 1).DoNotReplace = True
                sector.GetTile(doorX + 2, doorY - 1).DoNotReplace = True
                Dim localTile As GTTile = sector.GetTile(doorX, doorY - 3)
                localTile.SetTile(sector.PlatformTile)
                localTile.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.NORMAL_SHOT)
                localTile.Destruction = WEAPON_TYPE.NORMAL_SHOT
                For Each tl In sector.GetTiles(doorX - 1, doorY - 3, doorX + 1, doorY - 1)
                    tl.DoNotReplace = True
                Next

            Case GTSector.DRAW_DIRECTION.LEFT
                ' Side doors sit one tile in from the wall. A breakable floor tile sits two tiles
                ' in, at doorY + 2. The protected block covers both columns from doorY - 1 to
                ' doorY + 2.
                pt.TeleportX = (toX - 1.5) * TILE_SIZE
                pt.TeleportY = toY * TILE_SIZE
                sector.MakeDoor(doorX + 1, doorY, False, 3, WEAPON_TYPE.NONE, pt, False)
                sector.GetTile(doorX + 1, doorY - 2).SetTile(sector.BasicFloor)
                sector.GetTile(doorX + 1, doorY + 2).SetTile(sector.BasicFloor)
                sector.GetTile(doorX + 2, doorY + 2).SetTile(sector.BasicFloor)
                sector.GetTile(doorX + 2, doorY + 2).Destruction = WEAPON_TYPE.NORMAL_SHOT
                sector.GetTile(doorX + 2, doorY + 2).Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.NORMAL_SHOT)
                sector.GetTile(doorX + 1, doorY - 2).DoNotReplace = True
                sector.GetTile(doorX + 1, doorY + 2).DoNotReplace = True
                sector.GetTile(doorX + 2, doorY + 2).DoNotReplace = True
                For Each tl In sector.GetTiles(doorX + 1, doorY - 1, doorX + 2, doorY + 2)
                    tl.DoNotReplace = True
                Next
            Case GTSector.DRAW_DIRECTION.RIGHT
                pt.TeleportX = (toX + 2.5) * TILE_SIZE
                pt.TeleportY = toY * TILE_SIZE
                sector.MakeDoor(doorX - 1, doorY, False, 3, WEAPON_TYPE.NONE, pt, False)
                sector.GetTile(doorX - 1, doorY - 2).SetTile(sector.BasicFloor)
                sector.GetTile(doorX - 1, doorY + 2).SetTile(sector.BasicFloor)
                sector.GetTile(doorX - 2, doorY + 2).SetTile(sector.BasicFloor)
                sector.GetTile(doorX - 2, doorY + 2).Destruction = WEAPON_TYPE.NORMAL_SHOT
                sector.GetTile(doorX - 2, doorY + 2).Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.NORMAL_SHOT)
                sector.GetTile(doorX - 1, doorY + 2).DoNotReplace = True
                sector.GetTile(doorX - 1, doorY - 2).DoNotReplace = True
                sector.GetTile(doorX - 2, doorY + 2).DoNotReplace = True
                For Each tl In sector.GetTiles(doorX - 2, doorY - 1, doorX - 1, doorY + 2)
                    tl.DoNotReplace = True
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Digs a room, links branchRooms new neighbours to it, then builds its interior. It returns
    ''' the room allocated on the last branch after the first (so the second branch when there are
    ''' two), or Nothing when there is only one branch.
    ''' </summary>
    Private Function GenerateRoom(ByRef room As GTRoom, ByVal branchRooms As Integer, ByVal item_room As ITEM_TYPE, ByVal nextIsItemRoom As Boolean, ByVal revealMap As Boolean) As GTRoom
        Dim x As Integer
        Dim y As Integer
        Dim loc As Boolean
        TotalRooms = TotalRooms + 1
        Dim oSector As GTSector = SectorForRoom(room)
        Dim secretBranch As GTRoom = Nothing
        Dim secretSector As Boolean
        Dim useBridge As Boolean

        ' Only a plain, non-secret room with at most one branch can gain an extra secret branch.
        ' It gets one on a coin flip, or always when a health pack is due, and half of those
        ' connect by bridge.
        If branchRooms <= 1 And room.IsSecret = False And room.TransitionRoomItem = ITEM_TYPE.NONE And CanPlaceSecret = True Then
            secretSector = Rand.Next(0, 2) = 0 Or NeedHealthPack = 0
            If secretSector = True Then
                branchRooms = branchRooms + 1
                useBridge = Rand.Next(0, 2) = 0
            End If
        End If

        oSector.MakeRectangle(oSector.BasicFloor, room.X, room.Y, room.SizeX, room.SizeY, False, True)

        ' If the tile just beyond an existing door is liquid (other than a sector-change tile),
        ' this room is flooded with lava (damaging) or water. A child of a flooded room therefore
        ' inherits its liquid.
        For Each rmPas As GTRoomPassage In room.RoomDoors
            If rmPas.IsPortal = True Then Continue For
            Dim newTile As GTTile

            Select Case rmPas.DoorDir
                Case GTSector.DRAW_DIRECTION.DOWN
                    newTile = oSector.GetTile(rmPas.X, rmPas.Y + 1)
                Case GTSector.DRAW_DIRECTION.UP
                    newTile = oSector.GetTile(rmPas.X, rmPas.Y - 1)
                Case GTSector.DRAW_DIRECTION.LEFT
                    newTile = oSector.GetTile(rmPas.X - 1, rmPas.Y)
                Case GTSector.DRAW_DIRECTION.RIGHT
                    newTile = oSector.GetTile(rmPas.X + 1, rmPas.Y)
            End Select

            If newTile.Type = TILE_TYPE.LIQUID And newTile.Flags <> TILE_FLAG.SECTOR_CHANGING Then
                If newTile.Flags = TILE_FLAG.DAMAGING Then
                    room.IsSubmerged = LIQUID_SUBMERGE.LAVA
                Else
                    room.IsSubmerged = LIQUID_SUBMERGE.WATER
                End If
            End If

        Next

        ' locatt counts allocation failures for this branch. Once it reaches 0, AllocateNewRoom is
        ' told to force the room into a new sector.
        For n As Integer = 1 To branchRooms
            Dim locatt As Integer = MAX_ROOM_ALLOCATE_ATTEMPTS
GenerateNewDoor:
            loc = True
            ' The door spot is on the room's edge, centred when that side is 16 tiles or less.
            ' Integer assignment rounds to even: room.X 10 with SizeX 15 gives 17.5, which becomes
            ' 18. Otherwise the spot is random, DOOR_EDGES_BUFFER from the corners.
            Dim dir As Integer = Rand.Next(0, 4)
            Select Case dir
                Case GTSector.DRAW_DIRECTION.UP
                    If 16 >= room.SizeX Then
                        x = room.X + room.SizeX / 2
                    Else
                        x = Rand.Next(room.X + DOOR_EDGES_BUFFER, room.X + room.SizeX - DOOR_EDGES_BUFFER)
                    End If
                    y = room.Y
                    ' A spot is rejected if any tile within 3 tiles is destructible or
                    ' sector-changing, which keeps new doors away from existing doors and portals.
                    For Each tl In oSector.GetTiles(x - 3, y, x + 3, y + 1)
                        If tl.Destruction <> WEAPON_TYPE.NONE Or tl.Flags = TILE_FLAG.SECTOR_CHANGING Then
                            loc = False
                        End If
                    Next
                Case GTSector.DRAW_DIRECTION.DOWN
                    If 16 >= room.SizeX Then
                        x = room.X + room.SizeX / 2
                    Else
                        x = Rand.Next(room.X + DOOR_EDGES_BUFFER, room.X + room.SizeX - DOOR_EDGES_BUFFER)
                    End If
                    y = room.Y + room.SizeY
                    For Each tl In oSector.GetTiles(x - 3, y - 1, x + 3, y)
                        If tl.Destruction <> WEAPON_TYPE.NONE Or tl.Flags = TILE_FLAG.SECTOR_CHANGING Then
                            loc = False
                        End If
                    Next
                Case GTSector.DRAW_DIRECTION.LEFT
                    x = room.X
                    If 16 >= room.SizeY Then
                        y = room.Y + room.SizeY / 2
                    Else
                        y = Rand.Next(room.Y + DOOR_EDGES_BUFFER, room.Y + room.SizeY - DOOR_EDGES_BUFFER)
                    End If
                    For Each tl In oSector.GetTiles(x, y - 3, x + 1, y + 3)
                        If tl.Destruction <> WEAPON_TYPE.NONE Or tl.Flags = TILE_FLAG.SECTOR_CHANGING Then
                            loc = False
                        End If
                    Next
                Case GTSector.DRAW_DIRECTION.RIGHT
                    x = room.X + room.SizeX
                    If 16 >= room.SizeY Then
                        y = room.Y + room.SizeY / 2
                    Else
                        y = Rand.Next(room.Y + DOOR_EDGES_BUFFER, room.Y + room.SizeY - DOOR_EDGES_BUFFER)
                    End If
                    For Each tl In oSector.GetTiles(x - 1, y - 3, x, y + 3)
                        If tl.Destruction <> WEAPON_TYPE.NONE Or tl.Flags = TILE_FLAG.SECTOR_CHANGING Then
                            loc = False
                        End If
                    Next
            End Select
            If loc = True Then

                Dim nr As GTRoom
                ' Rooms before an item room, and the secret branch, use minimum size. The second
                ' branch uses transition size and is forced into a portal when this room is
                ' flooded. Other branches get random sizes.
                If nextIsItemRoom Or secretSector = True Then
                    nr = AllocateNewRoom(room, oSector, x, y, dir, locatt = 0, MIN_ROOM_SIZE_X, MIN_ROOM_SIZE_Y, False)
                    If nr IsNot Nothing Then
                        ' Only the first successfully allocated branch becomes secret.
                        nr.IsSecret = secretSector
                        secretSector = False
                    End If
                ElseIf n = 2 Then
                    nr = AllocateNewRoom(room, oSector, x, y, dir, locatt = 0, TRANSITION_ROOM_SIZE_X, TRANSITION_ROOM_SIZE_Y, room.IsSubmerged <> LIQUID_SUBMERGE.NONE)
                Else
                    nr = AllocateNewRoom(room, oSector, x, y, dir, locatt = 0, -1, -1, False)
                End If
                ' A failed allocation uses up an attempt and draws a new door spot. A rejected
                ' spot (at the Else below) retries without using one.
                If nr Is Nothing Then
                    locatt = locatt - 1
                    GoTo GenerateNewDoor
                End If

                Dim nSector As GTSector = SectorForRoom(nr)
                If n > 1 Then
                    secretBranch = nr
                End If
                If oSector Is nSector Then
                    Dim straightFloor As GTTile = Nothing
                    ' A bridge connection passes BasicFloor to MakeDoor and leaves the new room
                    ' unrevealed. Otherwise the room is revealed when revealMap is set.
                    If useBridge = True Then
                        straightFloor = nSector.BasicFloor
                    Else
                        If revealMap = True Then
                            nr.Explored = EXPLORED_TYPE.REVEALED
                        End If
                    End If
                    Dim pheight As Integer = 3
                    Dim yOffset As Integer = 0
                    ' A horizontal link into a rollerball room uses a 1-tile door, raised 1 if the
                    ' rollerball jump is also required and lowered 1 otherwise. The GoTo only
                    ' leaves the Select.
                    If useBridge = False And nr.ItemsRequired.Contains(ITEM_TYPE.BIG_ROLLERBALL) And (dir = GTSector.DRAW_DIRECTION.LEFT Or dir = GTSector.DRAW_DIRECTION.RIGHT) Then
                        pheight = 1
                        Dim hasJump = nr.ItemsRequired.Contains(ITEM_TYPE.BIG_ROLLERBALL_JUMP)
                        Select Case hasJump
                            Case True
                                yOffset = -1
                                GoTo yOffsetEnd
                            Case Else
                                yOffset = 1
                        End Select
                    End If
yOffsetEnd:
                    ' One door in three needs the new room's GetPossibleWeapon; the rest open with
                    ' NORMAL_SHOT. A bridge built while a health pack is due always uses
                    ' NORMAL_SHOT.
                    If Rand.Next(0, 3) = 0 And Not (useBridge = True And NeedHealthPack = 0) Then
                        nSector.MakeDoor(nr.EntranceX, nr.EntranceY + yOffset, dir = GTSector.DRAW_DIRECTION.UP Or dir = GTSector.DRAW_DIRECTION.DOWN, pheight, nr.GetPossibleWeapon(), straightFloor, True)
                    Else
                        nSector.MakeDoor(nr.EntranceX, nr.EntranceY + yOffset, dir = GTSector.DRAW_DIRECTION.UP Or dir = GTSector.DRAW_DIRECTION.DOWN, pheight, WEAPON_TYPE.NORMAL_SHOT, straightFloor, True)
                    End If


                    ' Both rooms record the passage at the same entrance tile, each with its own
                    ' wall direction.
                    room.RoomDoors.Add(New GTRoomPassage(nr.EntranceX, nr.EntranceY, nr, dir, False, useBridge, -1))
                    nr.RoomDoors.Add(New GTRoomPassage(nr.EntranceX, nr.EntranceY, room, OppositeDir(dir), False, useBridge, -1))

                    ' Vertical links get a breakable platform 3 tiles below the entrance.
                    If (dir = GTSector.DRAW_DIRECTION.UP Or dir = GTSector.DRAW_DIRECTION.DOWN) Then
                        Dim dt As GTTile = nSector.GetTile(nr.EntranceX, nr.EntranceY + 3)
                        dt.SetTile(nSector.PlatformTile)
                        dt.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.NORMAL_SHOT)
                        dt.Destruction = WEAPON_TYPE.NORMAL_SHOT
                        dt.DoNotReplace = True

                        ' Dropping down into a room that requires the swim suit floods it with
                        ' water, or lava if the lava suit is also required. The second branch is
                        ' excluded.
                        If dir = GTSector.DRAW_DIRECTION.DOWN And nr.ItemsRequired.Contains(ITEM_TYPE.BIG_SWIM_SUIT) And (n <> 2 Or secretSector = True) Then
                            If nr.ItemsRequired.Contains(ITEM_TYPE.BIG_LAVA_SUIT) = False Then
                                nr.IsSubmerged = LIQUID_SUBMERGE.WATER
                            ElseIf nr.ItemsRequired.Contains(ITEM_TYPE.BIG_LAVA_SUIT) = True Then
                                nr.IsSubmerged = LIQUID_SUBMERGE.LAVA
                            End If
                        End If

                    ElseIf useBridge = False Then
                        nSector.MakeLine(nSector.BasicFloor, nr.EntranceX - 1, nr.EntranceY + 2, 3, 3, False, True, True, Nothing, Nothing, False)
                    End If
                    ' Cleared so only the first connection made in this call can be a bridge.
                    useBridge = False

                    For Each tl In nSector.GetTiles(nr.EntranceX - 1, nr.EntranceY - 1, nr.EntranceX + 1, nr.EntranceY + 2)
                        tl.DoNotReplace = True
                    Next

                Else

                    ' Rooms in different sectors are joined by a pair of portals, each pointing at
                    ' the other room's entrance.
                    MakePortal(room, nSector, nr, nr.EntranceX, nr.EntranceY, dir, x, y)
                    MakePortal(nr, oSector, room, x, y, OppositeDir(dir), nr.EntranceX, nr.EntranceY)

                    If revealMap = True Then
                        nr.Explored = EXPLORED_TYPE.REVEALED
                    End If
                End If

            Else
                GoTo GenerateNewDoor
            End If
        Next
        ' The interior is built only after every branch door exists, because the layouts read
        ' room.RoomDoors.
        If room.TransitionRoomItem <> ITEM_TYPE.NONE Then
            GenerateTransistionRoom(oSector, room)
        ElseIf item_room <> ITEM_TYPE.NONE Then
            room.ProvidesItem = item_room
            GenerateItemRoom(oSector, room)
        Else
            GenerateGeneralRoom(oSector, room)
        End If

        room.PreparePortalLabel()
        ' Marks the room as built so GetRooms(False) no longer returns it.
        room.Generated = True
        Return secretBranch
    End Function

    Sub New(ByVal nme As String)
        Name = nme
        TeleportSectorIndex = -1
    End Sub

    ''' <summary>
    ''' Creates a room whose edge contains (startX, startY) on the snapDirection side. The room
    ''' inherits its parent's requirements plus the parent's transition item. Random sizes and
    ''' offsets are retried until the room collides with no room in the sector, up to
    ''' MAX_ROOM_ALLOCATE_ATTEMPTS. After that the result is Nothing, or a room in a brand-new
    ''' sector when forceAllocate is True.
    ''' </summary>
    Private Function AllocateNewRoom(ByRef sourceRoom As GTRoom, ByRef sector As GTSector, ByVal startX As Integer, ByVal startY As Integer, ByVal snapDirection As GTSector.DRAW_DIRECTION, ByVal forceAllocate As Boolean, Optional ByVal forceRoomSizeX As Integer = -1, Optional ByVal forceRoomSizeY As Integer = -1, Optional ByVal forcePortal As Boolean = False) As GTRoom
        Dim result As New GTRoom
        'SIZE OF ROOM MUST BE SMALLER THAN SECTOR SIZE! 
        If sourceRoom IsNot Nothing Then
            result.RoomsFromStart = sourceRoom.RoomsFromStart + 1
        Else
            result.RoomsFromStart = 0
        End If
        result.EntranceX = startX
        result.EntranceY = startY
        If sourceRoom IsNot Nothing Then
            ' Requirements accumulate down the tree, so every descendant of a transition room
            ' requires its item.
            If sourceRoom.TransitionRoomItem <> ITEM_TYPE.NONE Then
                result.ItemsRequired.Add(sourceRoom.TransitionRoomItem)
            End If

            For Each rqItem In sourceRoom.ItemsRequired
                If result.ItemsRequired.Contains(rqItem) = False Then
                    result.ItemsRequired.Add(rqItem)
                End If
            Next
        End If

        Dim failed As Boolean
        Dim failCount As Integer = 0
        Do
            failed = False
            ' Forced sizes are used only when both meet the minimums; the default -1 always gives
            ' random sizes.
            If forceRoomSizeX < MIN_ROOM_SIZE_X Or forceRoomSizeY < MIN_ROOM_SIZE_Y Then
                ' With Rand.Next's exclusive upper bound, random rooms are up to 32 wide and 25
                ' tall.
                result.SizeX = Rand.Next(MIN_ROOM_SIZE_X, 33)
                result.SizeY = Rand.Next(MIN_ROOM_SIZE_Y, 26)
            Else
                result.SizeX = forceRoomSizeX
                result.SizeY = forceRoomSizeY
            End If

            ' The new room is placed so the door spot lies on its matching edge: a DOWN snap puts
            ' its top at startY, an UP snap puts its bottom there, and left and right work the
            ' same way horizontally.
            Select Case snapDirection
                Case GTSector.DRAW_DIRECTION.DOWN
                    If 16 >= result.SizeX Then
                        result.X = startX - (result.SizeX / 2)
                    Else
                        result.X = startX - Rand.Next(DOOR_EDGES_BUFFER, result.SizeX - DOOR_EDGES_BUFFER)
                    End If
                    result.Y = startY
                Case GTSector.DRAW_DIRECTION.UP
                    If 16 >= result.SizeX Then
                        result.X = startX - (result.SizeX / 2)
                    Else
                        result.X = startX - Rand.Next(DOOR_EDGES_BUFFER, result.SizeX - DOOR_EDGES_BUFFER)
                    End If
                    result.Y = startY - result.SizeY
                Case GTSector.DRAW_DIRECTION.LEFT
                    result.X = startX - result.SizeX
                    If 16 >= result.SizeY Then
                        result.Y = startY - (result.SizeY / 2)
                    Else
                        result.Y = startY - Rand.Next(DOOR_EDGES_BUFFER, result.SizeY - DOOR_EDGES_BUFFER)
                    End If
                Case GTSector.DRAW_DIRECTION.RIGHT
                    result.X = startX
                    If 16 >= result.SizeY Then
                        result.Y = startY - (result.SizeY / 2)
                    Else
                        result.Y = startY - Rand.Next(DOOR_EDGES_BUFFER, result.SizeY - DOOR_EDGES_BUFFER)
                    End If
            End Select

            ' forcePortal skips collision testing. Setting failCount to the limit and
            ' forceAllocate to True sends it straight to the new-sector branch below.
            If forcePortal = True Then
                failCount = MAX_ROOM_ALLOCATE_ATTEMPTS
                forceAllocate = True
                Exit Do
            Else
                For Each rm In sector.AllRooms
                    If rm.CollidesWith(result) = True Then
                        failed = True
                        Exit For
                    End If
                Next
            End If

            failCount = failCount + 1
        Loop Until failCount >= MAX_ROOM_ALLOCATE_ATTEMPTS Or failed = False

        If failCount >= MAX_ROOM_ALLOCATE_ATTEMPTS Then
            If forceAllocate = False Then
                Return Nothing
            Else
                ' The new sector is added before recursing so AllSectors.IndexOf finds it when
                ' MakePortal runs. The sector starts empty, so the recursive attempt cannot
                ' collide, and it picks a random entrance at x 38 to 111 and y 30 to 119.
                Dim newSector As New GTSector
                Me.AllSectors.Add(newSector)
                Return AllocateNewRoom(sourceRoom, newSector, Rand.Next(38, 112), Rand.Next(30, 120), snapDirection, True, forceRoomSizeX, forceRoomSizeY, False)
            End If
        End If

        'set rooms final values
        sector.AllRooms.Add(result)

        Return result
    End Function


    ''' <summary>
    ''' Rank used for enemy strength and lava: 1 with no requirements, otherwise 2 plus the highest
    ''' ListOfItemsUsed index among the requirements and transition item. For example, with
    ''' ListOfItemsUsed [A, B, C], a room requiring A and C gives 4. The start item's -1 index adds
    ''' nothing, so a room requiring only it gives 2.
    ''' </summary>
    Function RoomMaxItemIndex(ByRef room As GTRoom) As Integer
        If room.ItemsRequired.Count = 0 And room.TransitionRoomItem = ITEM_TYPE.NONE Then Return 1
        Dim val As Integer = 0
        If room.TransitionRoomItem <> ITEM_TYPE.NONE Then
            val = ListOfItemsUsed.IndexOf(room.TransitionRoomItem)
        End If
        For Each r In room.ItemsRequired
            If ListOfItemsUsed.IndexOf(r) > val Then val = ListOfItemsUsed.IndexOf(r)
        Next
        Return 2 + val
    End Function

    ''' <summary>
    ''' Decides whether a pending room may be expanded after currentItem, the last item room built.
    ''' Secret rooms are always ready. Rooms with no requirements besides the start item are always
    ''' ready. Any other room needs currentItem ranked at least as high as its highest requirement.
    ''' </summary>
    Private Function ReadyForRoom(ByVal currentItem As ITEM_TYPE, ByRef room As GTRoom) As Boolean
        If room.IsSecret = True Then Return True

        Dim ir As Integer = room.ItemsRequired.Count
        ' Discounts the start item, which every room inherits from StartingRoom.
        If StartItem <> ITEM_TYPE.NONE Then
            ir = ir - 1
        End If
        If ir = 0 And room.TransitionRoomItem = ITEM_TYPE.NONE Then
            Return True
        ElseIf currentItem = ITEM_TYPE.NONE Then
            Return False
        End If

        Dim rv As Integer = 0
        If room.TransitionRoomItem <> ITEM_TYPE.NONE Then
            rv = ListOfItemsUsed.IndexOf(room.TransitionRoomItem)
        End If
        For Each r In room.ItemsRequired
            If r = StartItem Then
                Continue For
            End If
            If ListOfItemsUsed.IndexOf(r) > rv Then rv = ListOfItemsUsed.IndexOf(r)
        Next

        ' For example, with ListOfItemsUsed [A, B, C], a room requiring B (index 1) is ready once
        ' the last item is B or C, but not while it is A.
        If ListOfItemsUsed.IndexOf(currentItem) >= rv Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Five utility items are always acceptable as secret rewards. Any other item must be in the
    ''' progression and rank below the room's highest requirement. For example, a room requiring the
    ''' item at index 2 has RoomMaxItemIndex 4, so items at indexes 0 to 2 pass, while a room with
    ''' no requirements accepts none of them.
    ''' </summary>
    Private Function IsSecretValid(ByVal item As ITEM_TYPE, ByRef offRoom As GTRoom) As Boolean
        Select Case item
            Case ITEM_TYPE.BIG_HEALTH_PACK, ITEM_TYPE.BIG_CHARGE_SHOT, ITEM_TYPE.BIG_SHIELDS, ITEM_TYPE.BIG_TELEPORTER, ITEM_TYPE.BIG_WEAP_DASH
                Return True
        End Select
        Return ListOfItemsUsed.IndexOf(item) > -1 And RoomMaxItemIndex(offRoom) - 1 > ListOfItemsUsed.IndexOf(item)
    End Function

    ''' <summary>
    ''' Builds a world from scratch. It orders the items, places the start room, and then repeatedly
    ''' expands pending rooms: secret rooms first, then RoomsToItem path rooms (one of them a
    ''' two-branch fork whose second branch becomes a transition room), then the next item room.
    ''' Afterwards it saves the world and spawns the player. The caller's list is emptied.
    ''' </summary>
    Shared Function GenerateWorld(ByVal nme As String, ByRef unsorteditems As List(Of ITEM_TYPE), ByVal RoomsPerItem As Integer, ByVal revealMap As Boolean, ByVal _startItem As ITEM_TYPE) As GTWorld
        LoadingStatus(True, "Generating World...")
        Dim result As New GTWorld(nme)

        result.RoomsToItem = RoomsPerItem
        result.StartItem = _startItem
        ' The start item is removed from the list before sorting, so it never gets an item room.
        unsorteditems.Remove(result.StartItem)
        Dim sortedItems As List(Of ITEM_TYPE) = result.GetSortedItemList(unsorteditems)
        For Each sortedItem In sortedItems
            result.ItemsLeftToGenerate.Add(sortedItem)
            result.ListOfItemsUsed.Add(sortedItem)
        Next

        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_CHARGE_SHOT)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_SHIELDS)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_TELEPORTER)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_DASH)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_MISSILE)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_GRENADE)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_BOMB)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_SUPER_BOMB)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_SUPER_GRENADE)
        result.SecretItemsToPlace.Add(ITEM_TYPE.BIG_WEAP_SUPER_MISSILE)
        ' Starts at 1 so the first item room brings it to 0, making the next secret room a health
        ' pack.
        result.NeedHealthPack = 1
        'create first sector
        result.AllSectors.Add(New GTSector)

        ' forceAllocate is True, so the start room is always created; its top edge sits at y = 0
        ' under (75, 0).
        result.StartingRoom = result.AllocateNewRoom(Nothing, result.AllSectors(0), 75, 0, GTSector.DRAW_DIRECTION.DOWN, True, MIN_ROOM_SIZE_X, MIN_ROOM_SIZE_Y, False)


        If result.StartItem <> ITEM_TYPE.NONE Then
            result.StartingRoom.ItemsRequired.Add(result.StartItem)
        End If

        Dim roomsLeft As Integer = result.RoomsToItem

        ' One transition room is made per item except the last. For example, 5 items start
        ' itemsCount at 4, so ListOfItemsUsed(5 - 4 - 1) is index 0, then indexes 1 to 3 follow.
        ' The generator, which is last, never gates a room.
        Dim itemsCount As Integer = result.ItemsLeftToGenerate.Count - 1
        ' The fork happens when the countdown reaches this value, unless a random draw triggers it
        ' earlier. It is set to -1 once used so only the random draw remains.
        Dim roomBranches As Integer = Rand.Next(1, roomsLeft + 1) 'item room that needs more than one room
        Dim lastItem As ITEM_TYPE = ITEM_TYPE.NONE
        Dim thisRoom As GTRoom
        Dim item As ITEM_TYPE
        Dim r As Integer

' Loops until every allocated room is generated. Every room built jumps back here, because the
' room list it read is stale.
StartOver:
        While True
            Dim allRooms As List(Of GTRoom) = result.GetRooms(False)
            If allRooms.Count = 0 Then Exit While
            ' Pending secret rooms are built before anything else, each as a dead end carrying an
            ' item.
            For Each rm In allRooms
                If rm.IsSecret = True Then
PickSecretItem:
                    If result.NeedHealthPack = 0 Then
                        item = ITEM_TYPE.BIG_HEALTH_PACK
                        result.NeedHealthPack = HEALTH_PACK_EVERY_X_ITEMS
                    Else
                        r = Rand.Next(0, result.SecretItemsToPlace.Count)
                        item = result.SecretItemsToPlace(r)
                        If item = ITEM_TYPE.BIG_SHIELDS Or item = ITEM_TYPE.BIG_CHARGE_SHOT Or item = ITEM_TYPE.BIG_TELEPORTER Or item = ITEM_TYPE.BIG_WEAP_DASH Then
                            result.SecretItemsToPlace.Remove(item)
                        End If
                    End If

                    ' Redraws until IsSecretValid accepts the reward for this room.
                    If result.IsSecretValid(item, rm) = False Then GoTo PickSecretItem

                    result.GenerateRoom(rm, 0, item, False, revealMap)
                    GoTo StartOver
                End If

            Next


            ' Takes the first ready room in sector and room order.
            For Each rm In allRooms
                If result.ReadyForRoom(lastItem, rm) = True Then
                    thisRoom = rm
                    GoTo RoomChosen
                End If
            Next
RoomChosen:
            ' Secrets are allowed off this room only when a health pack is due or some pooled
            ' reward would be valid there.
            result.CanPlaceSecret = False
            If result.NeedHealthPack = 0 Then
                result.CanPlaceSecret = True
            Else
                For Each tp In result.SecretItemsToPlace
                    If result.IsSecretValid(tp, thisRoom) = True Then
                        result.CanPlaceSecret = True
                        Exit For
                    End If
                Next
            End If
            If roomsLeft > 0 Then
                ' Transition rooms get one onward branch and do not count down roomsLeft.
                If thisRoom.TransitionRoomItem = ITEM_TYPE.NONE Then
                    If itemsCount > 0 Then
                        ' The fork's second branch gets the next transition item while still
                        ' pending, so GenerateRoom later builds it as a gate, and its descendants
                        ' inherit that item as a requirement.
                        If (roomsLeft = roomBranches Or Rand.Next(0, roomsLeft + 1) = 0) Then
                            'this is where we generate the next item (this item will also have more than one room)
                            Dim nRoom As GTRoom = result.GenerateRoom(thisRoom, 2, ITEM_TYPE.NONE, False, revealMap)
                            nRoom.TransitionRoomItem = result.ListOfItemsUsed(result.ListOfItemsUsed.Count - itemsCount - 1)
                            itemsCount = itemsCount - 1
                            roomBranches = -1
                        Else
                            'this is where we generate a normal room
                            result.GenerateRoom(thisRoom, 1, ITEM_TYPE.NONE, roomsLeft = 1 And itemsCount <> 0, revealMap)
                            roomsLeft = roomsLeft - 1
                        End If
                    Else
                        result.GenerateRoom(thisRoom, 1, ITEM_TYPE.NONE, roomsLeft = 1, revealMap)
                        roomsLeft = roomsLeft - 1
                    End If
                Else
                    result.GenerateRoom(thisRoom, 1, ITEM_TYPE.NONE, False, revealMap)
                End If
            Else
                ' With the countdown at 0, the next queued item becomes a dead-end item room.
                ' lastItem is set first, so rooms gated by it become ready on the next pass.
                If roomsLeft = 0 Then
                    lastItem = result.ItemsLeftToGenerate(0)
                    result.GenerateRoom(thisRoom, 0, result.ItemsLeftToGenerate(0), False, revealMap)
                    result.ItemsLeftToGenerate.RemoveAt(0)
                    result.NeedHealthPack = result.NeedHealthPack - 1
                    ' The countdown restarts for the next item, or becomes -1 once the queue is
                    ' empty.
                    If result.ItemsLeftToGenerate.Count > 0 Then
                        roomsLeft = result.RoomsToItem
                        roomBranches = Rand.Next(1, roomsLeft + 1)
                    Else
                        roomsLeft = -1
                    End If
                End If
            End If
        End While

        'save world
        Dim initp As GTActor = result.CreatePlayer(result.StartingRoom)

        LoadingStatus(True, "Saving World...")
        GentrieveGame.GameSaver.SaveWorld(result)
        LoadingStatus(False, "")


        ' The player is inserted into sector 0 only after SaveWorld has run.
        initp.InsertInto(result.AllSectors(0))
        GentrieveGame.PlayerActor = initp

        ' The start item, kept out of every room, is given straight to the player.
        If result.StartItem <> ITEM_TYPE.NONE Then
            initp.PickupItem(result.StartItem, True)
        End If

        Return result
    End Function

End Class
