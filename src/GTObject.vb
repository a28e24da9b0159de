' Models the position, motion, jumping, rolling, carrying and drawing of each in-game object,
' stepped once per tick by Update. Update caps speed, moves the object, sorts its ground contact
' into standing, swimming or falling, applies bounce and friction, and resolves walls and ceiling.
' It then hands control to processControls for the player or to GTActor.processAI for other
' actors. GetBoundries, GetNearbyTiles, IsSolid and CollidesWithTerrain answer every tile question
' those steps ask. Carrying links two objects through HoldingObject and JustThrownBy, and PrevMove
' keeps the held object's old movement so Update can restore it once the throw settles.
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input

''' <summary>
''' Plain fields are saved when an instance is serialized. Fields tagged NonSerialized, such as
''' speeds, timers and throw links, come back at their type's default after deserialization, so a
''' loaded object starts at rest and holds nothing.
''' </summary>
<Serializable()> _
Public Class GTObject
    Public Name As String
    ''' <summary>
    ''' Movement picks the Update path: FIXED skips motion, FLYING skips gravity, BOUNCING reflects
    ''' speed off tiles, and PLAYER_CONTROLLED reads input through processControls.
    ''' </summary>
    Public Movement As MOVEMENT_TYPE

    'boundries
    Public X As Double
    Public Y As Double
    ''' <summary>
    ''' Render reads X2, Y2 and Width only for PRIMITIVE_LINE sprites, as the line's far end and
    ''' thickness. Collision boxes always come from X, Y and the sprite size.
    ''' </summary>
    Public X2 As Double
    Public Y2 As Double
    Public Width As Double

    'movement
    <NonSerialized()> Public XSpeed As Double
    <NonSerialized()> Public YSpeed As Double

    ''' <summary>
    ''' Jump allows a new airborne jump while JumpsUsed is below this count, so a value of 2 gives
    ''' one extra jump in the air.
    ''' </summary>
    Public MaxJumpCount As Integer = 1          'Double for permanent double jump ability item
    ''' <summary>
    ''' Reset to 0 on landing and raised to 1 on the first airborne tick, so walking off a ledge
    ''' already costs one jump.
    ''' </summary>
    <NonSerialized()> Public JumpsUsed As Integer
    ''' <summary>
    ''' Frames during which holding jump keeps pushing upward. Jump sets it to JUMP_MAX_TIME, Update
    ''' counts it down once per tick, and hitting a ceiling clears it.
    ''' </summary>
    <NonSerialized()> Public JumpTimer As Integer
    ''' <summary>
    ''' ThrowObject sets this and Update clears it when the throw settles. While set, air friction
    ''' is skipped, and water friction is skipped unless the object is bouncing.
    ''' </summary>
    Public IgnoreFriction As Boolean = False
    ''' <summary>
    ''' Fraction of speed kept and reversed when a bouncing object meets a tile. With 0.5, a
    ''' downward speed of 4 becomes an upward speed of 2.
    ''' </summary>
    Public BounceAmount As Double = BOUNCE_AMOUNT
    ''' <summary>
    ''' Skips both the MAX_SPEED clamp and the snapping of position onto tile edges after a
    ''' collision.
    ''' </summary>
    Public IgnoreMaxSpeed As Boolean

    'Rolling
    Public IsRolling As Boolean             'rolling
    ''' <summary>
    ''' Filled by SetRoll when rolling starts and restored on unroll, because rolling forces a
    ''' simple image.
    ''' </summary>
    Private _previousImageType As IMAGE_TYPE  'rolling
    ''' <summary>
    ''' While above zero, Update only counts it down, so the object neither moves nor thinks.
    ''' PickupObject refuses frozen objects, and thrown objects deal double damage to frozen
    ''' targets.
    ''' </summary>
    <NonSerialized()> Public FrozenTimer As Integer   'Frozen Object

    'state
    Public State As OBJECT_STATE 'OBJECT_STATE

    'image
    Public Sprite As GTSprite
    ''' <summary>
    ''' Chooses how Render draws and how the constructor builds Sprite. Bounce sounds also play only
    ''' for FULL sprites.
    ''' </summary>
    Public SpriteType As SPRITE_TYPE

    'Object Throwing
    <NonSerialized()> Public PrevMove As MOVEMENT_TYPE  'Only used so that Flyers remain Flyers and will hover instead of falling
    ''' <summary>
    ''' Update pins the carried object to the holder's centre every tick. ThrowObject briefly points
    ''' this at the object itself when it throws itself.
    ''' </summary>
    <NonSerialized()> Public HoldingObject As GTObject 'Item held by thrower
    ''' <summary>
    ''' Set on the thrown object by ThrowObject. While it is set, Update tests the object against
    ''' other actors for hits, and it is cleared once the throw settles.
    ''' </summary>
    <NonSerialized()> Public JustThrownBy As GTObject  'Thrower is this object
    ''' <summary>
    ''' Added to the sprite rotation each tick; bounces copy XSpeed into it and the end of a throw
    ''' zeroes it.
    ''' </summary>
    <NonSerialized()> Public RotationSpeed As Double
    ''' <summary>
    ''' A positive value counts down once per tick and ends the throw at 0. A value of -1 means the
    ''' throw ends only when speed drops below 0.2.
    ''' </summary>
    <NonSerialized()> Public MinorThrowCounter As Integer
    ''' <summary>
    ''' While true, the thrown object skips AI, turns to face its motion, draws a trail, and knocks
    ''' back the actors it hits instead of doing bump damage.
    ''' </summary>
    <NonSerialized()> Public DashThrow As Boolean  'throwing object that gives speed back to thrower as well

    'Charge Meters
    Private _usingCharge(2) As Boolean   'attacking with a charged beam

    ''' <summary>
    ''' Set while the jump key is held. Lets processControls cut upward speed once, on the tick the
    ''' key is let go.
    ''' </summary>
    Private _WkeyHeld As Boolean

    ''' <summary>
    ''' Pick up the object and hold it
    ''' </summary>
    Public Function PickupObject(ByRef obj As GTActor) As Boolean
        ' Checks run in order, and any failure leaves both objects untouched. The target must be
        ' below 90% of the holder's size on each axis, so a holder 40 wide can lift objects up to
        ' 36 wide.
        If obj Is Me Then Return False      'can't pick yourself up
        If obj.Sprite.TotalSizeX > Me.Sprite.TotalSizeX * 0.9 Or obj.Sprite.TotalSizeY > Me.Sprite.TotalSizeY * 0.9 Then Return False
        ' Heavy targets above LARGE_ENEMY_THRESHOLD can be lifted only when their sprite has
        ' IgnoreState set.
        If obj.Power > LARGE_ENEMY_THRESHOLD And Not obj.Sprite.IgnoreState Then Return False      'Certain objects can be held by certain characters.
        If Me.HoldingObject IsNot Nothing Then Return False     'can't lift while holding onto something
        If obj.FrozenTimer > 0 Then Return False
        Me.HoldingObject = obj
        ' Catching an object still in flight keeps the movement recorded at its first pickup,
        ' rather than recording the temporary BOUNCING or FLYING value.
        If HoldingObject.JustThrownBy Is Nothing Then
            Me.HoldingObject.PrevMove = Me.HoldingObject.Movement   'push them into a moving state, to disable them. they'll resume their previous state
        End If
        ' FIXED stops Update from moving the held object, and while held it still runs processAI
        ' with no tiles.
        Me.HoldingObject.Movement = MOVEMENT_TYPE.FIXED
        ' Clearing JustThrownBy ends any hit checks from an earlier throw.
        Me.HoldingObject.JustThrownBy = Nothing
        PlaySound("throw", X, Y, SOUND_VOLUME, 0.5)
        If Me.HoldingObject.Sprite.Type = IMAGE_TYPE.SIMPLE Then    'if it's showing a still image, give it a tilt to help show it is being held
            Me.HoldingObject.Sprite.Rotation = 45
        End If
        Return True
    End Function

    ''' <summary>
    ''' Throw what it is holding
    ''' </summary>
    Public Sub ThrowObject(ByVal XX As Double, ByVal YY As Double, Optional ByVal throwMe As Boolean = False, Optional ByVal minorThrow As Boolean = False, Optional ByVal forceThrow As Boolean = False, Optional ByVal useDash As Boolean = False)
        If useDash Then     'cannot use dash move underwater
            ' The dash checks the thrower's own tile for liquid, not the tile of the object being
            ' dashed.
            If State = OBJECT_STATE.SWIMMING Or GentrieveGame.LoadedSector.GetTile(X, Y).Type = TILE_TYPE.LIQUID Then Exit Sub
        End If
        If throwMe Then
            ' Throwing yourself reuses the whole path below with HoldingObject set to Me. PrevMove
            ' is recorded only when the object is not already mid-throw, so chained dashes keep
            ' the first movement.
            If JustThrownBy Is Nothing Then Me.PrevMove = Me.Movement    'used to check if it's already thrown so it doesn't record the same info again
            HoldingObject = Me
        End If
        If HoldingObject Is Nothing Then Exit Sub
        ' A compound sprite can only be dashed, not thrown. Unless forceThrow is set, an object
        ' overlapping terrain, tested with a 1-pixel inset, stays held. When the failed throw was
        ' a self-throw, the self link is dropped; otherwise the holder keeps its object.
        If (HoldingObject.Sprite.Type = IMAGE_TYPE.COMPOUND And Not useDash) Or ((forceThrow = False) And (HoldingObject.CollidesWithTerrain(GentrieveGame.LoadedSector, 0, False, 1, 1) = True)) Then
            If HoldingObject Is Me Then         'if the player can't throw what they're holding, it could still be injured by it.
                HoldingObject = Nothing
                Exit Sub
            End If
        Else        'If it can be thrown...
            ' The target point only sets direction; the distance to it is ignored apart from the
            ' zero-distance drop case.
            Dim angle As Double = GetAngle(X, Y, XX, YY)
            If XX <> Me.X Or YY <> Me.Y Then
                If useDash Then
                    PlaySound("dash", X, Y, SOUND_VOLUME, 0.5)
                    ' Dash angles above 180, and any dash started while standing, are flattened to
                    ' straight left or right, picked by which side of the thrower the target lies
                    ' on.
                    If angle > 180 Or Me.State = OBJECT_STATE.STANDING Then    'throw back if mouse is on top, or if standing on ground
                        If XX > Me.X Then
                            angle = 0
                        Else
                            angle = 180
                        End If
                    End If
                    If Me.State = OBJECT_STATE.STANDING Then 'ground moves up so they don't get stuck walking, same hieght as jump
                        ' Lifting a standing dasher by one pixel keeps the ground scan from
                        ' treating it as standing on the next tick, so ground friction does not
                        ' eat the dash.
                        Me.Y -= 1
                    End If
                    ' Dash speed is 1.25 times MAX_SPEED. Update caps speed at MAX_SPEED on its
                    ' next tick unless IgnoreMaxSpeed is set.
                    HoldingObject.XSpeed = moveToValueX(angle) * MAX_SPEED * 1.25
                    HoldingObject.YSpeed = moveToValueY(angle) * MAX_SPEED * 1.25
                ElseIf Not minorThrow Then
                    If Not throwMe Then PlaySound("throw", X, Y, SOUND_VOLUME, 0.5)
                    HoldingObject.XSpeed = moveToValueX(angle) * MAX_SPEED
                    HoldingObject.YSpeed = moveToValueY(angle) * MAX_SPEED
                Else
                    ' A minor throw leaves at a third of MAX_SPEED and expires after
                    ' MINOR_THROW_TIME ticks.
                    HoldingObject.XSpeed = moveToValueX(angle) * MAX_SPEED / 3
                    HoldingObject.YSpeed = moveToValueY(angle) * MAX_SPEED / 3
                End If
            Else                        'Drops it if given none
                ' A target equal to the thrower's position sets both speeds to zero, which
                ' releases the object in place; processControls uses this to drop what is held.
                HoldingObject.XSpeed = 0
                HoldingObject.YSpeed = 0
            End If
            If useDash Then
                ' Flying movement keeps a dashed object from gravity and bounce; bouncing lets a
                ' thrown object fall and rebound.
                HoldingObject.Movement = MOVEMENT_TYPE.FLYING
            Else
                HoldingObject.Movement = MOVEMENT_TYPE.BOUNCING
            End If
            ' The thrower is recorded so Update's hit test skips it, and self-throws skip the hit
            ' test unless they are dashes.
            HoldingObject.JustThrownBy = Me
            HoldingObject.IgnoreFriction = True
            If useDash Then
                ' A dash casts the object to GTActor, so only actors can be dashed. It clears any
                ' charged shot and sets JumpsUsed to 2, so no air jump is left while MaxJumpCount
                ' is 2 or less.
                CType(HoldingObject, GTActor).ResetChargedShot()
                HoldingObject.JumpsUsed = 2
                HoldingObject.DashThrow = True
                HoldingObject.MinorThrowCounter = DASH_TIME
            ElseIf minorThrow Then
                HoldingObject.MinorThrowCounter = MINOR_THROW_TIME    'in 3/4 second the object will drop
            Else
                HoldingObject.MinorThrowCounter = -1    'wont expire on own
            End If
            ' Release is the last step, so an early Exit Sub above leaves the holder still
            ' holding.
            HoldingObject = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Checks the tiles under this object's box against IsSolid and, when includePortals is set,
    ''' against sector-changing flags. verticleOffset moves the box up by that many pixels. The
    ''' feathers shrink it inward, horizontally on both sides and vertically at top and bottom, so
    ''' touching neighbours do not count.
    ''' </summary>
    Public Function CollidesWithTerrain(ByRef sector As GTSector, Optional ByVal verticleOffset As Double = 0, Optional ByVal includePortals As Boolean = False, Optional ByVal horizontalFeather As Double = 0, Optional ByVal verticalFeather As Double = 0)
        For Each tile In sector.GetTiles(Me.GetBoundries(BOUNDRY.LEFT) + horizontalFeather, Me.GetBoundries(BOUNDRY.TOP) - verticleOffset + verticalFeather, Me.GetBoundries(BOUNDRY.RIGHT) - horizontalFeather, Me.GetBoundries(BOUNDRY.BOTTOM) - verticleOffset - verticalFeather)
            If Me.IsSolid(tile) Then Return True
            If includePortals = True And tile.Flags = TILE_FLAG.SECTOR_CHANGING Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sets rolling to true or false
    ''' </summary>
    ''' <param name="useRoll">true to roll into a ball/ false to un-roll. ignores call if already in the state</param>
    ''' <returns>Boolean indicating if rolling</returns>
    Public Function SetRoll(ByVal useRoll As Boolean, Optional ByVal force As Boolean = False) As Boolean
        ' Only callers that are GTActor pass the cast, and without the BIG_ROLLERBALL ability
        ' every call returns False.
        If CType(Me, GTActor).GetAbility(ITEM_TYPE.BIG_ROLLERBALL) Is Nothing Then Return False  'can't use this ability
        ' Rolling starts only while standing and not already rolling. The sprite is shortened to
        ' ROLL_SIZE, keeping its width.
        If useRoll And (Not Me.IsRolling And Me.State = OBJECT_STATE.STANDING) Then
            Me._previousImageType = Me.Sprite.Type
            Me.Sprite.Type = IMAGE_TYPE.SIMPLE
            Me.Sprite.ChangeState(IMAGE_STATE.ROLLING)
            Me.Sprite.UpdateSize(Me.Sprite.TotalSizeX, ROLL_SIZE)
            Me.IsRolling = True
            Return True
        ElseIf useRoll = False And (Me.IsRolling Or force) Then
            ' Unrolling first checks the box moved 40 pixels up, with a 1-pixel side inset. If
            ' that space holds terrain the object stays rolled and False is returned. force allows
            ' unrolling even when IsRolling is already False.
            If Me.CollidesWithTerrain(GentrieveGame.LoadedSector, 40, False, 1) = True Then
                Return False
            Else
                Me.Sprite.Type = Me._previousImageType
                Me.Sprite.Rotation = 0
                If Me.Sprite.Type = IMAGE_TYPE.COMPOUND Then
                    Me.Sprite.ChangeState(IMAGE_STATE.FORWARD)
                    Me.Sprite.ChangeState(IMAGE_STATE.STANDING, IMAGE_SECTION.BOTTOM)
                Else
                    Me.Sprite.ChangeState(IMAGE_STATE.STANDING)
                End If
                ' Raising Y by 20 before restoring PLAYER_SIZE lets the taller box grow upward
                ' instead of into the floor.
                Me.Y -= 20
                Me.Sprite.UpdateSize(Me.Sprite.TotalSizeX, PLAYER_SIZE)
                Me.IsRolling = False
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Edges are measured from the centre (X, Y). The horizontal half width is scaled by
    ''' FEATHER_OBJECT_EDGES and vertical edges use the full height. Math.Round uses banker's
    ''' rounding, so Y 50.5 with height 32 gives a bottom of 66.5, which rounds to 66, and a top of
    ''' 34.5, which rounds to 34.
    ''' </summary>
    Public Function GetBoundries(ByVal dir As BOUNDRY) As Double
        Select Case dir
            Case BOUNDRY.BOTTOM
                Return Math.Round(Me.Y + Me.Sprite.TotalSizeY / 2)
            Case BOUNDRY.LEFT
                Return Math.Round(Me.X - Me.Sprite.TotalSizeX * FEATHER_OBJECT_EDGES / 2)
            Case BOUNDRY.RIGHT
                Return Math.Round(Me.X + Me.Sprite.TotalSizeX * FEATHER_OBJECT_EDGES / 2)
            Case BOUNDRY.TOP
                Return Math.Round(Me.Y - Me.Sprite.TotalSizeY / 2)
        End Select
        ' Return Nothing on a Double gives 0, so any other value of dir reports an edge at 0.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a list of the tiles around the object on the side specified
    ''' </summary>
    ''' <param name="dir">Direction to get tiles for</param>
    Public Function GetNearbyTiles(ByVal dir As BOUNDRY) As List(Of GTTile)
        ' Each side scans a one-pixel-thick strip along that edge. The strip is inset 6 pixels at
        ' both ends so corners do not report tiles that belong to the neighbouring side.
        Dim startX, startY, endX, endY As Double
        GetNearbyTiles = New List(Of GTTile)
        Select Case dir
            Case BOUNDRY.BOTTOM
                startX = Me.GetBoundries(BOUNDRY.LEFT) + 6
                startY = Me.GetBoundries(BOUNDRY.BOTTOM)
                endX = Me.GetBoundries(BOUNDRY.RIGHT) - 6
                endY = startY
            Case BOUNDRY.TOP
                startX = Me.GetBoundries(BOUNDRY.LEFT) + 6
                startY = Me.GetBoundries(BOUNDRY.TOP)
                endX = Me.GetBoundries(BOUNDRY.RIGHT) - 6
                endY = startY
            Case BOUNDRY.RIGHT
                startY = Me.GetBoundries(BOUNDRY.TOP) + 6
                startX = Me.GetBoundries(BOUNDRY.RIGHT)
                endY = Me.GetBoundries(BOUNDRY.BOTTOM) - 6
                endX = startX
            Case BOUNDRY.LEFT
                startY = Me.GetBoundries(BOUNDRY.TOP) + 6
                startX = Me.GetBoundries(BOUNDRY.LEFT)
                endY = Me.GetBoundries(BOUNDRY.BOTTOM) - 6
                endX = startX
        End Select
        ' Pixels become tile indices by floor division. If TILE_SIZE were 32, a bottom edge at 66
        ' would fall in row 2.
        startX = Math.Floor(startX / TILE_SIZE)
        startY = Math.Floor(startY / TILE_SIZE)
        endX = Math.Floor(endX / TILE_SIZE)
        endY = Math.Floor(endY / TILE_SIZE)
        ' Tiles come back ordered by column, then by row, so callers that take element 0 get the
        ' leftmost or topmost tile of the strip. Contains stops the same tile from being added
        ' twice.
        For tileX As Integer = startX To endX
            For tileY As Integer = startY To endY
                Dim tile As GTTile = GentrieveGame.LoadedSector.GetTile(tileX, tileY)
                If Not GetNearbyTiles.Contains(tile) Then GetNearbyTiles.Add(tile)
            Next tileY
        Next tileX
    End Function

    ''' <summary>
    ''' Objects that are not GTActor never count as having the suit, so water always slows them.
    ''' </summary>
    Public Function HaveSwimSuit() As Boolean
        If Not TypeOf Me Is GTActor Then Return False
        If CType(Me, GTActor).GetAbility(ITEM_TYPE.BIG_SWIM_SUIT) Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Moves an object
    ''' </summary>
    ''' <param name="XX">Determines added to or subtracted from XSpeed</param>
    ''' <param name="YY">Determines added to or subtracted from YSpeed</param>
    ''' <param name="absoluteY">Sets YSpeed absolutely, not moving it at all (used when landing or jumping, etc)</param>
    Public Sub Move(ByVal XX As Double, ByVal YY As Double, Optional ByVal absoluteY As Boolean = False)
        ' FIXED objects ignore all pushes, including gravity and jumps.
        If Me.Movement = MOVEMENT_TYPE.FIXED Then Exit Sub
        ' In liquid without a suit, the horizontal push is scaled by WATER_X_MOVE_FRICTION unless
        ' Movement is SWIMMING. The vertical push is never scaled here.
        If Me.Movement <> MOVEMENT_TYPE.SWIMMING And GentrieveGame.LoadedSector.GetTile(X, Y).Type = TILE_TYPE.LIQUID AndAlso Me.HaveSwimSuit = False Then
            XX = XX * WATER_X_MOVE_FRICTION
        ElseIf Me.Movement <> MOVEMENT_TYPE.FLYING And Me.State <> OBJECT_STATE.STANDING Then
            XX = XX * 1                       'not a flyer
        End If
        Me.XSpeed += XX
        ' absoluteY replaces YSpeed instead of adding to it, which lets Jump set an exact upward
        ' speed.
        If Not absoluteY Then
            Me.YSpeed += YY
        Else
            Me.YSpeed = YY
        End If
    End Sub

    Public Sub Jump(ByVal magnitude As Double, ByVal newJump As Boolean)
        ' The cast means Jump is only called on GTActor instances.
        Dim actor As GTActor = CType(Me, GTActor)
        If Me.IsRolling Then            'can't jump while in a ball
            If actor.GetAbility(ITEM_TYPE.BIG_ROLLERBALL_JUMP) Is Nothing Then Exit Sub
        End If
        ' With a swim suit each call swims upward and refills JumpTimer, so holding jump under
        ' water rises without limit on jump count.
        If Me.State = OBJECT_STATE.SWIMMING AndAlso Me.HaveSwimSuit Then    'If swimming, jump means swim upwards
            Me.Move(0, -magnitude, True)
            Me.JumpTimer = JUMP_MAX_TIME           'keep jumping as long as you hold the button!
            Exit Sub
        End If
        ' A held key keeps setting upward speed until Update has counted JumpTimer down to 0 or a
        ' ceiling has cleared it.
        If newJump = False Then  ' not pressed or not holding but its already jumping
            If Me.JumpTimer > 0 Then ' update the count so long as the same button is held
                Me.Move(0, -magnitude, True)
            End If
        Else 'pressed (not held)
            'if standing or if less than 2 jumps(including range item)
            If (actor.UsingHook IsNot Nothing AndAlso actor.UsingHook.GrappleOwner IsNot Nothing) Or (Me.JumpsUsed < Me.MaxJumpCount Or Me.State = OBJECT_STATE.STANDING) Then  'go ahead
                ' Jumping always destroys any active hook, which releases a grapple.
                If actor.UsingHook IsNot Nothing Then actor.UsingHook.DestroyProjectile()
                If Me Is GentrieveGame.PlayerActor Then PlaySound("jump", X, Y, 0.7, 0.5)
                Me.Move(0, -magnitude, True)
                Me.JumpsUsed += 1
                Me.JumpTimer = JUMP_MAX_TIME
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns if the tile could be solid for the specified object
    ''' </summary>
    ''' <param name="tile">The tile to check against</param>
    ''' <remarks>Will return True if the tile is solid</remarks>
    Public Function IsSolid(ByRef tile As GTTile) As Boolean
        ' Order matters: SOLID tiles block everyone, then the player and projectiles pass every
        ' other tile. Items are stopped by sector-changing tiles, and anything else is stopped by
        ' BLOCK_AI tiles.
        If tile.Type = TILE_TYPE.SOLID Then Return True  'Im sorry players, you'll never get through this tile
        If Me Is GentrieveGame.PlayerActor Or TypeOf Me Is GTProjectile Then Return False       'The player and projectiles can always go through object non-solid tiles.
        If tile.Flags = TILE_FLAG.SECTOR_CHANGING And TypeOf Me Is GTItem Then Return True
        ' With no sector loaded, only SOLID tiles count.
        If GentrieveGame.LoadedSector Is Nothing Then Return False
        If tile.Flags = TILE_FLAG.BLOCK_AI Then Return True
        Return False
    End Function

    ''' <summary>
    ''' An axis-aligned overlap test on the rounded edges. Comparisons are inclusive, so boxes that
    ''' share an edge collide: a target whose right edge is 100 touches this object when its left
    ''' edge is 100.
    ''' </summary>
    Public Function CheckCollision(ByVal target As GTObject) As Boolean
        If target Is Nothing Then Return False
        If target.GetBoundries(BOUNDRY.RIGHT) >= Me.GetBoundries(BOUNDRY.LEFT) Then   'left side of m1 is within m0
            If target.GetBoundries(BOUNDRY.TOP) <= Me.GetBoundries(BOUNDRY.BOTTOM) Then   'top side of m1 is within m0
                If target.GetBoundries(BOUNDRY.LEFT) <= Me.GetBoundries(BOUNDRY.RIGHT) Then  'right side of m1 is within m0
                    If target.GetBoundries(BOUNDRY.BOTTOM) >= Me.GetBoundries(BOUNDRY.TOP) Then   'bottom side of m1 is within m0
                        'collision detected
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same inclusive test against a rectangle given as top-left (X, Y) and bottom-right (X2, Y2).
    ''' The parameters hide the fields with the same names.
    ''' </summary>
    Public Function CheckCollision(ByVal X As Double, ByVal Y As Double, ByVal X2 As Double, ByVal Y2 As Double) As Boolean
        If X2 >= Me.GetBoundries(BOUNDRY.LEFT) Then   'left side of m1 is within m0
            If Y <= Me.GetBoundries(BOUNDRY.BOTTOM) Then   'top side of m1 is within m0
                If X <= Me.GetBoundries(BOUNDRY.RIGHT) Then  'right side of m1 is within m0
                    If Y2 >= Me.GetBoundries(BOUNDRY.TOP) Then   'bottom side of m1 is within m0
                        'collision detected
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The aim angle is sorted into 22.5-degree bands, and the first matching band wins. Near 0 or
    ''' 180 faces forward, near 90 points down, and near 45 or 135 points diagonally down. Near 270
    ''' points up, and anything left falls to diagonal up. Only the top image section changes, and
    ''' the angle is returned to the caller.
    ''' </summary>
    Public Function LookAt(ByVal targetX As Double, ByVal targetY As Double) As Double
        Dim ang As Double = GetAngle(X, Y, targetX, targetY)
        If AngleDiff(ang, 0, True) < 22.5 Or AngleDiff(ang, 180, True) < 22.5 Then
            Sprite.ChangeState(IMAGE_STATE.FORWARD, IMAGE_SECTION.TOP)
        ElseIf AngleDiff(ang, 90, True) < 22.5 Then
            Sprite.ChangeState(IMAGE_STATE.DOWN, IMAGE_SECTION.TOP)
        ElseIf AngleDiff(ang, 45, True) < 22.5 Or AngleDiff(ang, 135, True) < 22.5 Then
            Sprite.ChangeState(IMAGE_STATE.DIAGDOWN, IMAGE_SECTION.TOP)
        ElseIf AngleDiff(ang, 270, True) < 22.5 Then
            Sprite.ChangeState(IMAGE_STATE.UP, IMAGE_SECTION.TOP)
        Else
            Sprite.ChangeState(IMAGE_STATE.DIAGUP, IMAGE_SECTION.TOP)
        End If
        ' The top half is flipped to face right when the target lies right of the object.
        If targetX > X Then
            Sprite.UpdateDirection(SpriteEffects.FlipHorizontally, IMAGE_SECTION.TOP)
        Else
            Sprite.UpdateDirection(SpriteEffects.None, IMAGE_SECTION.TOP)
        End If
        Return ang
    End Function

    Public Sub processControls()
        ' Calling this makes the object the game's PlayerActor, which IsSolid and Jump compare
        ' against.
        GentrieveGame.PlayerActor = CType(Me, GTActor)
        ' Walking, roll toggling and aim-up unrolling share one ElseIf chain, so the roll keys are
        ' read only on ticks when no walk key is down.
        If GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.MOVE_LEFT)) Then
            Move(-DEFAULT_WALK_SPEED, 0, False)
        ElseIf GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.MOVE_RIGHT)) Then
            Move(DEFAULT_WALK_SPEED, 0, False)
        ElseIf GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.ROLLERBALL_TOGGLE)) = KEY_PRESSED Then   'Toggle Rolling
            SetRoll(Not IsRolling)
        ElseIf GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.AIM_UP)) = KEY_PRESSED And IsRolling Then
            SetRoll(False, False)
        End If
        ' A fresh press starts a jump and a held key continues it. Letting go while still rising
        ' zeroes YSpeed once, so a short tap gives a short jump.
        If GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.JUMP)) = KEY_PRESSED Then
            Jump(DEFAULT_JUMP, True)
        ElseIf GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.JUMP)) Then
            Jump(DEFAULT_JUMP, False)
            _WkeyHeld = True
        ElseIf YSpeed < 0 And _WkeyHeld = True Then
            YSpeed = 0
            _WkeyHeld = False
        End If
        If GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.PLACE_TELEPORTER)) = KEY_PRESSED Then      'place portal
            ' Placement checks run in order, and the first failure pauses the game and shows its
            ' message. The tile under the player must be non-solid, unflagged and not
            ' destructible.
            Dim tile As GTTile = GentrieveGame.LoadedSector.GetTile(Me.X, Me.Y)
            If GentrieveGame.PlayerActor.GetAbility(ITEM_TYPE.BIG_TELEPORTER) Is Nothing Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("You do not have a personal teleporter.")
            ElseIf GentrieveGame.LoadedSector.CurrentRoom.BossItemReward <> ITEM_TYPE.NONE Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("Boss prevents portal place attempt!")
            ElseIf IsRolling = True Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("Cannot place the portal while rolling.")
            ElseIf tile.Type = TILE_TYPE.SOLID Or tile.Flags <> TILE_FLAG.NONE Or tile.Destruction <> WEAPON_TYPE.NONE Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("Cannot place the portal here.")
            ElseIf GentrieveGame.LoadedWorld.TeleportTimer > 0 Then
                ' The wait is split into m = floor(TeleportTimer / 3600) and s =
                ' floor(TeleportTimer / FRAME_RATE) mod 60 for the message.
                Dim m As Integer = Math.Floor(GentrieveGame.LoadedWorld.TeleportTimer / 3600)
                Dim s As Integer = Math.Floor(GentrieveGame.LoadedWorld.TeleportTimer / FRAME_RATE) Mod 60
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("You must wait " & m.ToString("0") & " minutes and " & s.ToString("0") & " seconds before placing the portal.")
            ElseIf GentrieveGame.PlayerActor.Health / GentrieveGame.PlayerActor.MaxHealth < 0.6 Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("You need at least 60% health to place the portal!")
            Else                        'place portal
                ' The portal is saved as the current sector's index in AllSectors plus the
                ' player's position, and the cooldown is restarted.
                GentrieveGame.LoadedWorld.TeleportSectorIndex = GentrieveGame.LoadedWorld.AllSectors.IndexOf(GentrieveGame.LoadedSector)
                GentrieveGame.LoadedWorld.TeleportX = Me.X
                GentrieveGame.LoadedWorld.TeleportY = Me.Y
                GentrieveGame.LoadedWorld.TeleportTimer = PORTAL_COOLDOWN
                PlaySound("portalvisit", X, Y, SOUND_VOLUME, 0.5)
            End If
        ElseIf GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.USE_TELEPORTER)) = KEY_PRESSED Then         'use portal
            If GentrieveGame.PlayerActor.GetAbility(ITEM_TYPE.BIG_TELEPORTER) Is Nothing Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("You do not have a personal teleporter.")
            ElseIf GentrieveGame.LoadedWorld.TeleportSectorIndex = -1 Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("The portal has not been placed.")
            ElseIf GentrieveGame.EndGame Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("You cannot use the personal teleportal now!")
            ElseIf GentrieveGame.LoadedSector.CurrentRoom.BossItemReward <> ITEM_TYPE.NONE Then
                GentrieveGame.GamePaused = True
                GTMessage.ShowMessage("Boss prevents your escape attempt!")
            Else                        'use portal
                ' A temporary SECTORMOVE tile carrying the saved position and sector index is
                ' stored in SectorPortalUsed.
                GentrieveGame.SectorPortalUsed = New GTTile(TILE_TEMPLATE.SECTORMOVE, WEAPON_TYPE.NONE)
                GentrieveGame.SectorPortalUsed.TeleportX = GentrieveGame.LoadedWorld.TeleportX
                GentrieveGame.SectorPortalUsed.TeleportY = GentrieveGame.LoadedWorld.TeleportY
                GentrieveGame.SectorPortalUsed.SectorChangeIndex = GentrieveGame.LoadedWorld.TeleportSectorIndex
                PlaySound("portalvisit", X, Y, SOUND_VOLUME, 0.5)
            End If
        End If
        If GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.PICKUP_OBJECT)) = KEY_PRESSED Then              'Interact with object below player
            If Me.HoldingObject Is Nothing Then
                ' The first colliding actor that PickupObject accepts is taken, and the GoTo
                ' leaves the loop. PickupObject rejects Me itself, so the player's own entry is
                ' harmless.
                For Each i In GentrieveGame.LoadedSector.AllActors
                    If i.CheckCollision(Me) Then
                        If Me.PickupObject(i) Then GoTo Movement                        'Telekenisis level 2 (mwhahaha this comment is a cornucopia of nerd)
                    End If
                Next
            Else                                            'throw object below player
                ' Throwing at the player's own position gives zero speed, which drops the held
                ' object.
                Me.ThrowObject(Me.X, Me.Y)
            End If
        End If
