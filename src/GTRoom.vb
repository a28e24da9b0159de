' Holds one rectangular room of a sector: its tile-space position and size, the items it needs and
' provides, its doors, exploration and boss state. Room coordinates are in tiles while object
' positions are in pixels, so the methods scale by TILE_SIZE. MoveObjToValidSpace draws random
' spots inside the rectangle and accepts one through tile checks and InRoom. CollidesWith serves
' room layout, and ActorsInRoom finds its sector through the loaded world. Fields marked
' NonSerialized are left out of serialization, including PortalLabel, which PreparePortalLabel
' builds.
Imports System.Drawing
Imports Microsoft.Xna.Framework.Graphics

<Serializable()> _
Public Class GTRoom
    <NonSerialized()> Public ItemsRequired As New List(Of ITEM_TYPE)
    Public TransitionRoomItem As ITEM_TYPE
    Public ProvidesItem As ITEM_TYPE

    Public SizeX, SizeY As Integer
    Public X, Y As Integer
    Public EntranceX, EntranceY As Integer
    Public RoomDoors As New List(Of GTRoomPassage)
    Public Explored As EXPLORED_TYPE = EXPLORED_TYPE.HIDDEN
    <NonSerialized()> Public Generated As Boolean
    Public IsSecret As Boolean
    Public IsSubmerged As LIQUID_SUBMERGE
    <NonSerialized()> Public LastVisit As Long

    Public RoomsFromStart As Integer
    Public EnemyMaxCount As Integer
    Public EnemiesUsed As New List(Of GTActor)

    Public BossItemReward As ITEM_TYPE
    Public WasBossRoom As Boolean

    <NonSerialized()> Public PortalLabel As Texture2D

#Region "Init & Basic Stuffs"
    ''' <summary>
    ''' Joins the target sector indexes of the portal doors with ", ", so portals to sectors 3 and 7
    ''' give "3, 7". With no portal door, nothing is drawn and PortalLabel keeps its current value.
    ''' </summary>
    Public Sub PreparePortalLabel()
        Dim text As String = ""

        For Each door In RoomDoors
            If door.IsPortal Then
                If text <> "" Then text += ", "
                text += door.ToSectorIndex.ToString
            End If
        Next

        If text <> "" Then WriteText(text, "Courier New", 32, FontStyle.Bold, Brushes.LimeGreen, PortalLabel)
    End Sub

    ''' <summary>
    ''' Collects the weapons that the required items map to and picks one at random, so an item
    ''' listed twice doubles that weapon's chance. With no mapped weapon it returns NORMAL_SHOT.
    ''' </summary>
    Public Function GetPossibleWeapon() As WEAPON_TYPE
        Dim possibleWeapons As New List(Of WEAPON_TYPE)
        For Each item In ItemsRequired
            Dim itemWeapon As WEAPON_TYPE = GTAbility.GetWeaponFromItem(item, True)
            If itemWeapon <> WEAPON_TYPE.NONE Then possibleWeapons.Add(itemWeapon)
        Next
        If possibleWeapons.Count = 0 Then Return WEAPON_TYPE.NORMAL_SHOT
        Return possibleWeapons(Rand.Next(0, possibleWeapons.Count))
    End Function
