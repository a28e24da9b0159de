' Holds a sprite's image group, per-section state, direction and animation frame, and draws it
' with an XNA SpriteBatch relative to the game canvas offset. GetImageString builds texture names
' from FileGroup, section and state, and PrepareImage, UpdateImage and UpdateAnimation load the
' matching textures into MyImage. UpdateSize turns the requested total size into the scale factors
' Render uses. A COMPOUND sprite draws a second, bottom image under the top one; other types use
' only index 0. Textures, scales, offsets and the play tick are not serialized, so PrepareImage
' rebuilds them after loading.
Imports Microsoft.Xna
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

<Serializable()> Public Class GTSprite
    Public Type As IMAGE_TYPE
    Public IgnoreState As Boolean
    Public FileGroup As String
    ''' <summary>
    ''' ScaleX is the ratio of TotalSizeX to the texture's pixel width, set by UpdateSize. A value
    ''' of 0 makes UpdateSize recompute.
    ''' </summary>
    <NonSerialized()> Private ScaleX As Single
    <NonSerialized()> Private ScaleY As Single

    ''' <summary>
    ''' TotalSizeX is the on-screen size in pixels. Render centres the sprite on the given point
    ''' using half of it.
    ''' </summary>
    Public TotalSizeX As Single
    Public TotalSizeY As Single
    ''' <summary>
    ''' OffsetX and OffsetY give the bottom image's position relative to the top image, in texture
    ''' pixels. UpdateImage computes them for COMPOUND sprites.
    ''' </summary>
    <NonSerialized()> Public OffsetX As Integer
    <NonSerialized()> Public OffsetY As Integer

    'State Variables
    Public State(2) As IMAGE_STATE


    'Misc Variables
    <NonSerialized()> Public MyImage As List(Of Texture2D)
    ''' <summary>
    ''' Direction is indexed by IMAGE_SECTION values in UpdateDirection. Render reads index 0 for
    ''' the top image and index 1 for the bottom.
    ''' </summary>
    Public Direction(2) As SpriteEffects
    Public Tint As Color = Color.White
    Public Rotation As Double
    Public Visible As Boolean = True
    ''' <summary>
    ''' Fade is the Lerp amount from the tint toward the sector back colour: 0 shows the full tint
    ''' and 1 shows only the background.
    ''' </summary>
    Public Fade As Single = 0

    'Playback Variables
    Public PlayRate As Integer
    <NonSerialized()> Private PlayTick As Integer
    ''' <summary>
    ''' CurrentFrame holds one frame index per section, passed to Globals.GetImage. Only
    ''' UpdateAnimation advances it.
    ''' </summary>
    Private CurrentFrame(2) As Integer

#Region "Static Public"
    ''' <summary>
    ''' Colours not listed fall back to White. DASH takes the player's current tint, so its colour
    ''' follows the player.
    ''' </summary>
    Public Shared Function GetWeaponTintColor(ByVal weapon As WEAPON_TYPE) As Color
        If weapon = WEAPON_TYPE.WATER Then
            Return Color.DarkBlue
        ElseIf weapon = WEAPON_TYPE.DASH Then
            Return GentrieveGame.PlayerActor.Sprite.Tint
        ElseIf weapon = WEAPON_TYPE.NORMAL_SHOT Then
            Return Color.Yellow
        ElseIf weapon = WEAPON_TYPE.ICE_SHOT Then
            Return Color.LightBlue
        ElseIf weapon = WEAPON_TYPE.FIRE_SHOT Then
            Return Color.OrangeRed
        ElseIf weapon = WEAPON_TYPE.ELECTRIC_SHOT Then
            Return Color.Pink
        ElseIf weapon = WEAPON_TYPE.GRENADE Then
            Return Color.Green
        ElseIf weapon = WEAPON_TYPE.SUPERGRENADE Then
            Return Color.GreenYellow
        ElseIf weapon = WEAPON_TYPE.MISSILE Then
            Return Color.MediumOrchid
        ElseIf weapon = WEAPON_TYPE.SUPERMISSILE Then
            Return Color.Purple
        ElseIf weapon = WEAPON_TYPE.BOMB Then
            Return Color.SandyBrown
        ElseIf weapon = WEAPON_TYPE.SUPERBOMB Then
            Return Color.Brown
        ElseIf weapon = WEAPON_TYPE.METAL_SHRAPNEL Then
            Return Color.Gray
        ElseIf weapon = WEAPON_TYPE.LAVA Then
            Return Color.Maroon
        ElseIf weapon = WEAPON_TYPE.SMOKE Then
            Return Color.DimGray
        ElseIf weapon = WEAPON_TYPE.SHRAPNEL Then
            Return Color.Coral
        ElseIf weapon = WEAPON_TYPE.BOMB_SHRAPNEL Then
            Return Color.SandyBrown
        ElseIf weapon = WEAPON_TYPE.SUPER_BOMB_SHRAPNEL Then
            Return Color.Brown
        ElseIf weapon = WEAPON_TYPE.GRAPPLINGHOOK Then
            Return Color.SlateGray
        ElseIf weapon = WEAPON_TYPE.MUTLI_SUB_SHOT Then
            Return Color.RoyalBlue
        ElseIf weapon = WEAPON_TYPE.MULTI_SHOT Then
            Return Color.RoyalBlue
        Else
            Return Color.White
        End If
    End Function

