Imports XNA = Microsoft.Xna.Framework

Public Class GTTile
    'This class contains all data involved in the Gentrieve Tile System (GTTile System)
    Public Name As String 'Name of the tile
    Public TileImage As XNA.Graphics.Texture2D 'Current image used by the tile
    Public Type As TILE_TYPE 'Determines whether its liquid, solid, or air. Liquid tiles act like water/lava/acid.
    Public Destruction As WEAPON_TYPE 'Determines how a tile is destroyed
    Public Visible As Boolean 'If true, the tile is drawn; otherwise the tile is just as it can't be found.
    Public Flags As TILE_FLAG 'Enables special options to the tile
    Public MyX As Integer 'This coord is relative to the sector grid
    Public MyY As Integer 'This coord is relative to the sector grid
    Private LinkedDestroy As New List(Of GTTile) 'When a tile is hit, all linked tiles change as well
    ''' <summary>
    ''' 0 draws the tile fully, and 1 hides it.
    ''' </summary>
    Public Fade As Single = 0
    Private FadeChange As Single
    Public ImageGroup As String
    Public TeleportX As Double 'location to teleport a player
    Public TeleportY As Double 'location to teleport a player
    Public SectorChangeIndex As Integer
    Public Tint As XNA.Graphics.Color
    Public DoNotReplace As Boolean 'Never replace this tile.. used in temporary changes to a level
    Public WasDestroyed As Boolean 'Set when the tile has been destroyed
    Public DrawFlipped As Boolean
    Private CurrentFrame As Integer
    ''' <summary>
    ''' Updates left before an opened tile tries to close. 0 means closed.
    ''' </summary>
    Public TemporaryDestroyCnt As Integer
    Public HasAnimation As Boolean = True
    Public Sub SaveTile(ByRef file As IO.StreamWriter)
        ' Tint is stored as four separate byte lines, A, R, G and B.
        file.WriteLine(Name) : file.WriteLine(CInt(Type)) : file.WriteLine(CInt(Destruction)) : file.WriteLine(Visible) : file.WriteLine(Flags) : file.WriteLine(ImageGroup) 'tiles are saved with their information
        file.WriteLine(TeleportX) : file.WriteLine(TeleportY) : file.WriteLine(SectorChangeIndex) : file.WriteLine(Tint.A) : file.WriteLine(Tint.R) : file.WriteLine(Tint.G) : file.WriteLine(Tint.B) : file.WriteLine(DoNotReplace)
        file.WriteLine(WasDestroyed) : file.WriteLine(DrawFlipped)
    End Sub
    ''' <summary>
    ''' Reads the 16 lines in the exact order SaveTile writes them; any change to one method must be
    ''' made to the other. Links, coordinates, fade and the open countdown are not stored.
    ''' </summary>
    Public Sub LoadTile(ByRef file As IO.StreamReader)
        Name = file.ReadLine() : Type = file.ReadLine() : Destruction = file.ReadLine() : Visible = file.ReadLine() : Flags = file.ReadLine() : ImageGroup = file.ReadLine() 'tiles are loaded with their information
        TeleportX = file.ReadLine() : TeleportY = file.ReadLine() : SectorChangeIndex = file.ReadLine() : Tint.A = file.ReadLine() : Tint.R = file.ReadLine() : Tint.G = file.ReadLine() : Tint.B = file.ReadLine() : DoNotReplace = file.ReadLine()
        WasDestroyed = file.ReadLine() : DrawFlipped = file.ReadLine()
    End Sub
    Public Sub PrepareTile(ByRef sector As GTSector, ByVal xx As Integer, ByVal yy As Integer)
        MyX = xx : MyY = yy 'set this coord
        ' A breakable tile must block until it is opened.
        If Me.Destruction <> WEAPON_TYPE.NONE Then Type = TILE_TYPE.SOLID 'If the tile has a destruction; then force the tile to be solid
        Dim dirx, diry As Integer 'Check all adj. tiles
        Dim otherTile As GTTile 'temp storage var
        Dim xxx, yyy As Integer 'temp storage vars
        For i = 0 To 3 'Check 4 directions (UP, DOWN, LEFT, RIGHT instead of setting x/y to adjust's x/y, this offsets xx,yy by the direction)
            Select Case i
                Case 0 : dirx = 1 : diry = 0 'right
                Case 1 : dirx = -1 : diry = 0 'left
                Case 2 : dirx = 0 : diry = 1 'down
                Case 3 : dirx = 0 : diry = -1 'up
            End Select
            xxx = MyX : yyy = MyY
            Do 'we need to keep checking adjacent tiles
                xxx += dirx : yyy += diry 'offset cords by dir
                ' Coordinates 0 to 150 inclusive count as inside the sector.
                If xxx < 0 Or yyy < 0 Or xxx > SECTOR_SIZE_TILES Or yyy > SECTOR_SIZE_TILES Then Exit Do 'make sure coord is in sector
                otherTile = sector.GetTile(xxx, yyy) 'get tile
                ' The scan only follows a straight, unbroken run from this tile. The first tile
                ' with another name or destruction ends that direction.
                If otherTile.Name = Name And otherTile.Destruction = Destruction And Destruction <> WEAPON_TYPE.NONE Then otherTile.LinkTo(Me) Else Exit Do 'if the 2 tiles share the same data, then link the tiles, otherwise exit the loop
            Loop 'continue checking adjustment
        Next
    End Sub
    Public Sub New(ByVal template As TILE_TEMPLATE, Optional destroyedBy As WEAPON_TYPE = WEAPON_TYPE.NONE)
        Select Case template
            Case TILE_TEMPLATE.PORTAL
                Name = "Portal" : ImageGroup = "tile_portal" : Type = TILE_TYPE.AIR : Tint = XNA.Graphics.Color.White : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.GRASS2
                Name = "Grass" : ImageGroup = "anim_grass2" : Type = TILE_TYPE.AIR
                ' Next(0, 6) returns 0 to 5, picking one of the six tints.
                Select Case Rand.Next(0, 6)
                    Case 0 : Tint = XNA.Graphics.Color.DarkGreen
                    Case 1 : Tint = XNA.Graphics.Color.DarkBlue
                    Case 2 : Tint = XNA.Graphics.Color.DarkOrange
                    Case 3 : Tint = XNA.Graphics.Color.DarkRed
                    Case 4 : Tint = XNA.Graphics.Color.DarkGray
                    Case 5 : Tint = XNA.Graphics.Color.DarkViolet
                End Select
                ' -1 marks a tile not yet placed on the grid. PrepareTile sets the real
                ' coordinates.
                Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.GRASS
                Name = "Grass" : ImageGroup = "anim_grass" : Type = TILE_TYPE.AIR
                Select Case Rand.Next(0, 6)
                    Case 0 : Tint = XNA.Graphics.Color.DarkGreen
                    Case 1 : Tint = XNA.Graphics.Color.DarkBlue
                    Case 2 : Tint = XNA.Graphics.Color.DarkOrange
                    Case 3 : Tint = XNA.Graphics.Color.DarkRed
                    Case 4 : Tint = XNA.Graphics.Color.DarkGray
                    Case 5 : Tint = XNA.Graphics.Color.DarkViolet
                End Select
                Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.SECTORMOVE
                Name = "Portal" : ImageGroup = "tile_liquid" : Type = TILE_TYPE.LIQUID : Tint = XNA.Graphics.Color.White : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1 : Flags = TILE_FLAG.SECTOR_CHANGING
            Case TILE_TEMPLATE.AIR
                Name = "Air" : TileImage = Nothing : Tint = XNA.Graphics.Color.Black : Type = TILE_TYPE.AIR : Visible = False : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.SPIKES
                Name = "Spiles" : ImageGroup = "tile_spike" : Tint = XNA.Graphics.Color.White : Type = TILE_TYPE.SOLID : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1 : Flags = TILE_FLAG.DAMAGING
            Case TILE_TEMPLATE.LIQUID
                Name = "Water" : ImageGroup = "tile_liquid" : Tint = XNA.Graphics.Color.Blue : Type = TILE_TYPE.LIQUID : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.LAVA
                Name = "Lava" : ImageGroup = "tile_liquid" : Tint = XNA.Graphics.Color.Red : Type = TILE_TYPE.LIQUID : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1 : Flags = TILE_FLAG.DAMAGING
            Case TILE_TEMPLATE.HORIZONTAL_DOOR
                Name = "HDoor" : ImageGroup = "horizontaldoor" : Tint = GTSprite.GetWeaponTintColor(destroyedBy) : Type = TILE_TYPE.SOLID : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.VERTICAL_DOOR
                Name = "VDoor" : ImageGroup = "verticaldoor" : Tint = GTSprite.GetWeaponTintColor(destroyedBy) : Type = TILE_TYPE.SOLID : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
            Case TILE_TEMPLATE.GROUND
                Name = "Ground"
                Select Case Rand.Next(0, 10) 'get rand tile
                    Case 0 : ImageGroup = "tile_drywall"
                    Case 1 : ImageGroup = "tile_metal"
                    Case 2 : ImageGroup = "tile_fire"
                    Case 3 : ImageGroup = "tile_circle"
                    Case 4 : ImageGroup = "tile_granite"
                    Case 5 : ImageGroup = "tile_stone"
                    Case 6 : ImageGroup = "tile_tile"
                    Case 7 : ImageGroup = "tile_hex"
                    Case 8 : ImageGroup = "tile_cross"
                    Case 9 : ImageGroup = "tile_border"
                End Select
                Select Case Rand.Next(0, 6) 'get rand color
                    Case 0 : Tint = XNA.Graphics.Color.White
                    Case 1 : Tint = XNA.Graphics.Color.LightBlue
                    Case 2 : Tint = XNA.Graphics.Color.LightGreen
                    Case 3 : Tint = XNA.Graphics.Color.Coral
                    Case 4 : Tint = XNA.Graphics.Color.Pink
                    Case 5 : Tint = XNA.Graphics.Color.LightGoldenrodYellow
                End Select
                Type = TILE_TYPE.SOLID : Destruction = WEAPON_TYPE.NONE : MyX = -1 : MyY = -1
        End Select
        ' Every template sets Destruction to NONE, but destroyedBy replaces it here, and Visible
        ' is forced True for all templates.
        Visible = True : Destruction = destroyedBy
        ' AIR leaves ImageGroup as Nothing, which VB compares equal to "", so no image is loaded
        ' for it.
        If ImageGroup <> "" Then TileImage = GetImage(ImageGroup)
    End Sub
    Public Sub ResetTile()
        Name = "default" 'name
        TileImage = Nothing 'tile image
        Type = TILE_TYPE.AIR 'tile type
        Destruction = WEAPON_TYPE.NONE 'destruction
        Visible = True 'visibility
        Tint = XNA.Graphics.Color.White 'color
        Flags = TILE_FLAG.NONE 'flags
        LinkedDestroy.Clear() 'clear linkeddestroy
        DoNotReplace = False
        SectorChangeIndex = 0
        TeleportX = 0
        TeleportY = 0
        Fade = 0
        FadeChange = 0
    End Sub
    Public Sub New(ByVal xx As Integer, ByVal yy As Integer) 'default tile
        Call ResetTile() 'set default data
        MyX = xx : MyY = yy 'set x/y coords
    End Sub
    Public Sub SetTile(ByVal img_group As String, ByVal typ As TILE_TYPE)
        If DoNotReplace Then Exit Sub
        ImageGroup = img_group
        TileImage = GetImage(ImageGroup)
        Type = typ
    End Sub
    Public Sub UpdateAnimation()
        If HasAnimation = False Then Exit Sub
        If Me Is GentrieveGame.LoadedWorld.PortalTile Then
            If GentrieveGame.GameTicks Mod 6 = 0 Then
                CurrentFrame += 1
                TileImage = GetImage(ImageGroup, CurrentFrame, HasAnimation)
            End If
        Else
            ' Tiles other than the portal advance on a 1-in-8 chance per draw, so they do not
            ' animate in step. The portal advances every 6 ticks.
            If Rand.Next(0, 8) = 0 Then
                CurrentFrame += 1
                TileImage = GetImage(ImageGroup, CurrentFrame, HasAnimation)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False and changes nothing when this tile is marked DoNotReplace. Fade, countdown and
    ''' WasDestroyed are not copied.
    ''' </summary>
    Public Function SetTile(ByRef otherTile As GTTile) As Boolean
        If DoNotReplace Then Return False
        Call SetTile(otherTile.ImageGroup, otherTile.Type) 'set image/type
        Tint = otherTile.Tint 'get col info
        DrawFlipped = otherTile.DrawFlipped
        Name = otherTile.Name 'get name info
        SectorChangeIndex = otherTile.SectorChangeIndex 'get XTRA INFO
        TeleportX = otherTile.TeleportX : TeleportY = otherTile.TeleportY 'get XTRA INFO
        Destruction = otherTile.Destruction 'get destruction properties
        Flags = otherTile.Flags 'get flags
        Visible = otherTile.Visible 'get visibility properties
        LinkedDestroy.Clear() 'clear linkeddestroy
        ' The links are copied into this tile's own list, so clearing one tile's list later does
        ' not empty the other's.
        For Each tmp In otherTile.LinkedDestroy 'get linkeddestroy
            LinkedDestroy.Add(tmp)
        Next
        Return True
    End Function
    Public Sub UpdateDestruction(Optional ByVal forceClose As Boolean = False)
        'update destruction
        If TemporaryDestroyCnt > 0 Then 'if the tile is supposed to be destroyed for a period of time, wait until its done destroyed
            TemporaryDestroyCnt -= 1 'decrem temporrary break
            ' forceClose only takes effect while the countdown is still running. It skips the
            ' actor check.
            If TemporaryDestroyCnt <= 0 Or forceClose Then 'if the tile is supposed to close, see if its allowed to close
                If forceClose = False Then
                    For Each act In GentrieveGame.LoadedSector.AllActors 'make sure no actor is in tile (even portions of the tile
                        ' Checks the tile's 50x50 pixel box. While any actor overlaps it the door
                        ' stays open for 68 more updates and checks again.
                        If act.CheckCollision(Me.MyX * TILE_SIZE, Me.MyY * TILE_SIZE, (Me.MyX + 1) * TILE_SIZE, (Me.MyY + 1) * TILE_SIZE) Then TemporaryDestroyCnt = 68 : Exit Sub 'actor is in here, so DONT CLOSE but wait for a little longer
                    Next
                End If
                ' At 0.075 per update, fading from open to closed takes 14 updates (1 / 0.075 =
                ' 13.3).
                FadeChange = -0.075 'otherwise, close the door
                Type = TILE_TYPE.SOLID : TemporaryDestroyCnt = 0 'close door
                ' Only doors play a sound: tiles flagged BLOCK_AI or linked to others. And binds
                ' tighter than Or, so the list checks are grouped together.
                If Flags = TILE_FLAG.BLOCK_AI Or LinkedDestroy IsNot Nothing AndAlso LinkedDestroy.Count > 0 Then PlaySound("doorclose", Me.MyX * TILE_SIZE, Me.MyY * TILE_SIZE, SOUND_VOLUME, 0.5) 'play door closing sound
            End If
        End If
        ' Liquid tiles skip the fade step because Render fixes their fade each frame.
        If Type = TILE_TYPE.LIQUID Then Exit Sub
        Fade += FadeChange 'update fading process
        If Fade > 1 Then Fade = 1 : FadeChange = 0 'limit!
        If Fade < 0 Then Fade = 0 : FadeChange = 0 'limit!
    End Sub
    Public Sub Render(ByRef SB As XNA.Graphics.SpriteBatch, ByVal X As Double, ByVal Y As Double)
        ' The Else belongs to the inner If. A missing image is loaded when a group name exists,
        ' and drawing stops when there is none.
        If TileImage Is Nothing Then If ImageGroup <> "" Then TileImage = GetImage(ImageGroup) Else Exit Sub
        ' Drops the tile from the destroyed list only once it is closed and fully faded back in.
        ' This happens here, so it only happens for tiles that get rendered.
        If TemporaryDestroyCnt = 0 And Fade = 0 Then If GentrieveGame.LoadedSector.DestroyedTiles.Contains(Me) Then GentrieveGame.LoadedSector.DestroyedTiles.Remove(Me)
        ' Fade 0.65 gives an alpha of about 89. Sector-changing liquid uses 0.5, about 127.
        If Type = TILE_TYPE.LIQUID Then Fade = LIQUID_FADE_AMOUNT : If Flags = TILE_FLAG.SECTOR_CHANGING Then Fade -= 0.15 'show sector change tiles "differently" lol
        ' A fully opened air tile borrows the image of liquid above, left or right, so an opened
        ' door inside water looks filled. Exact equality works because the fade clamp sets Fade to
        ' exactly 1.
        If Type = TILE_TYPE.AIR And Fade = 1.0 Then 'check liquid
            Dim otherTile As GTTile 'below tile
            For i As Integer = 0 To 2
                Select Case i
                    Case 0 : otherTile = GentrieveGame.LoadedSector.GetTile(MyX, MyY - 1) 'check liquid above tile
                    Case 1 : otherTile = GentrieveGame.LoadedSector.GetTile(MyX - 1, MyY) 'check liquid left of tile
                    Case 2 : otherTile = GentrieveGame.LoadedSector.GetTile(MyX + 1, MyY) 'check liquid right of tile
                End Select
                If otherTile.Type = TILE_TYPE.LIQUID And otherTile.Flags <> TILE_FLAG.SECTOR_CHANGING Then SB.Draw(otherTile.TileImage, New XNA.Rectangle(X, Y, TILE_SIZE, TILE_SIZE), otherTile.Tint) : Exit Sub
            Next i
        End If
        If Visible = False Or Fade >= 1.0 Then Exit Sub 'if not visible, exit
        UpdateAnimation() 'update the animation if its available
        ' Fade 0 draws fully opaque and Fade 0.5 about half, at alpha near 128.
        Tint.A = 255 * (1.0F - Fade) 'set fade
        If Me Is GentrieveGame.LoadedWorld.PortalTile Then
            ' The portal is always drawn half transparent and two tiles tall, starting one tile
            ' above its cell.
            Tint.A = 128
            SB.Draw(TileImage, New XNA.Rectangle(X, Y - TILE_SIZE, TILE_SIZE, 100), Tint)
        Else
            If Not DrawFlipped Then 'draw the tile
                SB.Draw(TileImage, New XNA.Rectangle(X, Y, TILE_SIZE, TILE_SIZE), Tint)
            Else
                SB.Draw(TileImage, New XNA.Rectangle(X, Y, TILE_SIZE, TILE_SIZE), Nothing, Tint, 0, Nothing, XNA.Graphics.SpriteEffects.FlipHorizontally, 0)
            End If
        End If
    End Sub
    Public Sub LinkTo(ByRef tile As GTTile)
        If tile Is Me Then Exit Sub
        If tile.LinkedDestroy Is Nothing Then tile.LinkedDestroy = New List(Of GTTile)
        If LinkedDestroy Is Nothing Then LinkedDestroy = New List(Of GTTile)
        'link this destroytile to other tile & other tile to this
        tile.LinkedDestroy.Add(Me) : Me.LinkedDestroy.Add(tile)
        ' Whichever side has no destruction takes the other's, so a run shares one weapon.
        If tile.Destruction = WEAPON_TYPE.NONE Then tile.Destruction = Me.Destruction
        If Me.Destruction = WEAPON_TYPE.NONE Then Me.Destruction = tile.Destruction
    End Sub
    Public Function TryToDestroy(ByRef byproj As GTProjectile, ByVal destroyType As WEAPON_TYPE) As Boolean
        ' Only shots aimed at everyone and fired by the player or by no owner can open tiles.
        If byproj.Target <> SHOT_TARGET.EVERYONE Then Return False
        If byproj.Owner IsNot GentrieveGame.PlayerActor And byproj.Owner IsNot Nothing Then Return False
        If Me.Destruction = WEAPON_TYPE.NONE Then Return False 'don't allow break here.
        ' A NORMAL_SHOT tile opens to any weapon except bombs and the grappling hook. Other tiles
        ' need the exact weapon.
        If Me.Destruction = destroyType Or (Me.Destruction = WEAPON_TYPE.NORMAL_SHOT And Not byproj.Type = WEAPON_TYPE.BOMB And Not byproj.Type = WEAPON_TYPE.SUPERBOMB And Not byproj.Type = WEAPON_TYPE.GRAPPLINGHOOK) Then 'If destructive...
            FadeChange = 0.075
            Me.Type = TILE_TYPE.AIR 'change the type to nothing (so its air/liquid/door (etc))
            If GentrieveGame.LoadedSector.DestroyedTiles.Contains(Me) = False Then GentrieveGame.LoadedSector.DestroyedTiles.Add(Me)
            Me.TemporaryDestroyCnt = TILE_TEMP_DESTROY_TIME 'if the player shoots this door...destroy it for 5 seconds
            ' After opening, any destruction other than these five shot types becomes NORMAL_SHOT.
            ' Such a tile can then be reopened by ordinary shots, and its tint follows the new
            ' type.
            If Destruction <> WEAPON_TYPE.ELECTRIC_SHOT And Destruction <> WEAPON_TYPE.NORMAL_SHOT And Destruction <> WEAPON_TYPE.ICE_SHOT And Destruction <> WEAPON_TYPE.FIRE_SHOT And Destruction <> WEAPON_TYPE.MUTLI_SUB_SHOT Then Destruction = WEAPON_TYPE.NORMAL_SHOT
            If Flags = TILE_FLAG.BLOCK_AI Or (LinkedDestroy IsNot Nothing AndAlso LinkedDestroy.Count > 0) Then PlaySound("dooropen", Me.MyX * TILE_SIZE, Me.MyY * TILE_SIZE, SOUND_VOLUME, 0.5) 'play door opening sound
            Me.Tint = GTSprite.GetWeaponTintColor(Me.Destruction)
            Me.WasDestroyed = True
            If LinkedDestroy IsNot Nothing Then
                For Each tmp In Me.LinkedDestroy 'and if other tiles are clones of this tile & destructive, then cause them to destruct too
                    ' Each linked tile is set to AIR before it recurses, so the SOLID check here
                    ' stops two tiles that list each other from opening each other endlessly. The
                    ' same destroyType is passed on, so a linked tile must accept that weapon too.
                    If tmp.Type = TILE_TYPE.SOLID Then tmp.TryToDestroy(byproj, destroyType) 'destroy the linked door
                Next
            End If
            Return True
        End If
        Return False
    End Function
End Class