#End Region

    ''' <summary>
    ''' Keeps drawing random spots until one passes every check, then leaves obj at that spot.
    ''' </summary>
    Public Sub MoveObjToValidSpace(ByRef sector As GTSector, ByRef obj As GTObject, _
        Optional ByVal lavaIsSafe As Boolean = True, Optional ByVal skipAllLiquids As Boolean = False)
        Do
            ' The upper bound of Rand.Next is exclusive, so the tile column runs from X to X+SizeX
            ' inclusive. The object is centred horizontally on the tile, and its Y starts at the
            ' tile's top edge.
            obj.X = Rand.Next(X, X + SizeX + 1) * TILE_SIZE + obj.Sprite.TotalSizeX / 2
            obj.Y = Rand.Next(Y, Y + SizeY + 1) * TILE_SIZE
            ' A spot is rejected when its own tile or any of its four neighbours is flagged
            ' BLOCK_AI.
            If sector.GetTile(obj.X, obj.Y).Flags = TILE_FLAG.BLOCK_AI Then Continue Do
            If sector.GetTile(obj.X - TILE_SIZE, obj.Y).Flags = TILE_FLAG.BLOCK_AI Then Continue Do
            If sector.GetTile(obj.X + TILE_SIZE, obj.Y).Flags = TILE_FLAG.BLOCK_AI Then Continue Do
            If sector.GetTile(obj.X, obj.Y - TILE_SIZE).Flags = TILE_FLAG.BLOCK_AI Then Continue Do
            If sector.GetTile(obj.X, obj.Y + TILE_SIZE).Flags = TILE_FLAG.BLOCK_AI Then Continue Do

            ' A fixed object needs a solid, non-damaging, indestructible anchor tile. Its
            ' neighbours are tried down, left, right, up, and the object moves into the first one
            ' that is neither solid nor SECTOR_CHANGING, with the rotation set for that side.
            If obj.Movement = MOVEMENT_TYPE.FIXED Then
                'special case for fixed movement objects such as turret
                Dim baseTile As GTTile = sector.GetTile(obj.X, obj.Y)
                If baseTile.Type = TILE_TYPE.SOLID AndAlso _
                   baseTile.Flags <> TILE_FLAG.DAMAGING AndAlso _
                   baseTile.Destruction = WEAPON_TYPE.NONE Then
                    For i As Integer = 0 To 3
                        Dim tile As GTTile
                        Select Case i
                            Case 0 'down
                                tile = sector.GetTile(baseTile.MyX, baseTile.MyY + 1)
                                obj.Sprite.Rotation = 90
                            Case 1 'left
                                tile = sector.GetTile(baseTile.MyX - 1, baseTile.MyY)
                                obj.Sprite.Rotation = 180
                            Case 2 'right
                                tile = sector.GetTile(baseTile.MyX + 1, baseTile.MyY)
                                obj.Sprite.Rotation = 0
                            Case 3 'up
                                tile = sector.GetTile(baseTile.MyX, baseTile.MyY - 1)
                                obj.Sprite.Rotation = 270
                        End Select
                        If tile.Type <> TILE_TYPE.SOLID And tile.Flags <> TILE_FLAG.SECTOR_CHANGING Then
                            obj.X = tile.MyX * TILE_SIZE + obj.Sprite.TotalSizeX / 2
                            obj.Y = tile.MyY * TILE_SIZE + obj.Sprite.TotalSizeY / 2
                            ' Leaving the room with feathered edges, or overlapping another actor,
                            ' abandons this anchor and draws a new spot. An anchor with no usable
                            ' neighbour also falls through to a new draw.
                            If InRoom(obj, sector, True) = False Then
                                GoTo GiveUp
                            End If
                            For Each actor In sector.AllActors
                                If Not actor Is obj And actor.CheckCollision(obj) = True Then GoTo GiveUp
                            Next
                            GoTo Done
                        End If
                    Next
                End If

            Else
                ' Terrain overlap always rejects the spot. A damaging tile rejects it only when
                ' lavaIsSafe is False, and a liquid tile only when skipAllLiquids is True.
                If obj.CollidesWithTerrain(sector, 0, True, 0, 0) = True Then Continue Do
                If sector.GetTile(obj.X, obj.Y).Flags = TILE_FLAG.DAMAGING And lavaIsSafe = False Then Continue Do
                If sector.GetTile(obj.X, obj.Y).Type = TILE_TYPE.LIQUID _
                    And skipAllLiquids = True Then Continue Do

                Select Case obj.Movement
                    Case MOVEMENT_TYPE.PLAYER_CONTROLLED, MOVEMENT_TYPE.NORMAL_WALK, _
                         MOVEMENT_TYPE.STATIONARY, MOVEMENT_TYPE.BOUNCING
                        ' Ground-bound movement types search for a block from the object's bottom
                        ' to 100 pixels below it. If that block is solid, the object's Y is set to
                        ' the block's top edge minus half the sprite height.
                        Dim yToUse As GTTile = sector.GetBlockInLOS(obj.X, obj.GetBoundries(BOUNDRY.BOTTOM), _
                                                                    obj.X, obj.GetBoundries(BOUNDRY.BOTTOM) + 100, _
                                                                    DEFAULT_LOS_DISTANCE, TypeOf obj Is GTItem)
                        If yToUse Is Nothing = False AndAlso yToUse.Type = TILE_TYPE.SOLID Then
                            obj.Y = yToUse.MyY * TILE_SIZE - obj.Sprite.TotalSizeY / 2
                            Exit Do
                        End If
                    ' All other movement types keep the random spot as it is.
                    Case Else
                        GoTo Done
                End Select
            End If
GiveUp:
        Loop

Done:
    End Sub

    ''' <summary>
    ''' Tests a pixel point against the room rectangle, with every edge inclusive. For X=10 and
    ''' SizeX=5, XX may run from 10*TILE_SIZE to 15*TILE_SIZE. With featherEdges it runs from 11 to
    ''' 14 tiles. A room that is not in forSector.AllRooms always gives False.
    ''' </summary>
    Public Overloads Function InRoom(ByVal XX As Double, ByVal YY As Double, ByRef forSector As GTSector, Optional ByVal featherEdges As Boolean = False) As Boolean
        Dim val As Integer = 0
        If featherEdges = True Then val = 1
        If Not forSector.AllRooms.Contains(Me) Then Return False
        If XX >= (X + val) * TILE_SIZE And XX <= (X + SizeX - val) * TILE_SIZE And _
           YY >= (Y + val) * TILE_SIZE And YY <= (Y + SizeY - val) * TILE_SIZE Then
            Return True
        End If
        Return False
    End Function

    Public Overloads Function InRoom(ByRef obj As GTObject, ByRef forSector As GTSector, Optional ByVal featherEdges As Boolean = False) As Boolean
        ' Takes X and Y as the sprite centre and tests the sprite's top-left corner.
        Return InRoom(obj.X - obj.Sprite.TotalSizeX / 2, obj.Y - obj.Sprite.TotalSizeY / 2, forSector, featherEdges)
    End Function

    Public Function CollidesWith(ByRef otherRoom As GTRoom) As Boolean
        ' A room reaching outside 0..SECTOR_SIZE_TILES on either side counts as colliding, so
        ' layout rejects it.
        If X < 0 Or Y < 0 Or X + SizeX > SECTOR_SIZE_TILES Or Y + SizeY > SECTOR_SIZE_TILES Then Return True
        If otherRoom.X < 0 Or otherRoom.Y < 0 Or otherRoom.X + otherRoom.SizeX > SECTOR_SIZE_TILES Or otherRoom.Y + otherRoom.SizeY > SECTOR_SIZE_TILES Then Return True
        ' The comparisons are strict, so two rooms that only share an edge do not collide.
        If X + SizeX > otherRoom.X And X < otherRoom.X + otherRoom.SizeX And _
           Y + SizeY > otherRoom.Y And Y < otherRoom.Y + otherRoom.SizeY Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts the actors in this room's sector whose position lies inside the room, skipping
    ''' sprites with IgnoreState set. With justPlayer set, only the player actor is counted.
    ''' </summary>
    Public Function ActorsInRoom(Optional ByVal justPlayer As Boolean = False) As Integer
        Dim result As Integer = 0
        Dim forSector As GTSector = GentrieveGame.LoadedWorld.SectorForRoom(Me)
        For Each actor In forSector.AllActors
            If InRoom(actor.X, actor.Y, forSector) = True And actor.Sprite.IgnoreState = False Then
                If justPlayer = True AndAlso actor IsNot GentrieveGame.PlayerActor Then Continue For
                result += 1
            End If
        Next
        Return result
    End Function

End Class