#End Region

#Region "Public"
    ''' <summary>
    ''' Stretches the first texture into a bar Width high and as long as the distance between the
    ''' points. The bar is rotated about its top-left corner by the angle between the points. For
    ''' example, (0,0) to (30,40) gives length 50 and angle atan2(40,30) ≈ 0.93 rad. Unlike Render,
    ''' this leaves animation and Fade unchanged.
    ''' </summary>
    Public Sub RenderLine(ByRef SB As SpriteBatch, ByVal X As Double, ByVal Y As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Width As Double)
        'Return if not visible
        If Not Me.Visible Then Exit Sub

        'Render lightning line
        Dim AngleRot As Double
        Dim Distance As Double

        'Adjust for canvas offset
        X = X - GentrieveGame.CanvasOffsetX
        Y = Y - GentrieveGame.CanvasOffsetY
        X2 = X2 - GentrieveGame.CanvasOffsetX
        Y2 = Y2 - GentrieveGame.CanvasOffsetY

        'Get angle and distance between points
        AngleRot = Math.Atan2(Y2 - Y, X2 - X)
        Distance = Globals.Distance(X, Y, X2, Y2)

        'Render
        SB.Draw(Me.MyImage(0), New Rectangle(X, Y, Distance, Width), Nothing, Color.Lerp(Me.Tint, GentrieveGame.LoadedSector.BackColor, Me.Fade), AngleRot, Vector2.Zero, SpriteEffects.None, 0)
    End Sub

    ''' <summary>
    ''' Animation and fade advance before the visibility check, so they keep running while the
    ''' sprite is hidden. A forceFade of 0 or more overrides the fade countdown.
    ''' </summary>
    Public Sub Render(ByRef SB As SpriteBatch, ByVal X As Single, ByVal Y As Single, Optional ByVal frozen As Boolean = False, Optional forceFade As Double = -1)
        'Get animation only if not frozen
        If Not frozen Then UpdateAnimation()

        'Reduce fade var
        If forceFade >= 0 Then
            Me.Fade = forceFade
        ElseIf Me.Fade > 0 Then
            Me.Fade -= 0.05
            If Me.Fade <= 0 Then Me.Fade = 0
        End If
        If Visible = False Then Exit Sub

        'Adjust for canvas offset and to make 0,0 the pic center
        Dim TempX As Single = X - GentrieveGame.CanvasOffsetX - (Me.TotalSizeX / 2)
        Dim TempY As Single = Y - GentrieveGame.CanvasOffsetY - (Me.TotalSizeY / 2)

        Dim TinToUse As Color
        ' A frozen sprite swaps its tint for LightBlue but still fades toward the background.
        If frozen Then
            'Draw this sprite frozen
            TinToUse = Color.Lerp(Color.LightBlue, GentrieveGame.LoadedSector.BackColor, Me.Fade)
        Else
            'Draw this sprite with tint
            TinToUse = Color.Lerp(Me.Tint, GentrieveGame.LoadedSector.BackColor, Me.Fade)
        End If

        'Get half X and Y pos
        Dim HalfX As Double = (MyImage(0).Width / 2) * Me.ScaleX
        Dim HalfY As Double = (MyImage(0).Height / 2) * Me.ScaleY

        ' Rotation is kept in degrees; 0.0174532925 is π/180, converting it to radians for
        ' SpriteBatch.
        SB.Draw(MyImage(0), New Xna.Framework.Rectangle(CInt(TempX + HalfX), CInt(TempY + HalfY), CInt(MyImage(0).Width * Me.ScaleX), CInt(MyImage(0).Height * Me.ScaleY)), Nothing, TinToUse, Me.Rotation * 0.0174532925, New Vector2(MyImage(0).Width / 2, MyImage(0).Height / 2), Me.Direction(0), 0)
        If Me.Type = IMAGE_TYPE.COMPOUND Then
            'Get half X and Y pos
            HalfX = (MyImage(1).Width / 2) * Me.ScaleX
            HalfY = (MyImage(1).Height / 2) * Me.ScaleY

            ' The bottom image is placed by the scaled offsets, never rotated, and flipped by its
            ' own direction.
            SB.Draw(MyImage(1), New Xna.Framework.Rectangle(CInt(TempX + HalfX + Me.OffsetX * Me.ScaleX), CInt(TempY + HalfY + Me.OffsetY * Me.ScaleY), CInt(MyImage(1).Width * Me.ScaleX), CInt(MyImage(1).Height * Me.ScaleY)), Nothing, TinToUse, 0, New Vector2(MyImage(1).Width / 2, MyImage(1).Height / 2), Me.Direction(1), 0)
        End If
    End Sub

    ''' <summary>
    ''' PlayTick counts calls and the frame advances once it exceeds PlayRate, i.e. every PlayRate+1
    ''' calls. With PlayRate 3 the fourth call advances and resets the tick. New textures are loaded
    ''' here without calling UpdateSize.
    ''' </summary>
    Public Sub UpdateAnimation()
        PlayTick += 1
        'Playback
        If PlayTick > PlayRate Then
            PlayTick = 0

            CurrentFrame(0) += 1
            MyImage(0) = Globals.GetImage(GetImageString(IMAGE_SECTION.TOP), CurrentFrame(0), False)

            If Me.Type = IMAGE_TYPE.COMPOUND Then
                CurrentFrame(1) += 1
                MyImage(1) = Globals.GetImage(GetImageString(IMAGE_SECTION.BOTTOM), CurrentFrame(1), False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns early only when the size is unchanged and both scales are already positive. The zero
    ''' scales left by construction or loading therefore always force a recompute. A COMPOUND sprite
    ''' scales width against the wider image and height against both heights stacked: top 20x10 and
    ''' bottom 16x12 at 40x44 give scales 2 and 2.
    ''' </summary>
    Public Sub UpdateSize(ByVal width As Integer, ByVal height As Integer)
        If width = Me.TotalSizeX And height = Me.TotalSizeY And Me.ScaleX > 0 And Me.ScaleY > 0 Then Exit Sub

        Dim wd As Integer
        If Me.Type = IMAGE_TYPE.COMPOUND Then
            'Get the width of the widest sprite then adjust up
            wd = Me.MyImage(0).Width
            If Me.MyImage(1).Width > wd Then wd = Me.MyImage(1).Width

            'Set the total size var
            Me.ScaleX = width / wd
            Me.ScaleY = height / (Me.MyImage(0).Height + Me.MyImage(1).Height)
        Else
            'Set the total size var
            Me.ScaleX = width / Me.MyImage(0).Width
            Me.ScaleY = height / Me.MyImage(0).Height
        End If

        'Set the total sizes
        Me.TotalSizeX = width
        Me.TotalSizeY = height
    End Sub

    Public Sub UpdateDirection(ByVal dir As SpriteEffects, Optional ByVal section As IMAGE_SECTION = IMAGE_SECTION.TOP)
        'Return if no section
        If section = IMAGE_SECTION.NONE Then Exit Sub

        Me.Direction(section) = dir
    End Sub

    ''' <summary>
    ''' Two slots are created so index 1 exists even for simple sprites.
    ''' </summary>
    Public Sub PrepareImage()
        Me.MyImage = New List(Of Xna.Framework.Graphics.Texture2D)
        Me.MyImage.Add(Nothing)
        Me.MyImage.Add(Nothing)
        Me.UpdateImage()
    End Sub

    ''' <summary>
    ''' OffsetX centres the bottom image under the top one; widths 20 and 15 give 2.5, stored as 2.
    ''' OffsetY starts the bottom image one texture pixel above the top image's lower edge.
    ''' </summary>
    Public Sub UpdateImage()
        'Set current image
        Me.MyImage(0) = Globals.GetImage(GetImageString(IMAGE_SECTION.TOP), CurrentFrame(0), False)
        If Me.Type = IMAGE_TYPE.COMPOUND Then
            Me.MyImage(1) = Globals.GetImage(GetImageString(IMAGE_SECTION.BOTTOM), CurrentFrame(1), False)

            'Work out offset
            Me.OffsetX = (Me.MyImage(0).Width - Me.MyImage(1).Width) / 2
            Me.OffsetY = Me.MyImage(0).Height - 1
        Else
            Me.MyImage(1) = Nothing
        End If

        'Update the size
        Me.UpdateSize(Me.TotalSizeX, Me.TotalSizeY)
    End Sub

    ''' <summary>
    ''' Textures reload only when the state actually changes. The section's frame counter is not
    ''' reset.
    ''' </summary>
    Public Sub ChangeState(ByVal newState As IMAGE_STATE, Optional ByVal img_section As IMAGE_SECTION = IMAGE_SECTION.TOP)
        'Return if no section
        If img_section = IMAGE_SECTION.NONE Then Exit Sub

        'Update state var
        If Me.State(img_section) <> newState Then
            Me.State(img_section) = newState

            'Chage the visible image
            Me.UpdateImage()
        End If
    End Sub
