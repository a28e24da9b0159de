' Holds one sector of the world: a square tile grid, a tile palette and colours, and lists of the
' objects, actors, projectiles and items it contains. The level-building routines all write tiles
' through MakeLine or through GetTile(...).SetTile. Every grid read goes through GetTile, which
' clamps coordinates, so positions off the grid land on edge tiles instead of failing. Removals
' are queued in the Remove lists and applied in one pass by ExpungeObjects. Only rooms, items,
' colours and song survive serialization; the grid, palette and runtime lists are NonSerialized,
' and PrepareLists rebuilds those lists.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
<Serializable()> _
Public Class GTSector
    ''' <summary>
    ''' Step direction for MakeLine and MakeStairs: UP moves to a smaller Y, DOWN to a larger Y,
    ''' LEFT and RIGHT change X.
    ''' </summary>
    Enum DRAW_DIRECTION
        UP = 0
        DOWN = 1
        LEFT = 2
        RIGHT = 3
    End Enum
    Public AllRooms As List(Of Gentrieve.GTRoom)
    ''' <summary>
    ''' Palette tiles are templates copied into the grid with SetTile. MakeLine toggles DrawFlipped
    ''' on the grass tiles themselves, so that state carries over between draws.
    ''' </summary>
    <NonSerialized()> _
    Public BasicFloor, PlatformTile As GTTile, SpikedTile As GTTile, SectorGrassTile As GTTile, SectorGrass2Tile As GTTile
    <NonSerialized()> _
    Public BGTile, BGTile2 As GTTile
    <NonSerialized()> _
    Public CurrentRoom As GTRoom
    <NonSerialized()> _
    Public Tiles(,) As GTTile
    <NonSerialized()> _
    Public DestroyedTiles As List(Of GTTile)
    Public BackColor, RockColor As Color
    <NonSerialized()> _
    Public AllObjects As List(Of GTObject), AllProjectiles As List(Of GTProjectile), AllActors As List(Of GTActor)
    Public AllItems As List(Of GTItem)
    ''' <summary>
    ''' Pending-change lists. Objects are marked here rather than removed at once; ExpungeObjects
    ''' drains the Remove lists. None of these are serialized, so PrepareLists must recreate them
    ''' before use.
    ''' </summary>
    <NonSerialized()> _
    Public RemoveObjects As List(Of GTObject), RemoveActors As List(Of GTActor), RemoveProjectiles As List(Of GTProjectile), FrozenActors As List(Of GTActor), ProjectilesToAdd As List(Of GTProjectile), ActorsToAdd As List(Of GTActor), RemoveItems As List(Of GTItem), FrozenObjects As List(Of GTObject)
    Public SongUsed As Integer
    ''' <summary>
    ''' An empty sector: a grid of default tiles, empty lists, and its own tile palette, background,
    ''' colours and song.
    ''' </summary>
    Sub New()
        ' VB array bounds are upper indices, so the grid is (SECTOR_SIZE_TILES + 1) square, and
        ' the loops below fill every cell from 0 to SECTOR_SIZE_TILES inclusive.
        Tiles = New GTTile(SECTOR_SIZE_TILES, SECTOR_SIZE_TILES) {}
        For i As Integer = 0 To SECTOR_SIZE_TILES
            For j As Integer = 0 To SECTOR_SIZE_TILES
                Tiles(i, j) = New GTTile(i, j)
            Next
        Next
        AllRooms = New List(Of GTRoom)
        AllItems = New List(Of GTItem)
        PrepareLists()
        BasicFloor = New GTTile(TILE_TEMPLATE.GROUND)
        PlatformTile = New GTTile(TILE_TEMPLATE.GROUND)
        SpikedTile = New GTTile(TILE_TEMPLATE.SPIKES)
        SectorGrassTile = New GTTile(TILE_TEMPLATE.GRASS)
        SectorGrass2Tile = New GTTile(TILE_TEMPLATE.GRASS2)
        BGTile = New GTTile(TILE_TEMPLATE.GROUND)
        BGTile2 = New GTTile(TILE_TEMPLATE.GROUND)
        ' The background colour is a quarter of the way from black to the background tile's tint,
        ' which darkens it behind the foreground.
        BackColor = Color.Lerp(Color.Black, BGTile.Tint, 0.25)
        RockColor = BasicFloor.Tint
        SongUsed = Rand.Next(0, NORMAL_SONG_COUNT)
    End Sub
    ''' <summary>
    ''' Recreates every NonSerialized list with new empty instances, dropping anything they held.
    ''' AllRooms, AllItems, Tiles and the palette are left untouched.
    ''' </summary>
    Sub PrepareLists()
        AllObjects = New List(Of GTObject)
        AllActors = New List(Of GTActor)
        AllProjectiles = New List(Of GTProjectile)
        RemoveItems = New List(Of GTItem)
        RemoveObjects = New List(Of GTObject)
        RemoveActors = New List(Of GTActor)
        RemoveProjectiles = New List(Of GTProjectile)
        FrozenActors = New List(Of GTActor)
        FrozenObjects = New List(Of GTObject)
        ProjectilesToAdd = New List(Of GTProjectile)
        ActorsToAdd = New List(Of GTActor)
        DestroyedTiles = New List(Of GTTile)
    End Sub
    ''' <summary>
    ''' Applies queued removals to the main lists, then empties each queue. Removing during a For
    ''' Each over the main list would throw, so callers mark objects instead. An object queued twice
    ''' is simply not found the second time.
    ''' </summary>
    Sub ExpungeObjects()
        If RemoveProjectiles.Count > 0 Then
            For Each obj In RemoveProjectiles
                AllProjectiles.Remove(obj)
            Next
            RemoveProjectiles.Clear()
        End If
        If RemoveActors.Count > 0 Then
            For Each obj In RemoveActors
                AllActors.Remove(obj)
            Next
            RemoveActors.Clear()
        End If
        If RemoveObjects.Count > 0 Then
            For Each obj In RemoveObjects
                AllObjects.Remove(obj)
            Next
            RemoveObjects.Clear()
        End If
        If RemoveItems.Count > 0 Then
            For Each i In RemoveItems
                AllItems.Remove(i)
            Next
            RemoveItems.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Takes pixel coordinates and returns every tile whose cell overlaps the rectangle. Both
    ''' corners are floored, so the range is inclusive: 0 to 2*TILE_SIZE gives columns 0, 1 and 2.
    ''' Off-grid cells are clamped by GetTile, so the list can repeat edge tiles.
    ''' </summary>
    Function GetTiles(XX As Double, YY As Double, XX2 As Double, YY2 As Double) As List(Of GTTile)
        Dim lList As New List(Of GTTile)
        XX /= TILE_SIZE
        YY /= TILE_SIZE
        XX2 /= TILE_SIZE
        YY2 /= TILE_SIZE
        For X As Integer = Math.Floor(XX) To Math.Floor(XX2)
            For Y As Integer = Math.Floor(YY) To Math.Floor(YY2)
                lList.Add(GetTile(X, Y))
            Next
        Next
        Return lList
    End Function
    ''' <summary>
    ''' Takes tile coordinates, inclusive on both ends, so (0,0)-(2,1) yields six tiles.
    ''' </summary>
    Function GetTiles(XX As Integer, YY As Integer, XX2 As Integer, YY2 As Integer) As List(Of GTTile)
        Dim lList As New List(Of GTTile)
        For X = XX To XX2
            For Y = YY To YY2
                lList.Add(GetTile(X, Y))
            Next
        Next
        Return lList
    End Function
    ''' <summary>
    ''' Fills a block with staggered rows of platforms. It works upward from BottomY, one row every
    ''' thickness tiles. Each row alternates gaps and platform runs until it reaches RightEdge.
    ''' Platforms go through MakeLine with skipSolid, so existing solid tiles stay, and grass is
    ''' added above exposed tops.
    ''' </summary>
    Sub MakePlatforms(ByRef useTile As GTTile, ByRef room As GTRoom, LeftX As Integer, BottomY As Integer, Width As Integer, Height As Integer, mixSpikes As Boolean, useVerticals As Boolean, Optional ByRef nonPlatformTile As GTTile = Nothing, Optional donotreplace As Boolean = False, Optional forceSameEdges As Boolean = False)
        If Width <= 0 Or Height <= 0 Then Exit Sub
        If useTile Is Nothing Then Exit Sub
        Dim highestPlatformValue As Integer, thickness As Integer = 3
        ' Run length scales with width: Width 12 gives 4, so platforms are 1 to 3 tiles long
        ' (Random.Next excludes the upper bound), and gaps are 1 to 4 tiles.
        highestPlatformValue = Math.Floor(Width / 3)
        If highestPlatformValue < 1 Then highestPlatformValue = 1
        ' Rows are spaced further apart when the room requires the listed jump or hook items, or
        ' is submerged: 6 instead of 3. Mega jump sets 7 regardless.
        If room.ItemsRequired.Contains(ITEM_TYPE.BIG_DOUBLE_JUMP) Or room.IsSubmerged <> LIQUID_SUBMERGE.NONE Or room.ItemsRequired.Contains(ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK) Then thickness *= 2
        If room.ItemsRequired.Contains(ITEM_TYPE.BIG_MEGA_JUMP) Then thickness = 7
        Dim curX As Integer
        ' Before any platforms are drawn, the optional filler tile paints the whole inclusive
        ' region, LeftX to LeftX+Width and BottomY-Height to BottomY.
        If nonPlatformTile IsNot Nothing Then
            For Each tile In GetTiles(LeftX, BottomY - Height, LeftX + Width, BottomY)
                tile.SetTile(nonPlatformTile)
            Next
        End If
        Dim LastEdge As Integer = Rand.Next(0, 2), ThisEdge As Integer, platformSize As Integer
        For Y = BottomY To BottomY - Height Step -thickness
            curX = LeftX
            Dim RightEdge As Integer ' The highest the right edge can possibly get
            ' Each row starts with a gap of 0 or 1, alternating from row to row, so rows are
            ' offset by one tile. Width parity then chooses the right limit. For Width 12 and a
            ' starting gap of 0, the row ends before LeftX+11; with a gap of 1 it ends before
            ' LeftX+12.
            If forceSameEdges = False Then
                Select Case LastEdge
                    Case 0
                        ThisEdge = 1
                 'Determine if the right edge should be one further
                    Case 1
                        ThisEdge = 0
                End Select
                If Width Mod 2 = ThisEdge Then
                    RightEdge = LeftX + Width - 1
                Else
                    RightEdge = LeftX + Width
                End If
                LastEdge = ThisEdge
            Else
                ThisEdge = 0
                LastEdge = 0
                RightEdge = LeftX + Width
            End If
            Do
                platformSize = Rand.Next(1, highestPlatformValue)
                If platformSize > highestPlatformValue Then platformSize = highestPlatformValue
                If ThisEdge > thickness Then ThisEdge = thickness
                ' Only gaps of at least 3 get decorated. They must also be in interior rows: not
                ' the bottom row and not within thickness of the top. The gap must also lie
                ' between the side edges. Spikes fill the gap minus one tile each side. Otherwise
                ' an optional pillar thickness tall rises from the gap's second tile.
                If ThisEdge >= 3 And Y >= ((BottomY - Height) + thickness) And Y <> BottomY And curX > LeftX And curX < (LeftX + Width - ThisEdge) Then
                    If mixSpikes Then
                        ' Spiked
                        MakeLine(SpikedTile, curX + 1, Y, ThisEdge - 2, DRAW_DIRECTION.RIGHT)
                    Else
                        If useVerticals Then
                            ' Verticals
                            MakeLine(PlatformTile, curX + 1, Y, thickness, DRAW_DIRECTION.UP)
                        End If
                    End If
                End If
                curX += ThisEdge
                ' Clips the run so it stops at RightEdge. If no room is left, it places a single
                ' tile at RightEdge-1, which also ends the row because curX then reaches
                ' RightEdge.
                If curX + platformSize >= RightEdge Then platformSize = RightEdge - curX : If platformSize <= 0 Then platformSize = 1 : curX = RightEdge - 1
                MakeLine(useTile, curX, Y, platformSize, DRAW_DIRECTION.RIGHT, skipSolid:=True, donotreplace:=donotreplace, grassTile:=SectorGrassTile, grass2Tile:=SectorGrass2Tile)
                curX += platformSize
                ThisEdge = Rand.Next(1, highestPlatformValue + 1)
            Loop While curX < RightEdge
        Next
        ' When a filler tile was given, the DoNotReplace flag of the whole region is set to the
        ' passed value, which may be False and clear earlier flags.
        If Not nonPlatformTile Is Nothing Then
            For Each tile In GetTiles(LeftX, BottomY - Height, LeftX + Width, BottomY)
                tile.DoNotReplace = donotreplace
            Next
        End If
    End Sub
    ''' <summary>
    ''' Bounds are inclusive, so width 3 covers four columns. The outline version writes corners
    ''' twice, which is harmless because SetTile gets the same source both times. skipSolid leaves
    ''' SOLID tiles as they were.
    ''' </summary>
    Sub MakeRectangle(ByRef sourceTile As GTTile, tileX As Integer, tileY As Integer, width As Integer, height As Integer, Optional filled As Boolean = False, Optional skipSolid As Boolean = False)
        If filled = True Then
            For X = tileX To tileX + width
                For Y = tileY To tileY + height
                    If skipSolid = False Or GetTile(X, Y).Type <> TILE_TYPE.SOLID Then GetTile(X, Y).SetTile(sourceTile)
                Next
            Next
        Else
            For X = tileX To tileX + width
                If skipSolid = False Or GetTile(X, tileY).Type <> TILE_TYPE.SOLID Then GetTile(X, tileY).SetTile(sourceTile)
                If skipSolid = False Or GetTile(X, tileY + height).Type <> TILE_TYPE.SOLID Then GetTile(X, tileY + height).SetTile(sourceTile)
            Next
            For Y = tileY To tileY + height
                If skipSolid = False Or GetTile(tileX, Y).Type <> TILE_TYPE.SOLID Then GetTile(tileX, Y).SetTile(sourceTile)
                If skipSolid = False Or GetTile(tileX + width, Y).Type <> TILE_TYPE.SOLID Then GetTile(tileX + width, Y).SetTile(sourceTile)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Draws one column per X, each as long as the slope times the distance from the low end. DOWN
    ''' negates the slope so the branch choice follows the draw direction.
    ''' </summary>
    Sub MakeStairs(ByRef useTile As GTTile, LeftX As Integer, LeftY As Integer, RightX As Integer, RightY As Integer, drawdir As DRAW_DIRECTION, Optional skipsolid As Boolean = False, Optional donotreplace As Boolean = False)
        Dim LastY As Double, Curve As Double = (RightY - LeftY) / (RightX - LeftX)
        If drawdir = DRAW_DIRECTION.DOWN Then Curve *= -1
        Dim myWidth As Integer = (RightX - LeftX)
        ' Negative slope: columns anchored at row LeftY grow left to right. LeftX=0, RightX=4,
        ' LeftY=4, RightY=0, UP gives Curve -1 and columns 0 to 3 of lengths 1 to 4.
        If Curve < 0.0 Then
            For X = 0 To myWidth - 1
                LastY += Curve
                MakeLine(useTile, LeftX + X, LeftY, Math.Abs(Math.Ceiling(LastY)), drawdir, False, skipsolid, donotreplace)
            Next
        Else
            ' Otherwise columns anchored at row RightY shrink toward RightX. For 0 to 4 with
            ' RightY-LeftY=2, Curve 0.5 gives columns 1, 2 and 3 of lengths 2, 1 and 1. Column 4
            ' gets length 0, which MakeLine ignores.
            LastY = Curve * myWidth
            For X = myWidth - 1 To 0 Step -1
                LastY -= Curve
                MakeLine(useTile, RightX - X, RightY, Math.Abs(Math.Ceiling(LastY)), drawdir, False, skipsolid, donotreplace)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds a floor at row Y+Height and walls at X and X+Width covering rows Y+1 to Y+Height. It
    ''' fills columns X+1 to X+Width-1 with liquidDepth rows of liquid sitting just above the floor.
    ''' </summary>
    Sub MakePool(ByRef wallTile As GTTile, ByRef floorTile As GTTile, ByRef liquidTile As GTTile, X As Integer, Y As Integer, Width As Integer, Height As Integer, liquidDepth As Integer, needStairsOut As Boolean, Optional stairsToRight As Boolean = True)
        MakeLine(floorTile, X, Y + Height, Width, DRAW_DIRECTION.RIGHT)
        MakeLine(wallTile, X, Y + 1, Height, DRAW_DIRECTION.DOWN)
        MakeLine(wallTile, X + Width, Y + 1, Height, DRAW_DIRECTION.DOWN)
        MakeRectangle(liquidTile, X + 1, Y + (Height - liquidDepth), Width - 2, liquidDepth - 1, True)
        ' The exit steps are columns rising from the floor row. They start one shorter than the
        ' pool and lose two tiles per column: Height 6 gives 5, 3 and 1. Return ends the whole
        ' routine once the height reaches zero.
        If needStairsOut = True Then
            Dim lastY As Integer = Y + Height
            Height -= 1
            If stairsToRight = False Then
                For stairX = (X + 1) To (X + Width)
                    MakeLine(wallTile, stairX, lastY, Height, DRAW_DIRECTION.UP)
                    Height -= 2
                    If Height <= 0 Then Return
                Next
            ElseIf stairsToRight = True Then
                For stairX = X + Width - 1 To X Step -1
                    MakeLine(wallTile, stairX, lastY, Height, DRAW_DIRECTION.UP)
                    Height -= 2
                    If Height <= 0 Then Return
                Next
            End If
        End If
    End Sub
    Sub MakeDoor(XX As Integer, YY As Integer, horizontal As Boolean, Optional size As Integer = 3, Optional weaponType As WEAPON_TYPE = WEAPON_TYPE.NORMAL_SHOT, Optional ByRef useTile As GTTile = Nothing, Optional blockAI As Boolean = False)
        Dim myDoor As GTTile
        ' With a custom tile, the door takes that tile's appearance through SetTile. Destruction
        ' is then set separately so the weapon rule still applies.
        If useTile Is Nothing Then
            If horizontal = False Then
                myDoor = New GTTile(TILE_TEMPLATE.VERTICAL_DOOR, weaponType)
            ElseIf horizontal = True Then
                myDoor = New GTTile(TILE_TEMPLATE.HORIZONTAL_DOOR, weaponType)
            End If
        Else
            myDoor = New GTTile(TILE_TEMPLATE.HORIZONTAL_DOOR, WEAPON_TYPE.NONE)
            myDoor.SetTile(useTile)
            myDoor.Destruction = weaponType
        End If
        ' The door is centred on XX or YY: start = Ceiling(centre - size/2). Size 3 at 10 covers 9
        ' to 11, and size 4 covers 8 to 11. The call passes link True and donotreplace True, so
        ' the segments link together and later generation cannot overwrite them.
        If horizontal = True Then
            'Doors extrude from center.
            MakeLine(myDoor, Math.Ceiling(XX - (size / 2)), YY, size, DRAW_DIRECTION.RIGHT, True, , True, blockAI:=blockAI)
        Else
            MakeLine(myDoor, XX, Math.Ceiling(YY - (size / 2)), size, DRAW_DIRECTION.DOWN, True, , True, blockAI:=blockAI)
        End If
    End Sub
    ''' <summary>
    ''' Writes length tiles from (X1,Y1) one step at a time; zero or negative length does nothing.
    ''' Off-grid steps are clamped by GetTile and rewrite the edge tile.
    ''' </summary>
    Sub MakeLine(ByRef sourceTile As GTTile, X1 As Integer, Y1 As Integer, length As Integer, dir As DRAW_DIRECTION, Optional link As Boolean = False, Optional skipSolid As Boolean = False, Optional donotreplace As Boolean = False, Optional ByRef grassTile As GTTile = Nothing, Optional ByRef grass2Tile As GTTile = Nothing, Optional blockAI As Boolean = False)
        If length <= 0 Then Exit Sub
        Dim dx, dy As Integer
        Select Case dir
            Case DRAW_DIRECTION.DOWN
                dy = 1
            Case DRAW_DIRECTION.LEFT
                dx = -1
            Case DRAW_DIRECTION.RIGHT
                dx = 1
            Case DRAW_DIRECTION.UP
                dy = -1
        End Select
        For L = 1 To length
            If skipSolid = False Or GetTile(X1, Y1).Type <> TILE_TYPE.SOLID Then
                ' Grass is only added when SetTile reports a change, the tile above is AIR, and
                ' both grass tiles are given. It always goes in the row above, whatever the
                ' direction: one time in four the second variant, otherwise the first, with a coin
                ' flip on mirroring.
                If GetTile(X1, Y1).SetTile(sourceTile) And GetTile(X1, Y1 - 1).Type = TILE_TYPE.AIR And Not grassTile Is Nothing And Not grass2Tile Is Nothing Then
                    Dim ran As Integer = Rand.Next(0, 4)
                    If ran = 0 Then
                        If Rand.Next(0, 2) = 0 Then grass2Tile.DrawFlipped = Not grass2Tile.DrawFlipped
                        GetTile(X1, Y1 - 1).SetTile(grass2Tile)
                    Else
                        If Rand.Next(0, 2) = 0 Then grassTile.DrawFlipped = Not grassTile.DrawFlipped
                        GetTile(X1, Y1 - 1).SetTile(grassTile)
                    End If
                End If
                ' Assigning the flag replaces any flag the tile had.
                If blockAI Then GetTile(X1, Y1).Flags = TILE_FLAG.BLOCK_AI
                If donotreplace Then GetTile(X1, Y1).DoNotReplace = True
            End If
            X1 += dx
            Y1 += dy
        Next
        ' After the loop, X1/Y1 sit one step past the end. Walking back links each tile to the one
        ' before it, so length 3 links the third tile to the second and the second to the first.
        ' Skipped solid tiles are linked too. Linking is skipped when the last tile changes
        ' sectors.
        If link = True And GetTile(X1 - dx, Y1 - dy).Flags <> TILE_FLAG.SECTOR_CHANGING Then
            Do
                length -= 1
                If length = 0 Then Exit Do
                X1 -= dx
                Y1 -= dy
                GetTile(X1, Y1).LinkTo(GetTile(X1 - dx, Y1 - dy))
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Reports the type of the first blocking tile between two pixel points, or AIR when nothing
    ''' blocks.
    ''' </summary>
    Function LineOfSight(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, Optional MaxDistance As Double = DEFAULT_LOS_DISTANCE, Optional ignoreSpikes As Boolean = False) As TILE_TYPE
        Dim r As GTTile = GetBlockInLOS(X1, Y1, X2, Y2, MaxDistance, ignoreSpikes)
        If r Is Nothing Then Return TILE_TYPE.AIR
        Return r.Type
    End Function
    ''' <summary>
    ''' Walks pixel by pixel from (X1,Y1) toward (X2,Y2) along the longer axis. The err term decides
    ''' when to step the shorter axis, and each pixel is mapped to its tile. The first SOLID tile
    ''' stops the walk, except damaging ones when ignoreSpikes is set.
    ''' </summary>
    Function GetBlockInLOS(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, Optional MaxDistance As Double = DEFAULT_LOS_DISTANCE, Optional ignoreSpikes As Boolean = False) As GTTile
        Dim VV As Double = Globals.Distance(X1, Y1, X2, Y2)
        ' Too far: the corner tile (0,0) is returned, so LineOfSight reports that tile's type
        ' rather than AIR.
        If VV > MaxDistance Then Return GetTile(0, 0)
        Dim V2 As Vector2 = New Vector2(X1, Y1)
        Dim dx, dy As Integer
        ' The deltas are converted to Integer, so fractional pixel offsets are rounded. Only their
        ' signs and magnitudes guide the stepping.
        dx = X2 - X1
        dy = Y2 - Y1
        Dim ix As Integer = IIf(dx < 0, -1, 1)
        Dim iy As Integer = IIf(dy < 0, -1, 1)
        dx = Math.Abs(dx)
        dy = Math.Abs(dy)
        Dim treturn As GTTile = Me.GetTile(V2.X, V2.Y)
        If treturn.Type = TILE_TYPE.SOLID And (Not ignoreSpikes Or treturn.Flags <> TILE_FLAG.DAMAGING) Then
            Return treturn
        End If
        If dx > dy Then
            Dim err As Integer = 2 * dy - dx
            While V2.X <> X2
                If err >= 0 Then
                    V2.Y += iy
                    err -= dx
                End If
                V2.X += ix
                err += dy
                ' The walk moves in whole pixels from X1, so V2.X may never exactly equal a
                ' fractional X2. This distance check ends the walk once it passes the target.
                If Globals.Distance(X1, Y1, V2.X, V2.Y) > Globals.Distance(X1, Y1, X2, Y2) Then
                    Return Nothing
                End If
                treturn = Me.GetTile(V2.X, V2.Y)
                If treturn.Type = TILE_TYPE.SOLID And (Not ignoreSpikes Or treturn.Flags <> TILE_FLAG.DAMAGING) Then
                    Return treturn
                End If
            End While
        Else
            Dim err As Integer = 2 * dx - dy
            While V2.Y <> Y2
                If err >= 0 Then
                    V2.X += ix
                    err -= dy
                End If
                V2.Y += iy
                err += dx
                If Globals.Distance(X1, Y1, V2.X, V2.Y) > Globals.Distance(X1, Y1, X2, Y2) Then Return Nothing
                treturn = Me.GetTile(V2.X, V2.Y)
                If treturn.Type = TILE_TYPE.SOLID And (Not ignoreSpikes Or treturn.Flags <> TILE_FLAG.DAMAGING) Then
                    Return treturn
                End If
            End While
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Clamps each tile index into 0 to SECTOR_SIZE_TILES, so -3 reads column 0 and any index past
    ''' the edge reads the last column.
    ''' </summary>
    Function GetTile(X As Integer, Y As Integer) As GTTile
        If X < 0 Then X = 0
        If Y < 0 Then Y = 0
        If X > SECTOR_SIZE_TILES Then X = SECTOR_SIZE_TILES
        If Y > SECTOR_SIZE_TILES Then Y = SECTOR_SIZE_TILES
        Return Tiles(X, Y)
    End Function
    ''' <summary>
    ''' Pixel version: divides by TILE_SIZE, clamps, then floors, so 2.5 tiles' worth of pixels
    ''' lands in column 2.
    ''' </summary>
    Function GetTile(X As Double, Y As Double) As GTTile
        X /= TILE_SIZE
        Y /= TILE_SIZE
        If X < 0 Then X = 0
        If Y < 0 Then Y = 0
        If X > SECTOR_SIZE_TILES Then X = SECTOR_SIZE_TILES
        If Y > SECTOR_SIZE_TILES Then Y = SECTOR_SIZE_TILES
        Return Tiles(Math.Floor(X), Math.Floor(Y))
    End Function
    ''' <summary>
    ''' Draws the background with half-speed parallax. The grid is shifted by the remainder of the
    ''' halved canvas offset, so tiles scroll smoothly. For instance, if BG_TILE_SIZE were 50, an
    ''' offset of 250 gives ToMatch = 125 Mod 50 = 25. It reads the loaded sector's palette rather
    ''' than this instance's.
    ''' </summary>
    Sub RenderBackground(ByRef SB As SpriteBatch)
        If GentrieveGame.LoadedSector.BGTile Is Nothing Then
            Exit Sub
        End If
        Dim ToMatch As Double = GentrieveGame.CanvasOffsetX / 2 Mod BG_TILE_SIZE
        Dim ToMatchY As Double = GentrieveGame.CanvasOffsetY / 2 Mod BG_TILE_SIZE
        For X = 0 To 1150 Step BG_TILE_SIZE
            For Y = 0 To 950 Step BG_TILE_SIZE
                ' Roughly once per 450 by 300 pixel repeat, measured in scrolled background space,
                ' the second background tile is drawn instead of the first.
                If Math.Ceiling(X + (GentrieveGame.CanvasOffsetX / 2) - ToMatch) Mod 450 < BG_TILE_SIZE And Math.Ceiling(Y + (GentrieveGame.CanvasOffsetY / 2) - ToMatchY) Mod 300 < BG_TILE_SIZE Then
                    SB.Draw(GentrieveGame.LoadedSector.BGTile2.TileImage, New Rectangle(X - ToMatch, Y - ToMatchY, BG_TILE_SIZE, BG_TILE_SIZE), GentrieveGame.LoadedSector.BackColor)
                Else
                    SB.Draw(GentrieveGame.LoadedSector.BGTile.TileImage, New Rectangle(X - ToMatch, Y - ToMatchY, BG_TILE_SIZE, BG_TILE_SIZE), GentrieveGame.LoadedSector.BackColor)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws only the tiles near the view: from one tile before the canvas offset, 22 columns and
    ''' 18 rows. The margin covers partly visible tiles and the rounding of the division into
    ''' Integer. Indices past the grid are clamped by GetTile.
    ''' </summary>
    Sub Render(ByRef SB As SpriteBatch)
        Dim StartX As Integer = (GentrieveGame.CanvasOffsetX / TILE_SIZE) - 1
        Dim StartY As Integer = (GentrieveGame.CanvasOffsetY / TILE_SIZE) - 1
        Dim EndX As Integer = StartX + 20 + 1
        Dim EndY As Integer = StartY + 16 + 1

        If StartX < 0 Then StartX = 0
        If StartY < 0 Then StartY = 0
        If StartX > SECTOR_SIZE_TILES Then StartX = SECTOR_SIZE_TILES
        If StartY > SECTOR_SIZE_TILES Then StartY = SECTOR_SIZE_TILES

        For X = StartX To EndX
            For Y = StartY To EndY
                GetTile(X, Y).Render(SB, (X * TILE_SIZE) - GentrieveGame.CanvasOffsetX, (Y * TILE_SIZE) - GentrieveGame.CanvasOffsetY)
            Next
        Next
    End Sub
End Class