' Pickup jumps here, skipping the rest of the loop but not the aiming and firing that follow.
Movement:
        XNAMouse = Mouse.GetState()
        If GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_LEFT)) Or GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_RIGHT)) Or GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_UP)) Or GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_DOWN)) Then       'Aiming with keys
            ' While aiming with keys, the OS cursor is pinned just inside the canvas's left edge
            ' and set to the cross cursor. The cross cursor is what the focus check below tests.
            If Cursor.Position.X > GentrieveGame.GameCanvas.Location.X + 5 Or Cursor.Position.X < GentrieveGame.GameCanvas.Location.X + 3 Then
                Cursor.Position = New Point(GentrieveGame.GameCanvas.Location.X + 4, GentrieveGame.GameCanvas.Location.Y + 5)
                Cursor.Current = Cursors.Cross
            End If
            ' A base of plus or minus 0.5 follows the facing of sprite direction slot 1, so
            ' KeyboardAimX is never 0 after key aiming. That non-zero value is how later code
            ' tells key aim from mouse aim. Facing right while holding aim up gives (0.5, -45).
            GentrieveGame.KeyboardAimX = IIf(GentrieveGame.PlayerActor.Sprite.Direction(1) = SpriteEffects.None, -0.5, 0.5)         'look where you're facing if no other direction is chosen
            GentrieveGame.KeyboardAimY = 0
            If GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_LEFT)) Then GentrieveGame.KeyboardAimX -= 45 'using keyboard aiming, shoot left
            If GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_RIGHT)) Then GentrieveGame.KeyboardAimX += 45 'using keyboard aiming, shoot right
            If GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_UP)) Then GentrieveGame.KeyboardAimY -= 45 'using keyboard aiming, shoot up
            If GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.AIM_DOWN)) Then GentrieveGame.KeyboardAimY += 45 'using keyboard aiming, shoot down
        End If
        ' The cross cursor is treated as the sign that the game has focus.
        If Cursor.Current = Cursors.Cross Then                                          'Is game focused
            GentrieveGame.GameCanvas.Select()                 'select game canvas so the pc box doesn't scroll with arrow keys
            GentrieveGame.HandleWeaponSwitching()
            If GentrieveGame.KeyboardAimX <> 0 Then
                If Me.Sprite.Type = IMAGE_TYPE.COMPOUND Then
                    LookAt(GentrieveGame.PlayerActor.X + GentrieveGame.KeyboardAimX, GentrieveGame.PlayerActor.Y + GentrieveGame.KeyboardAimY)
                End If
            Else
                If Me.Sprite.Type = IMAGE_TYPE.COMPOUND Then
                    LookAt(GetMousePosX(), GetMousePosY())
                End If
            End If
            ' In the primary branch, a press edge is a mouse button that was up last frame with
            ' the fire key not held, or a fresh fire-key press. And binds tighter than Or here. A
            ' held button or key charges instead.
            If XNAMouse.LeftButton = Microsoft.Xna.Framework.Input.ButtonState.Pressed Or GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.FIRE_PRIMARY)) = True Then
                If XNAMouseOld.LeftButton = Microsoft.Xna.Framework.Input.ButtonState.Released And GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.FIRE_PRIMARY)) = False Or GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.FIRE_PRIMARY)) = KEY_PRESSED Then
                    'fire LEFT CLICK weapon
                    If Me.HoldingObject IsNot Nothing Then
                        If GentrieveGame.KeyboardAimX = 0 Then
                            ThrowObject(GetMousePosX, GetMousePosY)
                        Else
                            ThrowObject(X + GentrieveGame.KeyboardAimX, Y + GentrieveGame.KeyboardAimY)
                        End If
                    Else
                        ' While rolling, the primary button fires the BIG_WEAP_BOMB ability
                        ' instead of the mapped weapon.
                        If IsRolling = False Then
                            GTProjectile.Fire(CType(Me, GTActor), GentrieveGame.MouseAction(PRIMARY_ACTION), GetMousePosX, GetMousePosY, 1, 0, 0, SHOT_TARGET.EVERYONE, True, False)
                        Else
                            GTProjectile.Fire(CType(Me, GTActor), GentrieveGame.PlayerActor.GetAbility(ITEM_TYPE.BIG_WEAP_BOMB), GetMousePosX, GetMousePosY, 1, 0, 0, SHOT_TARGET.EVERYONE, True, False)
                        End If
                    End If
                    GentrieveGame.UpdateAmmo(CType(Me, GTActor))
                Else
                    Dim chargeMultiplier As Double = 1
                    ' In the end game the charge rate multiplier is 2.5 instead of 1.
                    If GentrieveGame.EndGame Then chargeMultiplier = 2.5                            'show charge bar fills at 150% as fast while in end game
                    GentrieveGame.PlayerActor.ChargeShot(GentrieveGame.MouseAction(PRIMARY_ACTION), False, GetMousePosX, GetMousePosY, chargeMultiplier)                           'Make the left click weapon charge
                    ' Marking the primary slot as charging stops the secondary branch below from
                    ' compressing meters this tick.
                    Me._usingCharge(PRIMARY_ACTION) = True
                    Me._usingCharge(SECONDARY_ACTION) = False
                End If
            ElseIf _usingCharge(SECONDARY_ACTION) = False Then
                ' When the primary button is idle and the secondary slot is not charging,
                ' ChargeShot is called with compression turned on.
                GentrieveGame.PlayerActor.ChargeShot(GentrieveGame.MouseAction(PRIMARY_ACTION), True, GetMousePosX, GetMousePosY, 1)                      'If not firing, compress the other charge meters
            End If

            'Fire RIGHT CLICK weapon
            If XNAMouse.RightButton = Microsoft.Xna.Framework.Input.ButtonState.Pressed Or GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.FIRE_SECONDARY)) = True Then
                ' The secondary button follows the same edge, charge and compress rules as the
                ' primary one, with the slots swapped.
                If XNAMouseOld.RightButton = Microsoft.Xna.Framework.Input.ButtonState.Released And GentrieveGame.KeyDown(CustomKey(CUSTOM_KEY.FIRE_SECONDARY)) = False Or GentrieveGame.KeyPressed(CustomKey(CUSTOM_KEY.FIRE_SECONDARY)) = KEY_PRESSED Then
                    'fire RIGHT CLICK weapon
                    If Me.HoldingObject IsNot Nothing Then
                        If GentrieveGame.KeyboardAimX = 0 Then
                            ThrowObject(GetMousePosX, GetMousePosY)
                        Else
                            ThrowObject(X + GentrieveGame.KeyboardAimX, Y + GentrieveGame.KeyboardAimY)
                        End If
                    Else
                        If IsRolling = False Then
                            GTProjectile.Fire(CType(Me, GTActor), GentrieveGame.MouseAction(SECONDARY_ACTION), GetMousePosX, GetMousePosY, 1, 0, 0, SHOT_TARGET.EVERYONE, True, False)
                        Else
                            ' While rolling, the secondary button fires the BIG_WEAP_SUPER_BOMB
                            ' ability.
                            GTProjectile.Fire(CType(Me, GTActor), GentrieveGame.PlayerActor.GetAbility(ITEM_TYPE.BIG_WEAP_SUPER_BOMB), GetMousePosX, GetMousePosY, 1, 0, 0, SHOT_TARGET.EVERYONE, True, False)
                        End If
                    End If

                    GentrieveGame.UpdateAmmo(CType(Me, GTActor))
                Else
                    Dim chargeMultiplier As Double = 1
                    If GentrieveGame.EndGame Then chargeMultiplier = 2.5                'show charge bar fills at 150% as fast while in end game
                    GentrieveGame.PlayerActor.ChargeShot(GentrieveGame.MouseAction(SECONDARY_ACTION), False, GetMousePosX, GetMousePosY, chargeMultiplier)
                    Me._usingCharge(SECONDARY_ACTION) = True
                    Me._usingCharge(PRIMARY_ACTION) = False
                End If
            ElseIf _usingCharge(PRIMARY_ACTION) = False Then
                GentrieveGame.PlayerActor.ChargeShot(GentrieveGame.MouseAction(SECONDARY_ACTION), True, GetMousePosX, GetMousePosY, 1)                  'If not firing, compress the other charge meters
            End If
        Else            'Game not focused, stop major charged shots
            ' Without focus, a charge at or above CHARGE_THRESHOLD keeps the OS cursor clamped 5
            ' pixels inside the canvas. The canvas rectangle is rebuilt from the window's border
            ' and title bar.
            If GentrieveGame.PlayerActor.ChargedShot >= CHARGE_THRESHOLD Then
                ' Border and title bar sizes come from the window minus its client area. A window
                ' 816 wide with a client 800 wide gives a border of 8. If it is 639 tall with a
                ' client 600 tall, the title bar is 639 - 600 - 16 = 23.
                Dim borderSize As Integer = (GentrieveGame.Size.Width - GentrieveGame.ClientSize.Width) / 2
                Dim titlebarSize As Integer = GentrieveGame.Size.Height - GentrieveGame.ClientSize.Height - 2 * borderSize
                Dim bottomBoundry As Integer = GentrieveGame.Location.Y + borderSize + titlebarSize + GentrieveGame.GameCanvas.Location.Y
                Dim leftBoundry As Integer = GentrieveGame.Location.X + GentrieveGame.GameCanvas.Location.X + 3
                Dim rightBoundry As Integer = leftBoundry + GentrieveGame.GameCanvas.Size.Width
                Dim topBoundry As Integer = bottomBoundry + GentrieveGame.GameCanvas.Size.Height

                If Cursor.Position.X >= rightBoundry - 5 Then Cursor.Position = New Point(rightBoundry - 5, Cursor.Position.Y)
                If Cursor.Position.X <= leftBoundry + 5 Then Cursor.Position = New Point(leftBoundry + 5, Cursor.Position.Y)
                If Cursor.Position.Y >= topBoundry - 5 Then Cursor.Position = New Point(Cursor.Position.X, topBoundry - 5)
                If Cursor.Position.Y <= bottomBoundry + 5 Then Cursor.Position = New Point(Cursor.Position.X, bottomBoundry + 5)
            End If
        End If
        ' Saving the mouse state last lets the next tick detect new button presses.
        XNAMouseOld = Mouse.GetState()
    End Sub
    ''' <summary>
    ''' Update Object. Should be run once a tick.
    ''' </summary>
    ''' <returns>Returns the tile the object is standing on (for updating the sector map)</returns>
    Public Function Update() As GTTile
        Dim wasSwimDamage As Boolean
        Update = Nothing
        ' A frozen object also skips AI, carrying and throw resolution, and returns Nothing.
        If Me.FrozenTimer > 0 Then          'If frozen, skip all loops. for optimization reasons (and to freeze the player in place)
            Me.FrozenTimer -= 1
            Exit Function
        End If
        If Me.Movement <> MOVEMENT_TYPE.FIXED Then            'Move if not fixed
            'Optimized speed limits
            If Me.IgnoreMaxSpeed = False Then
                ' Speeds are clamped to plus or minus MAX_SPEED before moving. If MAX_SPEED were
                ' 10, an XSpeed of 12 would move only 10 this tick.
                If Me.XSpeed > MAX_SPEED Then Me.XSpeed = MAX_SPEED
                If Me.XSpeed < -MAX_SPEED Then Me.XSpeed = -MAX_SPEED
                If Me.YSpeed > MAX_SPEED Then Me.YSpeed = MAX_SPEED
                If Me.YSpeed < -MAX_SPEED Then Me.YSpeed = -MAX_SPEED
            End If
            Me.X += Me.XSpeed
            Me.Y += Me.YSpeed
            Me.Sprite.Rotation += Me.RotationSpeed
            Dim wasState As OBJECT_STATE = Me.State
            Dim nearbyTiles As List(Of GTTile) = GetNearbyTiles(BOUNDRY.BOTTOM)
            ' State is rebuilt from scratch each tick from the bottom strip. One solid tile makes
            ' the object standing and ends the scan. Liquid sets swimming but the scan continues,
            ' so a later solid tile still wins. Anything else leaves it falling.
            State = OBJECT_STATE.UNKNOWN
            For Each tile In nearbyTiles
                If IsSolid(tile) Then
                    Me.State = OBJECT_STATE.STANDING
                    Exit For
                ElseIf tile.Type = TILE_TYPE.LIQUID Then
                    Me.State = OBJECT_STATE.SWIMMING
                    If tile.Flags = TILE_FLAG.DAMAGING Then wasSwimDamage = True
                End If
            Next
            If State = OBJECT_STATE.UNKNOWN Then State = OBJECT_STATE.FALLING
            ' Actors with compound sprites animate the legs section and other actors the top.
            ' Non-actors pass NONE.
            Dim section As IMAGE_SECTION = IMAGE_SECTION.NONE
            If TypeOf Me Is GTActor Then
                If Me.Sprite.Type = IMAGE_TYPE.COMPOUND Then
                    section = IMAGE_SECTION.BOTTOM
                Else
                    section = IMAGE_SECTION.TOP
                End If
            End If
            If Me.State = OBJECT_STATE.STANDING Then
                ' The returned tile is the first of the bottom strip, not necessarily the solid
                ' one found.
                Update = nearbyTiles(0)
                ' Snaps the object so its bottom rests on the top of the row. With TILE_SIZE 32,
                ' row 5 and height 40, Y becomes 160 - 20 = 140.
                If Me.IgnoreMaxSpeed = False Then Me.Y = nearbyTiles(0).MyY * TILE_SIZE - Me.Sprite.TotalSizeY / 2
                ' Non-bouncers lose only downward speed on landing, so an upward jump set this
                ' tick survives.
                If Me.Movement <> MOVEMENT_TYPE.BOUNCING Then
                    If Me.YSpeed > 0 Then
                        Me.YSpeed = 0
                    End If
                Else                            'The object will reflect off the ground
                    ' A bouncer reflects its vertical speed, scaled by BounceAmount, and starts
                    ' spinning at its horizontal speed.
                    Me.YSpeed = -Me.YSpeed * Me.BounceAmount
                    Me.RotationSpeed = Me.XSpeed
                    If Me.SpriteType = SPRITE_TYPE.FULL And Math.Abs(Me.YSpeed) > 0.2 Then PlaySound("grenadebounce", X, Y, SOUND_VOLUME, 0.5)
                End If
                ' Ground friction depends on the centre tile: water friction in liquid without a
                ' suit, rolling friction inside the ball, otherwise ground friction.
                If GentrieveGame.LoadedSector.GetTile(X, Y).Type = TILE_TYPE.LIQUID And Me.HaveSwimSuit = False Then
                    Me.XSpeed *= WATER_X_FRICTION            'underwater
                ElseIf Me.IsRolling = False Then
                    Me.XSpeed *= GROUND_FRICTION
                Else
                    Me.XSpeed *= ROLLING_FRICTION             'inside ball
                End If
                If wasState = OBJECT_STATE.FALLING And TypeOf (Me) Is GTActor Then
                    PlaySound("jumpland", X, Y, 0.7 + 0.25 * (YSpeed / MAX_SPEED), 0.5)
                End If
                ' Landing restores all jumps.
                Me.JumpsUsed = 0
                If Me.IsRolling = False Then
                    ' Speeds within 0.2 of zero snap to 0 and show standing. Faster movement shows
                    ' walking and turns the sprite toward the motion. Footsteps play every 20th
                    ' game tick for player-controlled objects.
                    If Me.XSpeed < 0.2 And Me.XSpeed > -0.2 Then
                        Me.Sprite.ChangeState(IMAGE_STATE.STANDING, section)
                        Me.XSpeed = 0
                    ElseIf Me.XSpeed >= 0.2 Then
                        Me.Sprite.ChangeState(IMAGE_STATE.WALKING, section)
                        Me.Sprite.UpdateDirection(SpriteEffects.FlipHorizontally, section)
                        If Me.Movement = MOVEMENT_TYPE.PLAYER_CONTROLLED And GentrieveGame.GameTicks Mod 20 = 0 Then
                            PlaySound("footstep", X, Y, 0.7, 0.5)
                        End If
                    Else
                        Me.Sprite.ChangeState(IMAGE_STATE.WALKING, section)
                        Me.Sprite.UpdateDirection(SpriteEffects.None, section)
                        If Me.Movement = MOVEMENT_TYPE.PLAYER_CONTROLLED And GentrieveGame.GameTicks Mod 20 = 0 Then
                            PlaySound("footstep", X, Y, 0.7, 0.5)
                        End If
                    End If
                Else
                    ' A rolling ball spins with its horizontal speed, at 2.5 degrees per unit.
                    Me.Sprite.Rotation += Me.XSpeed * 2.5
                End If
            Else
                ' Leaving the ground without jumping still uses the first jump.
                If Me.JumpsUsed = 0 Then Me.JumpsUsed = 1
                ' Gravity is added through Move, so a swimmer without a suit feels it unscaled.
                ' Flyers skip it.
                If Not (Me.Movement = MOVEMENT_TYPE.FIXED Or Me.Movement = MOVEMENT_TYPE.FLYING) Then Me.Move(0, GRAVITY)
                ' A falling actor entering liquid makes a splash. Its volume scales with fall
                ' speed, and it spawns a harmless explosion of WATER type, or LAVA type when a
                ' damaging liquid tile was seen.
                If wasState = OBJECT_STATE.FALLING And Me.State = OBJECT_STATE.SWIMMING And TypeOf (Me) Is GTActor Then
                    PlaySound("splash", X, Me.GetBoundries(BOUNDRY.BOTTOM), 0.4 + (SOUND_VOLUME - 0.4) * (YSpeed / MAX_SPEED), 0.5)
                    If wasSwimDamage = False Then
                        GTProjectile.CauseExplosion(Me.X, Me.GetBoundries(BOUNDRY.BOTTOM), 4, 0, WEAPON_TYPE.WATER, Me.Sprite.TotalSizeX / 2, 0, SHOT_TARGET.NOBODY)
                    ElseIf wasSwimDamage = True Then
                        GTProjectile.CauseExplosion(Me.X, Me.GetBoundries(BOUNDRY.BOTTOM), 4, 0, WEAPON_TYPE.LAVA, Me.Sprite.TotalSizeX / 2, 0, SHOT_TARGET.NOBODY)
                    End If
                End If
                If Me.IsRolling = False Then Me.Sprite.ChangeState(IMAGE_STATE.JUMPING, section)
                ' Bouncing objects feel water drag even while a throw has IgnoreFriction set. A
                ' swim suit replaces the water drag with a 0.91 horizontal factor.
                If Me.State = OBJECT_STATE.SWIMMING And (Me.IgnoreFriction = False Or Me.Movement = MOVEMENT_TYPE.BOUNCING) Then  'underwater & in water = lots of friction
                    If Me.HaveSwimSuit = False Then
                        Me.XSpeed *= WATER_X_FRICTION
                        Me.YSpeed *= WATER_Y_FRICTION
                    Else
                        Me.XSpeed *= 0.91
                    End If
                ElseIf Me.IgnoreFriction = False Then
                    Me.XSpeed *= AIR_FRICTION                             'Less friction in the air
                End If
            End If

            'collsions
            Dim nearbyLeft As List(Of GTTile) = GetNearbyTiles(BOUNDRY.LEFT)
            For Each tile In nearbyLeft
                If IsSolid(tile) And Me.XSpeed < 0 Then
                    If Me.Movement <> MOVEMENT_TYPE.BOUNCING Then
                        Me.XSpeed = 0
                    Else
                        Me.XSpeed = -(Me.XSpeed * Me.BounceAmount)
                        Me.RotationSpeed = Me.XSpeed
                        If Me.SpriteType = SPRITE_TYPE.FULL And Math.Abs(Me.XSpeed) > 0.2 Then PlaySound("grenadebounce", X, Y, SOUND_VOLUME, 0.5)
                    End If
                    ' The object is pushed just right of the first tile column in the strip,
                    ' keeping its feathered half width clear.
                    If Me.IgnoreMaxSpeed = False Then Me.X = (nearbyLeft(0).MyX + 1) * TILE_SIZE + Me.Sprite.TotalSizeX * FEATHER_OBJECT_EDGES / 2 - 1
                    ' Update's return is overwritten in order by left wall, right wall and
                    ' ceiling, so the last collision found wins.
                    Update = nearbyLeft(0)
                    Exit For
                End If
            Next
            Dim nearbyRight As List(Of GTTile) = GetNearbyTiles(BOUNDRY.RIGHT)
            For Each tile In nearbyRight
                If IsSolid(tile) And Me.XSpeed > 0 Then
                    If Me.Movement <> MOVEMENT_TYPE.BOUNCING Then
                        Me.XSpeed = 0
                    Else
                        Me.XSpeed = -(Me.XSpeed * Me.BounceAmount)
                        Me.RotationSpeed = Me.XSpeed
                        If Me.SpriteType = SPRITE_TYPE.FULL And Math.Abs(Me.XSpeed) > 0.2 Then PlaySound("grenadebounce", X, Y, SOUND_VOLUME, 0.5)
                    End If
                    If Me.IgnoreMaxSpeed = False Then Me.X = nearbyRight(0).MyX * TILE_SIZE - Me.Sprite.TotalSizeX * FEATHER_OBJECT_EDGES / 2
                    Update = nearbyRight(0)
                    Exit For
                End If
            Next
            Dim nearbyTop As List(Of GTTile) = GetNearbyTiles(BOUNDRY.TOP)
            ' A ceiling tile acts whatever the sign of YSpeed. It ends the held jump by zeroing
            ' JumpTimer and moves the object to just below the row.
            For Each tile In nearbyTop
                If IsSolid(tile) Then
                    Me.JumpTimer = 0
                    If Me.Movement <> MOVEMENT_TYPE.BOUNCING Then
                        Me.YSpeed = 0
                    Else
                        Me.YSpeed = -(Me.YSpeed * Me.BounceAmount)
                        Me.RotationSpeed = Me.XSpeed
                        If Me.SpriteType = SPRITE_TYPE.FULL And Math.Abs(Me.YSpeed) > 0.2 Then PlaySound("grenadebounce", X, Y, SOUND_VOLUME, 0.5)
                    End If
                    If Me.IgnoreMaxSpeed = False Then Me.Y = (nearbyTop(0).MyY + 1) * TILE_SIZE + Me.Sprite.TotalSizeY / 2 + 1
                    Update = nearbyTop(0)
                    Exit For
                End If
            Next
            ' JumpTimer counts down here after collisions, so a ceiling hit has already zeroed it.
            If Me.JumpTimer > 0 Then Me.JumpTimer -= 1

            'AI/Controls
            If Me.Movement = MOVEMENT_TYPE.PLAYER_CONTROLLED Then           'Player
                processControls()
                CType(Me, GTActor).HandleTileFlags(nearbyTop, nearbyTiles, nearbyLeft, nearbyRight)
            ElseIf TypeOf Me Is GTActor And Me.DashThrow = False Then           'AI
                CType(Me, GTActor).processAI(nearbyTop, nearbyTiles, nearbyLeft, nearbyRight)
            End If
        ElseIf TypeOf Me Is GTActor Then                                     'Running AI even while held in place. However, don't process any tiles, just everything else
            ' FIXED actors, such as held ones, still run AI but receive no tile lists.
            CType(Me, GTActor).processAI(Nothing, Nothing, Nothing, Nothing)
        End If

        'Throwing
        If Me.HoldingObject IsNot Nothing Then
            Me.HoldingObject.X = Me.X
            Me.HoldingObject.Y = Me.Y
            ' Rolling forces a drop at the holder's own position. The drop can still fail on
            ' terrain or a compound sprite, in which case the holder keeps the object.
            If Me.IsRolling = True Then ThrowObject(Me.X, Me.Y)          'can't hold while rolling; throw it down!
        End If
        If Me.JustThrownBy IsNot Nothing Then
            ' Hit tests run for objects thrown by another object, and for dashes even when the
            ' object threw itself. Faded actors, the object itself and its thrower are never hit.
            If Not Me.JustThrownBy Is Me Or Me.DashThrow = True Then                                                 'if you did not throw this object
                For Each a In GentrieveGame.LoadedSector.AllActors                                           'check if it hits a character, damage/knockback it
                    If a Is Me Then
                    ElseIf a Is Me.JustThrownBy Then
                    ElseIf a.Sprite.Fade = 0 AndAlso a.CheckCollision(Me) Then   'if hits a character but not the one who cast it
                        If Me.DashThrow = True Then
                            ' A dash deals DASH_DAMAGE and makes the struck actor throw itself
                            ' along the dasher's velocity. That knockback throw is a self-throw
                            ' without dash, so it hits no one.
                            a.Damage(DASH_DAMAGE, DAMAGE_EFFECT.NONE)                                                              'the damage should be per second divided by 3/4 (the life of a minor throw)
                            a.ThrowObject(a.X + Me.XSpeed, a.Y + Me.YSpeed, True)                       'throw the target objects weight
                        Else
                            ' Bump damage scales with speed divided by 4, with a floor of 0.5.
                            ' Speeds 3 and 4 give 5 / 4 = 1.25, and speed 1 gives 0.25, which is
                            ' raised to 0.5. The cast means only actors deal bump damage.
                            Dim speedMultiplier As Double = Math.Sqrt((Me.XSpeed ^ 2) + (Me.YSpeed ^ 2)) / 4
                            If speedMultiplier < 0.5 Then speedMultiplier = 0.5
                            Dim damageMultiplier As Double = CType(Me, GTActor).Power * BUMP_DAMAGE_FACTOR * speedMultiplier
                            If a.FrozenTimer > 0 Then damageMultiplier *= 2
                            a.Damage(damageMultiplier, DAMAGE_EFFECT.WIGGLE)
                            ' Each hit halves the object's speed, so passing through a crowd
                            ' weakens the throw.
                            Me.XSpeed /= 2
                            Me.YSpeed /= 2
                        End If
                    End If
                Next
            End If
            If Me.DashThrow = True Then
                If Me.Sprite.Type = IMAGE_TYPE.COMPOUND Then LookAt(Me.X + Me.XSpeed, Me.Y + Me.YSpeed)
                ' Three ghost copies are drawn behind a dashing object at 2, 4 and 6 speed-steps
                ' back, passing 0.25, 0.5 and 0.75 as the last argument.
                For trail As Integer = 1 To 3
                    Me.Sprite.Render(GraphicSprites, Me.X - Me.XSpeed * trail * 2, Me.Y - Me.YSpeed * trail * 2, False, trail / 4)
                Next
            End If
            ' The counter only counts down from positive values, so -1 never reaches the 0 that
            ' ends a throw.
            If Me.MinorThrowCounter > 0 Then Me.MinorThrowCounter -= 1
            ' A throw settles when combined speed drops below 0.2 or a minor or dash throw's
            ' counter reaches 0. All throw state is then cleared.
            If Math.Abs(Me.YSpeed) + Math.Abs(Me.XSpeed) < 0.2 Or Me.MinorThrowCounter = 0 Then
                Me.JustThrownBy = Nothing
                Me.HoldingObject = Nothing
                Me.DashThrow = False
                ' A recorded FIXED movement is replaced with BOUNCING, so a thrown object is never
                ' left frozen in place.
                If Me.PrevMove = MOVEMENT_TYPE.FIXED Then               'Moves back to old movement. By default, at set at nothing, but can be overwritten in the subclasses
                    Me.Movement = MOVEMENT_TYPE.BOUNCING
                Else
                    Me.Movement = Me.PrevMove
                End If
                Me.IgnoreFriction = False
                Me.RotationSpeed = 0
                Me.MinorThrowCounter = -1
                ' Walkers and flyers are turned upright again; other movements keep their last
                ' rotation.
                If Me.Movement = MOVEMENT_TYPE.NORMAL_WALK Or Me.Movement = MOVEMENT_TYPE.FLYING Then Me.Sprite.Rotation = 0
            End If
        End If

    End Function

    Public Sub Render(ByRef SB As SpriteBatch)

        'Back to the first initialized image if it's not showing anything
        If Me.Sprite.MyImage Is Nothing OrElse Me.Sprite.MyImage(0) Is Nothing Then Me.Sprite.UpdateImage()
        Select Case Me.SpriteType
            Case SPRITE_TYPE.FULL
                ' Full sprites and circles draw centred on (X, Y), with the frozen flag passed to
                ' the sprite. Lines draw from (X, Y) to (X2, Y2) with thickness Width.
                Me.Sprite.Render(SB, Me.X, Me.Y, Me.FrozenTimer > 0, -1)
            Case SPRITE_TYPE.PRIMITIVE_CIRCLE
                Me.Sprite.Render(SB, Me.X, Me.Y, Me.FrozenTimer > 0, -1)
            Case SPRITE_TYPE.PRIMITIVE_LINE
                Me.Sprite.RenderLine(SB, X, Y, X2, Y2, Width)
        End Select
    End Sub

    ''' <summary>
    ''' Leaves Sprite unset, so it must be assigned before any method that reads it, which includes
    ''' Update and Render.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal obj_name As String, ByVal draw_type As SPRITE_TYPE, Optional ByVal sprite_group As String = "", Optional ByVal img_type As IMAGE_TYPE = IMAGE_TYPE.SIMPLE, Optional ByVal _ignoreState As Boolean = False)
        Me.Name = obj_name
        Me.SpriteType = draw_type
        If Me.SpriteType = SPRITE_TYPE.FULL Then
            Me.Sprite = New GTSprite(sprite_group, img_type, _ignoreState)
        ElseIf Me.SpriteType = SPRITE_TYPE.PRIMITIVE_CIRCLE Then
            ' Circles use the "ball" image and lines the "pixel" image, both as simple images.
            Me.Sprite = New GTSprite("ball", IMAGE_TYPE.SIMPLE, False)
        ElseIf Me.SpriteType = SPRITE_TYPE.PRIMITIVE_LINE Then
            Me.Sprite = New GTSprite("pixel", IMAGE_TYPE.SIMPLE, False)
            ' A line's collision box is 7.5 pixels square, independent of the line's length.
            Me.Width = 5
            Me.Sprite.TotalSizeX = 5 * 1.5
            Me.Sprite.TotalSizeY = 5 * 1.5
        End If
    End Sub

End Class