#End Region

#Region "Public Var Control"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A COMPOUND sprite starts with index 0 FORWARD and index 1 STANDING. The total size starts at
    ''' 0, so the scales computed during PrepareImage are 0 until UpdateSize is called with a real
    ''' size.
    ''' </summary>
    Public Sub New(ByVal group As String, ByVal im_type As IMAGE_TYPE, Optional ByVal _ignoreState As Boolean = False)
        Me.FileGroup = group
        Me.Type = im_type

        Me.TotalSizeX = 0
        Me.TotalSizeY = 0
        Me.IgnoreState = _ignoreState

        Me.Direction(0) = Nothing
        If im_type = IMAGE_TYPE.COMPOUND Then
            Me.Direction(1) = Nothing
            Me.State(1) = IMAGE_STATE.STANDING
            Me.State(0) = IMAGE_STATE.FORWARD
        Else
            Me.State(0) = IMAGE_STATE.STANDING
        End If

        Me.PlayRate = DEFAULT_PLAYRATE
        Me.PrepareImage()
    End Sub

    ''' <summary>
    ''' With IgnoreState set, the name is just the lower-cased group. Otherwise group "Player" gives
    ''' "player_top_standing" for a COMPOUND top section in STANDING, or "player_standing" for a
    ''' non-compound sprite.
    ''' </summary>
    Public Function GetImageString(Optional ByVal Section As IMAGE_SECTION = IMAGE_SECTION.TOP) As String
        If Me.IgnoreState Then Return Me.FileGroup.ToLower

        'Assemble
        If Me.Type = IMAGE_TYPE.COMPOUND Then
            Return Me.FileGroup.ToLower & "_" & Section.ToString.ToLower & "_" & Me.State(Section).ToString.ToLower
        Else
            Return Me.FileGroup.ToLower & "_" & Me.State(Section).ToString.ToLower
        End If
    End Function
#End Region
End Class
