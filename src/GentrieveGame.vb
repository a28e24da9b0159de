' Runs the game inside a form. StartGame loops until GamePlaying is cleared; each pass updates the
' camera, renders one frame (or the map), pumps window messages and saves the player when flagged.
' Render updates and draws everything in the loaded sector. It then merges queued projectiles and
' actors, removes expunged objects and performs any pending sector move. UpdateCamera notices when
' the player leaves the current room and calls SwitchRoom, which freezes and thaws actors,
' respawns enemies and rocks, and locks boss-room doors. Form key and mouse events fill the
' KeyDown, KeyPressed and MouseDown arrays, and the info-panel labels mirror the player's
' abilities, ammo, health and shields.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input


Public Class GentrieveGame

    ''' <summary>
    ''' WinGame compares this against HARD_DROP_RATE and EASY_DROP_RATE to name the difficulty; any
    ''' other value is reported as Normal.
    ''' </summary>
    Public ItemDropRate As Integer = NORMAL_DROP_RATE
    Public PlayerStartHealth As Double = 40
    Public HealthPackIncrease As Double = 40

    ''' <summary>
    ''' Created in InitializeGentrieve and sized by ResizeCanvas to 80% of the form's width and 90%
    ''' of its height.
    ''' </summary>
    Public WithEvents GameCanvas As DBPanel

    ''' <summary>
    ''' Top-left of the view in world pixels. UpdateCamera recomputes it from the player every
    ''' frame, so the end-game shake added later in the same frame never builds up.
    ''' </summary>
    Public CanvasOffsetX As Double
    Public CanvasOffsetY As Double
    Public PlayerActor As GTActor
    Public GamePlaying As Boolean
    ''' <summary>
    ''' Toggled by MapButton_Click. While set, Render draws the map and skips every world update, so
    ''' the game world stands still.
    ''' </summary>
    Public DisplayingMap As Boolean
    ''' <summary>
    ''' Index into LoadedWorld.AllSectors of the sector shown on the map. It is reset to the
    ''' player's sector each time the map is toggled.
    ''' </summary>
    Public MapSector As Integer
    Public LoadedSector As GTSector
    Public LoadedWorld As GTWorld
    ''' <summary>
    ''' Indexed by form key code 0 to 256. KeyPressed is 0 once a key is released and becomes
    ''' KEY_PRESSED on the first KeyDown event. At the end of Render any positive state of a held
    ''' key becomes KEY_HELD, so KEY_PRESSED is seen for one rendered frame.
    ''' </summary>
    Public KeyDown(256) As Boolean
    Public KeyPressed(256) As Integer
    ''' <summary>
    ''' Indexed by MOUSE_LEFT and MOUSE_RIGHT, and set only by the form's mouse events.
    ''' </summary>
    Public MouseDown(2) As Boolean
    Public KeyboardAimX As Double
    Public KeyboardAimY As Double
    ''' <summary>
    ''' Counts rendered game frames, but not map frames or paused passes. SwitchRoom uses it as the
    ''' clock for room revisits, and Render uses it for the WaitFrame extra present.
    ''' </summary>
    Public GameTicks As Long
    Public GameSaver As GTFileManager
    ''' <summary>
    ''' Polled by the StartGame loop after each frame; the save runs there and the flag is cleared.
    ''' </summary>
    Public NeedsPlayerSave As Boolean
    Public EndGame As Boolean
    ''' <summary>
    ''' Current shake offset. It is rerolled at random in ManageEndGame and otherwise added
    ''' unchanged every frame.
    ''' </summary>
    Public EndGameCOX As Double
    Public EndGameCOY As Double
    ''' <summary>
    ''' Counts down one per end-game frame. At -1 every actor in the sector is killed. Below 0
    ''' Render skips the background and fades the clear colour from yellow to black, clamping the
    ''' timer at -255.
    ''' </summary>
    Public EndGameTimer As Long

    ''' <summary>
    ''' Abilities bound to the mouse buttons, indexed by PRIMARY_ACTION and SECONDARY_ACTION.
    ''' SetAction fills these slots, and the weapon and ammo labels read them.
    ''' </summary>
    Public MouseAction(2) As GTAbility
    ''' <summary>
    ''' Set by ShowItemHelp. While true, the StartGame loop only presents the last frame and calls
    ''' neither Render nor any object Update.
    ''' </summary>
    Public GamePaused As Boolean
    ''' <summary>
    ''' Render acts on this only after every list has been updated. It moves the player to the
    ''' tile's SectorChangeIndex at its TeleportX/TeleportY and then clears it, so LoadedSector is
    ''' never swapped while its collections are being enumerated.
    ''' </summary>
    Public SectorPortalUsed As GTTile

    ''' <summary>
    ''' Blink phases for the map markers. Each rises by 0.05 per map frame and wraps to 0 once past
    ''' 1, giving a fade-in cycle of roughly 21 frames.
    ''' </summary>
    Private _playerMapFade As Double = 0
    Private _portalMapFade As Double = 0

    ''' <summary>
    ''' Room rectangles are tile coordinates scaled by MAP_ZOOM_X/Y. Boss-reward rooms use the item
    ''' image. Item-providing rooms keep it only while a BIG_ item is still inside, and otherwise
    ''' switch to the collected image.
    ''' </summary>
    Private Sub DrawMap(ByRef SB As SpriteBatch, ByRef forSector As GTSector)
        Dim draw As Texture2D
        For Each room As GTRoom In forSector.AllRooms
            If room.Explored <> EXPLORED_TYPE.HIDDEN Then
                If room.BossItemReward <> ITEM_TYPE.NONE Then
                    draw = GetImage("itemroom", 0, False)
                ElseIf room.ProvidesItem <> ITEM_TYPE.NONE Then
                    ' A BIG_ item can sit in either AllItems or FrozenObjects, so both lists are
                    ' searched before the room is treated as emptied.
                    Dim hasBigItem As Boolean = False
                    For Each item As GTItem In forSector.AllItems
                        If room.InRoom(item, forSector, False) And item.Type.ToString().Contains("BIG_") Then
                            hasBigItem = True
                            Exit For
                        End If
                    Next
                    If hasBigItem = False Then
                        For Each frostObj As GTObject In forSector.FrozenObjects
                            If TypeOf (frostObj) Is GTItem AndAlso room.InRoom(frostObj, forSector, False) AndAlso CType(frostObj, GTItem).Type.ToString().Contains("BIG_") Then
                                hasBigItem = True
                                Exit For
                            End If
                        Next
                    End If
                    If hasBigItem Then
                        draw = GetImage("itemroom", 0, False)
                    Else
                        draw = GetImage("gotitemroom", 0, False)
                    End If
                ElseIf room.TransitionRoomItem <> ITEM_TYPE.NONE Then
                    draw = GetImage("transroom", 0, False)
                Else
                    draw = GetImage("normalroom", 0, False)
                End If

                ' Colour priority is water blue, then lava red, then starting-room green,
                ' otherwise white. A submerged starting room therefore shows its liquid colour.
                ' Rooms that are only revealed get alpha 120 so they look faded next to explored
                ' rooms.
                Dim roomColor As Color = Color.White
                If room.IsSubmerged = LIQUID_SUBMERGE.WATER Then
                    roomColor = Color.DodgerBlue
                ElseIf room.IsSubmerged = LIQUID_SUBMERGE.LAVA Then
                    roomColor = Color.Red
                ElseIf (room Is LoadedWorld.StartingRoom) Then
                    roomColor = Color.Green
                End If
                If room.Explored = EXPLORED_TYPE.REVEALED Then
                    roomColor.A = 120
                End If
                SB.Draw(draw, New Rectangle(room.X * MAP_ZOOM_X, room.Y * MAP_ZOOM_Y, room.SizeX * MAP_ZOOM_X, room.SizeY * MAP_ZOOM_Y), roomColor)
                For Each roomDoor As GTRoomPassage In room.RoomDoors
                    ' Hidden doors appear on the map only once their tile has been destroyed.
                    If forSector.GetTile(roomDoor.X, roomDoor.Y).WasDestroyed Or Not roomDoor.IsHidden Then
                        Dim pixel As Texture2D = GetImage("pixel_standing", 0, False)
                        Dim doorColor As Color = Color.Gray
                        Dim ycheck, xcheck As Integer
                        ' UP/DOWN doors scan three tiles along the row, and side doors scan along
                        ' the column. For example, a door at (10,5) facing UP checks (9,5), (10,5)
                        ' and (11,5). The first destructible tile marked DoNotReplace supplies the
                        ' door colour; if none qualifies the door stays gray.
                        If roomDoor.DoorDir = GTSector.DRAW_DIRECTION.DOWN Or roomDoor.DoorDir = GTSector.DRAW_DIRECTION.UP Then
                            xcheck = 1 : ycheck = 0
                        Else
                            ycheck = 1 : xcheck = 0
                        End If
                        Dim i1, j1 As Integer
                        i1 = roomDoor.X - xcheck
                        j1 = roomDoor.Y - ycheck
                        For loopat As Integer = 0 To 2
                            Dim angleCheckTile As GTTile = forSector.GetTile(i1, j1)
                            If angleCheckTile.Destruction <> WEAPON_TYPE.NONE And angleCheckTile.DoNotReplace Then
                                doorColor = angleCheckTile.Tint
                                Exit For
                            End If
                            i1 = i1 + xcheck
                            j1 = j1 + ycheck
                        Next
                        ' The tile's tint alpha is overridden so door markers are always opaque.
                        doorColor.A = 255
                        If roomDoor.DoorDir = GTSector.DRAW_DIRECTION.DOWN Or roomDoor.DoorDir = GTSector.DRAW_DIRECTION.UP Then
                            ' Door marker sizes are fixed pixel counts (20x11 for UP/DOWN doors,
                            ' 13x16 for side doors) and are not scaled by the zoom. Each marker is
                            ' anchored one tile up and left of the door.
                            SB.Draw(pixel, New Rectangle((roomDoor.X - 1) * MAP_ZOOM_X, (roomDoor.Y - 1) * MAP_ZOOM_Y, 20, 11), doorColor)
                        Else
                            SB.Draw(pixel, New Rectangle((roomDoor.X - 1) * MAP_ZOOM_X, (roomDoor.Y - 1) * MAP_ZOOM_Y, 13, 16), doorColor)
                        End If
                    End If

                Next

                If (room.PortalLabel IsNot Nothing) Then
                    ' VB's / is floating division, so the label sits at the room centre minus 5
                    ' tiles. The Double results are rounded when converted to the Rectangle's
                    ' integers.
                    SB.Draw(room.PortalLabel, New Rectangle((room.X + room.SizeX / 2 - 5) * MAP_ZOOM_X, (room.Y + room.SizeY / 2 - 5) * MAP_ZOOM_Y, 80, 64), Color.White)
                End If
            End If
        Next
        ' The player dot appears only on the sector that holds the player. Pixel coordinates are
        ' divided by TILE_SIZE and scaled to map space. The 80/3 by 64/3 marker (about 27x21 after
        ' rounding) is centred by subtracting half of each size.
        If forSector.AllActors.Contains(PlayerActor) Then
            Dim pc As Texture2D = GetImage("ball_standing", 0, False)
            Dim pColor As Color = PlayerActor.Sprite.Tint
            ' The phase advances only on frames when the marker is drawn.
            _playerMapFade += 0.05
            If _playerMapFade > 1 Then
                _playerMapFade = 0
            End If
            pColor.A = Math.Ceiling(_playerMapFade * 255)
            SB.Draw(pc, New Rectangle(PlayerActor.X * MAP_ZOOM_X / TILE_SIZE - 40 / 3, PlayerActor.Y * MAP_ZOOM_Y / TILE_SIZE - 32 / 3, 80 / 3, 64 / 3), pColor)
        End If

        ' The portal marker uses the same blink scheme in hot pink, on whichever sector holds
        ' TeleportSectorIndex.
        If (LoadedWorld.AllSectors.IndexOf(forSector) = LoadedWorld.TeleportSectorIndex) Then
            Dim pc As Texture2D = GetImage("ball_standing", 0, False)
            Dim pColor As Color = Color.HotPink
            _portalMapFade += 0.05
            If _portalMapFade > 1 Then
                _portalMapFade = 0
            End If
            pColor.A = Math.Ceiling(_portalMapFade * 255)
            SB.Draw(pc, New Rectangle(LoadedWorld.TeleportX * MAP_ZOOM_X / TILE_SIZE - 40 / 3, LoadedWorld.TeleportY * MAP_ZOOM_Y / TILE_SIZE - 32 / 3, 80 / 3, 64 / 3), pColor)
        End If
    End Sub

    ''' <summary>
    ''' GamePaused is set before the message opens, so the StartGame loop stops updating the world
    ''' while the help text is up. Item types not listed here show "Nothing.".
    ''' </summary>
    Public Sub ShowItemHelp(ByVal item As ITEM_TYPE)
        GamePaused = True
        Dim s As String = ""
        Select Case item
            Case ITEM_TYPE.BIG_WEAP_DASH
                s = "Dash! A quick flying attack that will throw enemies behind you. You cannot dash in water or up."
            Case ITEM_TYPE.BIG_WEAP_MULTI_SHOT
                s = "Multi Shot! A weapon that provides a shotgun-like blast."
            Case ITEM_TYPE.BIG_TELEPORTER
                s = "Teleporter! Press the P key to place a portal, and T to teleport to it. 60% health is required to place a portal, and you need to wait between placements."
            Case ITEM_TYPE.BIG_CHARGE_SHOT
                s = "Charge Shot! Hold down the mouse button to power up a special shot. Experiment with different charged shots!"
            Case ITEM_TYPE.BIG_DOUBLE_JUMP
                s = "Double Jump! Press W at the top of a jump to jump again!"
            Case ITEM_TYPE.BIG_GENERATOR
                s = "The Generator! Self-destruct sequence started! Get back to the Home Portal!"
            Case ITEM_TYPE.BIG_HEALTH_PACK
                s = "Maximum health expanded!"
            Case ITEM_TYPE.BIG_LAVA_SUIT
                s = "Lava Suit! You may now safely cross lava pits."
            Case ITEM_TYPE.BIG_MEGA_JUMP
                s = "Mega Jump! You may jump as many times as you want!"
            Case ITEM_TYPE.BIG_ROLLERBALL
                s = "Rollerball! Toggle rolling into a small ball with the S key when in an open area. You may only place bombs when rolling. You move faster while rolling."
            Case ITEM_TYPE.BIG_ROLLERBALL_JUMP
                s = "Rollerball Jump! You may now jump while rolled into a ball."
            Case ITEM_TYPE.BIG_SHIELDS
                s = "Shields! Shields will lightly protect you from projectiles."
            Case ITEM_TYPE.BIG_SWIM_SUIT
                s = "Swim suit! You may now move freely in liquids."
            Case ITEM_TYPE.BIG_WEAP_BOMB
                s = "Bomb! You may now place small stationary bombs. Collect more of these to expand capacity."
            Case ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT
                s = "Electric Shot! Weak weapon that bump enemies around."
            Case ITEM_TYPE.BIG_WEAP_FIRE_SHOT
                s = "Fire Shot! A strong, but short ranged weapon."
            Case ITEM_TYPE.BIG_WEAP_ICE_SHOT
                s = "Cold Shot! A slightly weaker weapon that will slow enemies down."
            Case ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK
                s = "Grappling Hook! Fire this onto walls to be pulled towards them. Fire again to disconnect hook. You can jump and wiggle side-to-side when hooked."
            Case ITEM_TYPE.BIG_WEAP_GRENADE
                s = "Grenade! A decently powered lobbing / bouncing weapon. Collect more of these to expand capacity."
            Case ITEM_TYPE.BIG_WEAP_MISSILE
                s = "Missile! A decently powered missile weapon. Collect more of these to expand capacity."
            Case ITEM_TYPE.BIG_WEAP_SUPER_BOMB
                s = "Super Bomb! A very powerful stationary weapon. Collect more of these to expand capacity."
            Case ITEM_TYPE.BIG_WEAP_SUPER_GRENADE
                s = "Super Grenade! A very powerful lobbing / bouncing weapon. Collect more of these to expand capacity."
            Case ITEM_TYPE.BIG_WEAP_SUPER_MISSILE
                s = "Super Missile! A very powerful missile weapon. Collect more of these to expand capacity."
            Case Else
                s = "Nothing."
        End Select
        GTMessage.ShowMessage(s)
    End Sub

    Public Sub ManageEndGame()
        ' EndGameTimer counts rendered frames at 60 per second. Shaking runs below
        ' ENDGAME_START_SHAKE = 7020 frames (1:57.00 on the label) and random explosions below
        ' ENDGAME_START_EXPLOSIONS = 3900 frames (1:05.00).
        If EndGameTimer < ENDGAME_START_SHAKE And EndGameTimer >= 0 Then
            ' The rumble cue starts once and is kept on the world, so later frames skip it and the
            ' timeout branch can stop it.
            If LoadedWorld.RumbleSound Is Nothing Then
                LoadedWorld.RumbleSound = GTEffects.GetCue("rumble")
                PlayCuedSound(LoadedWorld.RumbleSound, PlayerActor.X, PlayerActor.Y, 1, 0.5)
            End If
            ' A new shake offset is drawn with a chance of one in ENDGAME_SHAKE_CHANCE per frame.
            ' Rand.Next's upper bound is exclusive, so each axis gets -12 to 11. Between rerolls
            ' the same offset keeps being applied.
            If Rand.Next(0, ENDGAME_SHAKE_CHANCE) = 0 Then
                EndGameCOX = Rand.Next(-12, 12)
                EndGameCOY = Rand.Next(-12, 12)
            End If
            CanvasOffsetX = CanvasOffsetX + EndGameCOX
            CanvasOffsetY = CanvasOffsetY + EndGameCOY
        End If
        If EndGameTimer < ENDGAME_START_EXPLOSIONS And EndGameTimer >= 0 Then
            If Rand.Next(0, ENDGAME_EXPLOSION_CHANCE) = 0 Then
                Dim tileX, tileY As Integer
                ' Random tiles inside the current room's bounds are retried until one is not
                ' SOLID, so explosions start in open space. Sound and explosion are placed 25
                ' pixels into that tile.
                Do
                    tileX = Rand.Next(LoadedSector.CurrentRoom.X, LoadedSector.CurrentRoom.X + LoadedSector.CurrentRoom.SizeX)
                    tileY = Rand.Next(LoadedSector.CurrentRoom.Y, LoadedSector.CurrentRoom.Y + LoadedSector.CurrentRoom.SizeY)
                Loop Until LoadedSector.GetTile(tileX, tileY).Type <> TILE_TYPE.SOLID
                PlaySound("lowquickboom", (tileX * TILE_SIZE) + 25, (tileY * TILE_SIZE) + 25, 0.975, 0.5)
                GTProjectile.CauseExplosion((tileX * TILE_SIZE) + 25, (tileY * TILE_SIZE) + 25, 4, 1, WEAPON_TYPE.BOUNCY_ELECTRIC_SHOT, 0, 0, SHOT_TARGET.EVERYONE)
            End If
        End If
        ' The timer keeps decreasing after zero. The single step that lands on -1 triggers the
        ' kill branch, and further negative values drive Render's fade.
        EndGameTimer -= 1
        If EndGameTimer >= 0 Then
            SectorLabel.ForeColor = System.Drawing.Color.Coral
            ' Minutes divide frames by 3600, seconds take whole seconds mod 60, and the last field
            ' is the leftover frame count (00 to 59 at 60 frames per second), not milliseconds.
            ' For example, 3725 frames gives 1, 62 mod 60 = 2 and 5, shown as 1:02.05.
            Dim min As Integer = Math.Floor(EndGameTimer / 3600)
            Dim sec As Integer = Math.Floor(EndGameTimer / FRAME_RATE) Mod 60
            Dim msec As Integer = EndGameTimer Mod FRAME_RATE

            SectorLabel.Text = "Sector " & CStr(LoadedWorld.AllSectors.IndexOf(LoadedSector)) & ", Destruction in " + min.ToString("0") + ":" + sec.ToString("00") + "." + msec.ToString("00") + ", get to the portal!"
        ElseIf EndGameTimer = -1 Then
            PlaySound("bigdeath", PlayerActor.X, PlayerActor.Y, SOUND_VOLUME, 0.5)
            If LoadedWorld.RumbleSound IsNot Nothing Then
                LoadedWorld.RumbleSound.Stop(AudioStopOptions.AsAuthored)
                LoadedWorld.RumbleSound = Nothing
            End If
            For Each a In LoadedSector.AllActors
                a.Damage(9999999, DAMAGE_EFFECT.NONE)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The old sector's CurrentRoom is carried into the new sector. UpdateCamera then finds the
    ''' player outside it and calls SwitchRoom with a room from the previous sector, which
    ''' SwitchRoom resolves through SectorForRoom. Speeds are zeroed so momentum does not carry
    ''' through the move.
    ''' </summary>
    Public Sub MoveToNewSector(ByVal sectorIndex As Integer, ByVal NewX As Double, ByVal NewY As Double)
        Dim oldRoom As GTRoom = LoadedSector.CurrentRoom
        PlayerActor.RemoveFrom(LoadedSector)
        LoadedSector = LoadedWorld.GetSector(sectorIndex)
        PlayerActor.InsertInto(LoadedSector)
        PlayerActor.X = NewX
        PlayerActor.Y = NewY
        PlayerActor.XSpeed = 0
        PlayerActor.YSpeed = 0
        LoadedSector.CurrentRoom = oldRoom
    End Sub

    Public Sub Render()
        ' The map toggle is checked before anything else, so a press switches modes on the same
        ' frame.
        If KeyPressed(Globals.CustomKey(CUSTOM_KEY.TOGGLE_MAP)) = KEY_PRESSED Then
            MapButton_Click(Nothing, Nothing)
        End If

        If DisplayingMap Then
            Globals.GraphicsDevice.Clear(Color.Black)
            Globals.GraphicSprites.Begin(SpriteBlendMode.AlphaBlend)

            DrawMap(Globals.GraphicSprites, Me.LoadedWorld.AllSectors(MapSector))
            If KeyPressed(CustomKey(CUSTOM_KEY.MOVE_LEFT)) = KEY_PRESSED Then
                ' VB's Mod keeps the sign, so stepping left from 0 yields -1, which the next check
                ' wraps to the last sector. With 3 sectors, left from 0 goes to 2 and right from 2
                ' goes to 0.
                MapSector = (MapSector - 1) Mod LoadedWorld.AllSectors.Count
            ElseIf KeyPressed(CustomKey(CUSTOM_KEY.MOVE_RIGHT)) = KEY_PRESSED Then
                MapSector = (MapSector + 1) Mod LoadedWorld.AllSectors.Count
            End If
            If MapSector < 0 Then
                MapSector = LoadedWorld.AllSectors.Count - 1
            End If
            SectorLabel.Text = "Map of Sector " & CStr(MapSector) & " (Move left/right to change sector)"

            ' While the cursor is the cross, the mouse is polled so wheel weapon switching still
            ' works over the map. XNAMouseOld is captured after the switch so the next poll
            ' compares against this state.
            If Cursor.Current Is Cursors.Cross Then
                XNAMouse = Mouse.GetState()
                GameCanvas.Select()
                HandleWeaponSwitching()
                XNAMouseOld = Mouse.GetState()
            End If
        Else
            Globals.GraphicSprites.Begin(SpriteBlendMode.AlphaBlend)
            ' Game time advances only in the world branch, so neither counter moves while the map
            ' is open.
            GameTicks += 1
            PlayerActor.GameTime += 1

            ' Once the countdown has passed zero the background is replaced by a clear colour that
            ' moves from yellow to black. At -128 it is about halfway. The clamp keeps the Lerp
            ' amount at most 1.
            If EndGameTimer < 0 Then
                If EndGameTimer < -255 Then
                    EndGameTimer = -255
                End If
                Globals.GraphicsDevice.Clear(Color.Lerp(Color.Yellow, Color.Black, EndGameTimer / -255))
            Else
                LoadedSector.RenderBackground(Globals.GraphicSprites)
            End If
            ' ManageEndGame runs before any drawing, so this frame's shake offset applies to every
            ' object drawn below.
            If EndGame Then
                ManageEndGame()
            End If

            ' Update order is objects, items, actors, projectiles and destroyed tiles, followed by
            ' the sector's own foreground render. Later groups draw over earlier ones. Projectiles
            ' are drawn before their Update, while the other groups update first.
            For Each objectToRender As GTObject In LoadedSector.AllObjects
                objectToRender.Update()
                objectToRender.Render(Globals.GraphicSprites)
            Next
            For Each itemToRender As GTItem In LoadedSector.AllItems
                itemToRender.Update()
                itemToRender.Render(Globals.GraphicSprites)
            Next


            If LoadedWorld.TeleportSectorIndex = LoadedWorld.AllSectors.IndexOf(LoadedSector) Then
                ' The portal sprite is built lazily on first use and kept on the world. Only its
                ' fade is reapplied each frame.
                If LoadedWorld.TeleportSprite Is Nothing Then
                    LoadedWorld.TeleportSprite = New GTSprite("tile_portal", IMAGE_TYPE.SIMPLE, True)
                    LoadedWorld.TeleportSprite.UpdateSize(TILE_SIZE, TILE_SIZE)
                    LoadedWorld.TeleportSprite.Tint = Color.HotPink
                    LoadedWorld.TeleportSprite.PlayRate = 5
                End If
                LoadedWorld.TeleportSprite.Fade = 0.5
                LoadedWorld.TeleportSprite.Render(Globals.GraphicSprites, LoadedWorld.TeleportX, LoadedWorld.TeleportY, False, -1)
            End If
            ' TeleportTimer drops by one per game frame until it reaches 0.
            If LoadedWorld.TeleportTimer > 0 Then
                LoadedWorld.TeleportTimer -= 1
            End If

            For Each actorToRender As GTActor In LoadedSector.AllActors
                actorToRender.Update()
                actorToRender.Render(Globals.GraphicSprites)
            Next

            For Each projectile As GTProjectile In LoadedSector.AllProjectiles
                projectile.Render(Globals.GraphicSprites)
                projectile.Update()
            Next

            For Each tile As GTTile In LoadedSector.DestroyedTiles
                tile.UpdateDestruction(False)
            Next

            Me.LoadedSector.Render(Globals.GraphicSprites)
            ' Projectiles and actors spawned during the loops above are queued and merged only
            ' now. Adding to a List during its For Each would throw InvalidOperationException.
            If Me.LoadedSector.ProjectilesToAdd.Count > 0 Then
                For Each projAdd As GTProjectile In Me.LoadedSector.ProjectilesToAdd
                    Me.LoadedSector.AllProjectiles.Add(projAdd)
                Next
                Me.LoadedSector.ProjectilesToAdd.Clear()
            End If

            If Me.LoadedSector.ActorsToAdd.Count > 0 Then
                For Each actorAdd As GTActor In Me.LoadedSector.ActorsToAdd
                    actorAdd.InsertInto(Me.LoadedSector)
                Next
                Me.LoadedSector.ActorsToAdd.Clear()
            End If

            ' Removals are applied after the merge, so anything queued and removed in the same
            ' frame is handled in a single pass.
            Me.LoadedSector.ExpungeObjects()

            If SectorPortalUsed IsNot Nothing Then
                MoveToNewSector(SectorPortalUsed.SectorChangeIndex, SectorPortalUsed.TeleportX, SectorPortalUsed.TeleportY)
                SectorPortalUsed = Nothing
            End If
        End If

        ' Both branches called Begin, so End here closes whichever batch was opened.
        Globals.GraphicSprites.End()

        ' Exceptions from Present are swallowed so a failed present does not end the loop. When
        ' WaitFrame is positive, every WaitFrame-th tick presents a second time.
        Try
            Globals.GraphicsDevice.Present()
            If WaitFrame > 0 AndAlso GameTicks Mod WaitFrame = 0 Then
                Globals.GraphicsDevice.Present()
            End If
        Catch ex As Exception

        End Try

        ' Key states age at the end of every frame, map mode included. Released keys return to 0,
        ' and held keys with a positive state become KEY_HELD.
        For i As Integer = 0 To 256
            If KeyDown(i) = False Then
                KeyPressed(i) = 0
            Else
                If KeyPressed(i) > 0 Then
                    KeyPressed(i) = KEY_HELD
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' After this, PlayerActor, LoadedWorld and LoadedSector are Nothing and both mouse slots are
    ''' empty. The world, sector and player must be assigned again before StartGame or Render run.
    ''' </summary>
    Public Sub ResetGame()
        If Me.LoadedWorld IsNot Nothing Then Me.LoadedWorld.ResetWorld()
        EndGame = False
        EndGameTimer = 0
        SectorLabel.ForeColor = System.Drawing.Color.Gray
        PlayerActor = Nothing
        LoadedWorld = Nothing
        LoadedSector = Nothing
        ShieldStatus.Visible = False
        MouseAction(PRIMARY_ACTION) = Nothing
        MouseAction(SECONDARY_ACTION) = Nothing
        PrimaryAction.Text = "Nothing"
        SecondaryAction.Text = "Nothing"
        PrimaryAmmo.Text = "Ammo: N/A"
        SecondaryAmmo.Text = "Ammo: N/A"
        DisplayingMap = False
    End Sub

    Public Sub SwitchRoom(ByRef oldRoom As GTRoom, ByRef newRoom As GTRoom)
        ' Each room's sector is looked up separately because after MoveToNewSector the old room
        ' belongs to another sector. On the first room entered, oldRoom is Nothing and the freeze
        ' block is skipped.
        Dim forSector As GTSector = LoadedWorld.SectorForRoom(newRoom)
        Dim oldSector As GTSector = LoadedWorld.SectorForRoom(oldRoom)
        If oldRoom IsNot Nothing Then
            Dim forActorRemovals As New List(Of GTActor), forObjRemovals As New List(Of GTObject)
            ' Small items left in the room are queued for removal, so uncollected small pickups do
            ' not persist.
            For Each item As GTItem In oldSector.AllItems
                If oldRoom.InRoom(item, oldSector, False) And item.Type.ToString.Contains("SMALL") Then
                    oldSector.RemoveItems.Add(item)
                End If
            Next
            ' Actors in the room being left are frozen. A held actor is thrown at the player's
            ' position, placed in valid space and frozen, unless its sprite has IgnoreState and
            ' the move stays within one sector, in which case it stays with the player.
            For Each actor In oldSector.AllActors
                If actor Is PlayerActor Then Continue For
                If PlayerActor.HoldingObject Is actor Then
                    If actor.Sprite.IgnoreState And (forSector Is oldSector) Then Continue For
                    PlayerActor.ThrowObject(PlayerActor.X, PlayerActor.Y, False, False, True, False)
                    oldRoom.MoveObjToValidSpace(oldSector, actor, True, False)
                    actor.Freeze(oldSector)
                ElseIf oldRoom.InRoom(actor, oldSector, False) Then
                    actor.Freeze(oldSector)
                End If
            Next

            ' Applies the item removals queued above before the new room is thawed.
            oldSector.ExpungeObjects()

            ' UnFreeze reports what it thawed through the two lists. Those entries are removed
            ' from the frozen collections only after the loop, because removing inside For Each
            ' would throw.
            For Each actor In forSector.FrozenActors
                If newRoom.InRoom(actor, forSector, False) Then
                    actor.UnFreeze(forSector, forObjRemovals, forActorRemovals)
                End If
            Next
            For Each actor As GTActor In forActorRemovals
                forSector.FrozenActors.Remove(actor)
            Next
            For Each obj As GTObject In forObjRemovals
                forSector.FrozenObjects.Remove(obj)
            Next

            ' LastVisit records when the room was left, which is the clock the respawn check below
            ' reads.
            oldRoom.LastVisit = GameTicks
        End If

        ' A room is restocked when it has never been left (LastVisit 0) or more than
        ' ROOM_ENEMY_TIMEOUT ticks have passed since. The starting room and former boss rooms get
        ' no enemies but still get rocks.
        If (GameTicks - newRoom.LastVisit > ROOM_ENEMY_TIMEOUT Or newRoom.LastVisit = 0) Then
            If Not newRoom Is LoadedWorld.StartingRoom And Not newRoom.WasBossRoom Then
                ' Enemies already in the room are removed first, except the player and the held
                ' actor, so a respawn replaces them instead of adding to them.
                For Each actor In forSector.AllActors
                    If Not actor Is PlayerActor Then
                        If Not newRoom.InRoom(actor, forSector, False) Then Continue For
                        If actor Is PlayerActor.HoldingObject Then Continue For
                        actor.RemoveFrom(forSector)
                    End If
                Next
                forSector.ExpungeObjects()
                For loopat As Integer = 1 To newRoom.EnemyMaxCount
                    ' Each spawn copies a random template. Rand.Next(0, Count) picks from 0 to
                    ' Count-1, so EnemiesUsed must not be empty.
                    Dim newActor As GTActor = newRoom.EnemiesUsed(Rand.Next(0, newRoom.EnemiesUsed.Count)).Copy
                    newRoom.MoveObjToValidSpace(forSector, newActor, True, False)
                    newActor.InsertInto(forSector)
                Next
            End If
            ' Rock count is EnemyMaxCount, doubled in boss-reward rooms, plus Rand.Next(-3, 3),
            ' which is -3 to 2. For example, 4 in a boss room gives 5 to 10. A result below 1
            ' spawns no rocks.
            Dim rockCount As Integer = newRoom.EnemyMaxCount
            If newRoom.BossItemReward <> ITEM_TYPE.NONE Then
                rockCount = rockCount * 2
            End If
            rockCount = rockCount + Rand.Next(-3, 3)
            For loopat As Integer = 1 To rockCount
                Dim rock As GTActor
                ' Rock power is a fraction of the first enemy template's Power: a quarter in
                ' boss-reward rooms and 1/2.5 elsewhere. A Power of 10 gives 2.5 or 4.
                If newRoom.BossItemReward <> ITEM_TYPE.NONE Then
                    rock = GTActor.GenerateRock(forSector, newRoom.EnemiesUsed(0).Power / 4)
                Else
                    rock = GTActor.GenerateRock(forSector, newRoom.EnemiesUsed(0).Power / 2.5)
                End If
                newRoom.MoveObjToValidSpace(forSector, rock, True, False)
            Next
        End If
        ' Entering a boss room from the same sector pulls the player off the edge before the doors
        ' lock. The ElseIf chain corrects only the first violated edge, checked in the order
        ' right, top, bottom, left.
        If newRoom.BossItemReward <> ITEM_TYPE.NONE Then
            If LoadedWorld.SectorForRoom(newRoom) Is LoadedWorld.SectorForRoom(oldRoom) Then
                If PlayerActor.X > ((newRoom.X + newRoom.SizeX) - 0.5) * TILE_SIZE Then
                    PlayerActor.X = ((newRoom.X + newRoom.SizeX) - 0.5) * TILE_SIZE
                ElseIf PlayerActor.Y < (newRoom.Y + 2) * TILE_SIZE Then
                    PlayerActor.Y = (newRoom.Y + 2) * TILE_SIZE
                ElseIf PlayerActor.Y > ((newRoom.Y + newRoom.SizeY) - 1.5) * TILE_SIZE Then
                    PlayerActor.Y = ((newRoom.Y + newRoom.SizeY) - 1.5) * TILE_SIZE
                ElseIf PlayerActor.X < (newRoom.X + 1.5) * TILE_SIZE Then
                    PlayerActor.X = (newRoom.X + 1.5) * TILE_SIZE
                End If
            End If
            For Each dr As GTRoomPassage In newRoom.RoomDoors
                dr.LockDoor()
            Next
            ' Boss rooms play a random action song numbered 0 to ACTION_SONG_COUNT-1.
            Globals.PlayMusic(Rand.Next(0, ACTION_SONG_COUNT), True)
        Else
            ' Outside boss rooms the music changes only on the first room entered or when the
            ' sector changes. The sector song is never started during the end game.
            If EndGame = False And (oldSector Is Nothing Or oldSector IsNot forSector) Then
                Globals.PlayMusic(forSector.SongUsed, False)
            End If
        End If
    End Sub

    Public Sub UpdateCamera()
        If PlayerActor Is Nothing Then Exit Sub
        If LoadedSector Is Nothing Or LoadedWorld Is Nothing Then Exit Sub
        ' A room search runs only when there is no current room or the player has left it.
        ' SwitchRoom is called before CurrentRoom is reassigned, so it still receives the old
        ' room. The first matching room wins.
        If LoadedSector.CurrentRoom Is Nothing OrElse Not LoadedSector.CurrentRoom.InRoom(PlayerActor, LoadedSector, False) Then
            For Each newRoom As GTRoom In LoadedSector.AllRooms
                If newRoom.InRoom(PlayerActor, LoadedSector, False) Then
                    SwitchRoom(LoadedSector.CurrentRoom, newRoom)
                    LoadedSector.CurrentRoom = newRoom
                    LoadedSector.CurrentRoom.Explored = EXPLORED_TYPE.EXPLORED
                    ' This overwrites the end-game countdown text until ManageEndGame rewrites it
                    ' on the next frame.
                    SectorLabel.Text = "Sector " + LoadedWorld.AllSectors.IndexOf(LoadedSector).ToString
                    Exit For
                End If
            Next
        End If

        ' The view puts the player 500 pixels right of and 400 pixels below its top-left corner.
        ' It is then clamped to the room, which spans X*TILE_SIZE to (X+SizeX+1)*TILE_SIZE.
        CanvasOffsetX = PlayerActor.X - 500
        CanvasOffsetY = PlayerActor.Y - 400

        If LoadedSector.CurrentRoom Is Nothing Then Exit Sub

        If CanvasOffsetX < LoadedSector.CurrentRoom.X * TILE_SIZE Then
            CanvasOffsetX = LoadedSector.CurrentRoom.X * TILE_SIZE
        End If
        If CanvasOffsetY < LoadedSector.CurrentRoom.Y * TILE_SIZE Then
            CanvasOffsetY = LoadedSector.CurrentRoom.Y * TILE_SIZE
        End If
        ' The right and bottom clamps run last, so when a room is narrower or shorter than the
        ' canvas they win. The offset can then start before the room's left or top edge.
        If CanvasOffsetX + CANVAS_TARGET_WIDTH > (LoadedSector.CurrentRoom.X + LoadedSector.CurrentRoom.SizeX + 1) * TILE_SIZE Then
            CanvasOffsetX = ((LoadedSector.CurrentRoom.X + LoadedSector.CurrentRoom.SizeX + 1) * TILE_SIZE) - CANVAS_TARGET_WIDTH
        End If
        If CanvasOffsetY + CANVAS_TARGET_HEIGHT > (LoadedSector.CurrentRoom.Y + LoadedSector.CurrentRoom.SizeY + 1) * TILE_SIZE Then
            CanvasOffsetY = ((LoadedSector.CurrentRoom.Y + LoadedSector.CurrentRoom.SizeY + 1) * TILE_SIZE) - CANVAS_TARGET_HEIGHT
        End If
    End Sub

    ''' <summary>
    ''' Resets state, generates the world, starts in sector 0, names the player and enters the game
    ''' loop with the story message.
    ''' </summary>
    Public Sub BeginNewGame(ByVal name As String, ByRef itemsToUse As List(Of ITEM_TYPE), ByVal roomsPerItem As Integer, ByVal revealMap As Boolean, ByVal startItem As ITEM_TYPE)
        ResetGame()
        Dim newWorld As GTWorld = GTWorld.GenerateWorld(name, itemsToUse, roomsPerItem, revealMap, startItem)
        LoadedWorld = newWorld
        LoadedSector = newWorld.AllSectors(0)
        PlayerActor.Name = name
        StartGame(True)
    End Sub

    Public Sub ResetPlayer()
        ' The name is taken before ResetGame clears PlayerActor, because the game is reloaded by
        ' that name after the save.
        Dim targetName As String = PlayerActor.Name
        GameSaver.SavePlayer(LoadedWorld, PlayerActor)
        ResetGame()
        GameSaver.LoadGame(targetName)
        UpdateInfoPanel(PlayerActor)
    End Sub

    ''' <summary>
    ''' The game loop blocks and returns only after GamePlaying is cleared, for example by
    ''' FormClosing.
    ''' </summary>
    Public Sub StartGame(Optional ByVal displayStory As Boolean = False)
        GamePlaying = True
        Show()
        Focus()
        WindowState = FormWindowState.Maximized
        UpdateInfoPanel(PlayerActor)
        If displayStory Then
            GTMessage.ShowMessage(GAME_STORY)
        End If

        Do
            ' The device initialisation runs on every pass, before any drawing.
            InitDevice(Nothing, Nothing)
            GTAudioEngine.Update()

            ' The camera is updated before Render, so room switches and offsets use the positions
            ' reached at the end of the previous frame.
            UpdateCamera()
            If Not GamePaused Then
                Render()
            Else
                Globals.GraphicsDevice.Present()
            End If
            ' DoEvents delivers the queued key, mouse and close events; without it the arrays
            ' would never change and the window would freeze. Any pending save runs after the
            ' frame.
            Application.DoEvents()
            If NeedsPlayerSave Then
                GameSaver.SavePlayer(LoadedWorld, PlayerActor)
                NeedsPlayerSave = False
            End If
        Loop While GamePlaying
    End Sub

    ''' <summary>
    ''' Abilities whose type name contains _WEAP_ go to the weapon list, and all others go to the
    ''' ability list. SetAction later matches the listed display names back to abilities. The shield
    ''' label is made visible here but only ResetGame hides it.
    ''' </summary>
    Public Sub UpdateInfoPanel(ByRef actor As GTActor)
        NameLabel.Text = "Name: " + actor.Name
        WeaponList.Items.Clear()
        AbilityList.Items.Clear()
        For Each ability As GTAbility In actor.Abilities
            If ability.Type.ToString.Contains("_WEAP_") Then
                WeaponList.Items.Add(GTAbility.GetName(ability.Type))
            Else
                AbilityList.Items.Add(GTAbility.GetName(ability.Type))
                If ability.Type = ITEM_TYPE.BIG_SHIELDS Then
                    ShieldStatus.Visible = True
                End If
            End If
        Next
        UpdateWeaponInfo()
        UpdateAmmo(actor)
        UpdateHealth(actor)
        UpdateShields(actor)
    End Sub

    Public Sub UpdateWeaponInfo()
        Dim spriteColor As Color
        If MouseAction(PRIMARY_ACTION) IsNot Nothing Then
            PrimaryAction.Text = GTAbility.GetName(MouseAction(PRIMARY_ACTION).Type)
            spriteColor = GTSprite.GetWeaponTintColor(MouseAction(PRIMARY_ACTION).ProvidesWeapon)
            PWColor.BackColor = System.Drawing.Color.FromArgb(spriteColor.R, spriteColor.G, spriteColor.B)
        Else
            PrimaryAction.Text = "Nothing"
            PWColor.BackColor = BackColor
        End If
        If MouseAction(SECONDARY_ACTION) IsNot Nothing Then
            SecondaryAction.Text = GTAbility.GetName(MouseAction(SECONDARY_ACTION).Type)
            spriteColor = GTSprite.GetWeaponTintColor(MouseAction(SECONDARY_ACTION).ProvidesWeapon)
            SWColor.BackColor = System.Drawing.Color.FromArgb(spriteColor.R, spriteColor.G, spriteColor.B)
        Else
            SecondaryAction.Text = "Nothing"
            SWColor.BackColor = BackColor
        End If
    End Sub

    Public Sub UpdateShields(ByRef actor As GTActor)
        ' Shields below SHIELD_THRESHOLD = 2.75 read as 0%. Otherwise the percentage is measured
        ' against MAX_SHIELDS = 9.25: 2.75 shows 30% and 9.25 shows 100%.
        If actor.ShieldHealth >= SHIELD_THRESHOLD Then
            ShieldStatus.Text = "Shields: " + Math.Round(100 * actor.ShieldHealth / MAX_SHIELDS).ToString + "%"
            ShieldStatus.ForeColor = System.Drawing.Color.DodgerBlue
        Else
            ShieldStatus.Text = "Shields: 0%"
            ShieldStatus.ForeColor = System.Drawing.Color.Coral
        End If
    End Sub

    Public Sub UpdateHealth(ByRef actor As GTActor)
        ' CInt rounds to nearest with ties to even. For example, 17.9 of 60 health is 29.83%,
        ' which shows as 30 and colours yellow. Thresholds are 60 and above green, 30 and above
        ' yellow, otherwise orange-red.
        Dim Percent As Integer = CInt(100 * (actor.Health / actor.MaxHealth))
        If Percent >= 60 Then
            HealthPercent.ForeColor = System.Drawing.Color.LightGreen
        ElseIf Percent >= 30 Then
            HealthPercent.ForeColor = System.Drawing.Color.Yellow
        Else
            HealthPercent.ForeColor = System.Drawing.Color.OrangeRed
        End If
        HealthInfo.ForeColor = HealthPercent.ForeColor

        HealthInfo.Text = "Health: " + Math.Round(actor.Health).ToString + " / " + Math.Round(actor.MaxHealth).ToString
        HealthPercent.Text = CStr(Percent) + "%"
    End Sub


    Public Sub UpdateAmmo(ByRef actor As GTActor)
        ' A negative Count marks infinite ammo. An empty slot leaves its label unchanged.
        If MouseAction(PRIMARY_ACTION) IsNot Nothing Then
            If MouseAction(PRIMARY_ACTION).Count < 0 Then
                PrimaryAmmo.Text = "Ammo: Infinite"
            Else
                PrimaryAmmo.Text = "Ammo: " + MouseAction(PRIMARY_ACTION).Count.ToString + " / " + MouseAction(PRIMARY_ACTION).MaxCount.ToString
            End If
        End If
        If MouseAction(SECONDARY_ACTION) IsNot Nothing Then
            If MouseAction(SECONDARY_ACTION).Count < 0 Then
                SecondaryAmmo.Text = "Ammo: Infinite"
            Else
                SecondaryAmmo.Text = "Ammo: " + MouseAction(SECONDARY_ACTION).Count.ToString + " / " + MouseAction(SECONDARY_ACTION).MaxCount.ToString
            End If
        End If
    End Sub

    Public Sub WinGame()
        ' The player is taken out of the sector before the summary. Play time comes from GameTime
        ' frames, so 45000 frames at 60 per second reads as 12 minutes and 30 seconds.
        PlayerActor.RemoveFrom(LoadedSector)
        Dim min As Integer = Math.Floor(PlayerActor.GameTime / 3600)
        Dim sec As Integer = Math.Floor(PlayerActor.GameTime / FRAME_RATE) Mod 60
        Dim diffSet As String = "Normal"
        If Me.ItemDropRate = HARD_DROP_RATE Then diffSet = "Hard"
        If Me.ItemDropRate = EASY_DROP_RATE Then diffSet = "Easy"
        GTMessage.ShowMessage("You have successfully retrieved the generator! You played for " + min.ToString("0") + " minutes and " + sec.ToString("0") + " seconds. You collected " + PlayerActor.ItemsCollected.ToString("0") + " out of " + LoadedWorld.TotalItems.ToString("0") + " items (" + Math.Round(((100 * PlayerActor.ItemsCollected) / LoadedWorld.TotalItems)).ToString + "%). This world had " + LoadedWorld.TotalRooms.ToString + " rooms, played on " + diffSet + " difficulty. You died " + PlayerActor.DiedCount.ToString("0") + " time(s).")
    End Sub

    Public Sub ResizeCanvas()
        ' Resize can fire before InitializeGentrieve has created the canvas, hence the guard.
        If GameCanvas Is Nothing Then Exit Sub
        GameCanvas.Size = New Drawing.Size(Me.Size.Width * 0.8, Me.Size.Height * 0.9)
        ' The info panel sits right of the canvas with a gap of 1% of the form's width and takes
        ' 20% of that width. The exit button is pinned to the top-right of the screen's working
        ' area, and the sector label sits 3 pixels below the canvas.
        InfoPanel.Location = New Drawing.Point((GameCanvas.Location.X + GameCanvas.Width) + (Me.Size.Width * 0.01), 20)
        InfoPanel.Size = New Drawing.Size(Me.Size.Width * 0.2, Me.Size.Height * 0.9)
        InfoPanel.BackColor = Me.BackColor
        ExitGameButton.Location = New Drawing.Point(My.Computer.Screen.WorkingArea.Width() - ExitGameButton.Size.Width, 0)
        SectorLabel.Location = New Drawing.Point(GameCanvas.Location.X, (GameCanvas.Location.Y + GameCanvas.Height) + 3)

    End Sub

    ''' <summary>
    ''' Builds the canvas, audio and graphics device in that order. XNA's Mouse is bound to this
    ''' form's handle so Mouse.GetState reads relative to it. GameSaver is created only once.
    ''' </summary>
    Public Sub InitializeGentrieve()
        GameCanvas = New DBPanel
        GameCanvas.Location = New Drawing.Point(3, 20)
        GameCanvas.BorderStyle = BorderStyle.Fixed3D
        ResizeCanvas()
        Controls.Add(GameCanvas)
        InitializeAudio()
        InitDevice(Nothing, Nothing)
        CheckRefreshRate()
        Mouse.WindowHandle = Handle
        If GameSaver Is Nothing Then GameSaver = New GTFileManager
    End Sub

    ''' <summary>
    ''' Closing is cancelled: the form is hidden and the startup form shown instead. Clearing
    ''' GamePlaying ends the StartGame loop after its current pass, and the player is saved.
    ''' </summary>
    Private Sub GentrieveGame_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        StopSounds(True)
        GTMessage.ResetPlayerOnClick = False
        GTMessage.Close()
        GamePlaying = False
        If GTPlayingMusic IsNot Nothing Then GTPlayingMusic.Stop(AudioStopOptions.AsAuthored)
        Gentrieve_Startup.Show()
        Hide()
        GameSaver.SavePlayer(LoadedWorld, PlayerActor)
        e.Cancel = True
    End Sub

    Private Sub GentrieveGame_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResizeCanvas()
    End Sub

    Private Sub GentrieveGame_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPressed is set only from 0, so repeated KeyDown events from a held key do not trigger
        ' KEY_PRESSED again.
        KeyDown(e.KeyCode) = True
        If KeyPressed(e.KeyCode) = 0 Then KeyPressed(e.KeyCode) = KEY_PRESSED
    End Sub

    Public Sub GentrieveGame_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Only the held flag is cleared here; KeyPressed returns to 0 in the key ageing at the end
        ' of the next Render.
        KeyDown(e.KeyCode) = False
    End Sub

    Private Sub GentrieveGame_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                MouseDown(MOUSE_LEFT) = True
            Case Windows.Forms.MouseButtons.Right
                MouseDown(MOUSE_RIGHT) = True
        End Select
    End Sub

    Private Sub GentrieveGame_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                MouseDown(MOUSE_LEFT) = False
            Case Windows.Forms.MouseButtons.Right
                MouseDown(MOUSE_RIGHT) = False
        End Select
    End Sub

    ''' <summary>
    ''' An ability is matched to the selected list entry by display name, and the first match fills
    ''' the slot. With no selection, the first weapon is used. An empty list leaves the slot
    ''' unchanged.
    ''' </summary>
    Public Sub SetAction(ByRef act As GTActor, Optional ByVal assignToSlot As Integer = PRIMARY_ACTION)
        If WeaponList.Items.Count = 0 Then Exit Sub
        If WeaponList.SelectedIndex = -1 Then
            WeaponList.SelectedIndex = 0
        End If
        For Each ability As GTAbility In act.Abilities
            If WeaponList.SelectedItem.ToString = GTAbility.GetName(ability.Type) Then
                MouseAction(assignToSlot) = ability
                UpdateWeaponInfo()
                UpdateAmmo(act)
                act.ResetChargedShot()
                Exit For
            End If
        Next
    End Sub

    Private Sub ExitGameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitGameButton.Click
        Me.Close()
    End Sub

    Public Sub MapButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MapButton.Click
        ' MapSector is reset to the player's sector on every toggle, so the map always opens where
        ' the player is.
        MapSector = LoadedWorld.AllSectors.IndexOf(LoadedSector)
        DisplayingMap = Not DisplayingMap
        If DisplayingMap Then
            MapButton.Text = "Return to Game"
        Else
            MapButton.Text = "Display Map"
            SectorLabel.Text = "Sector " + LoadedWorld.AllSectors.IndexOf(LoadedSector).ToString
        End If
    End Sub

    Private Sub WeaponList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WeaponList.MouseDown
        ' IndexFromPoint returns -1 below the last entry, which clears the selection. SetAction
        ' then falls back to the first weapon. A left click fills the primary slot and a right
        ' click the secondary.
        WeaponList.SelectedIndex = WeaponList.IndexFromPoint(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            SetAction(PlayerActor, PRIMARY_ACTION)
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            SetAction(PlayerActor, SECONDARY_ACTION)
        End If
    End Sub

    Public Sub HandleWeaponSwitching()
        ' The list selection is re-synced to the primary weapon first. Wheel-down or the WEAPON_DOWN
        ' key moves forward, wheel-up or the WEAPON_UP key moves back, both wrapping. Only the
        ' primary slot changes.
        WeaponList.SelectedItem = PrimaryAction.Text
        ' ScrollWheelValue is cumulative, so the direction comes from comparing it with the state
        ' saved at the end of the previous poll.
        If XNAMouse.ScrollWheelValue < XNAMouseOld.ScrollWheelValue Or KeyPressed(CustomKey(CUSTOM_KEY.WEAPON_DOWN)) = KEY_PRESSED Then
            ' For example, with 3 weapons, down from index 2 wraps to 0. If the primary shows
            ' Nothing, the selection resyncs to -1, so down picks index 0 and up picks the last
            ' weapon.
            If WeaponList.SelectedIndex >= WeaponList.Items.Count - 1 Then
                WeaponList.SelectedIndex = 0
            Else
                WeaponList.SelectedIndex += 1
            End If
            SetAction(PlayerActor)
        ElseIf XNAMouse.ScrollWheelValue > XNAMouseOld.ScrollWheelValue Or KeyPressed(CustomKey(CUSTOM_KEY.WEAPON_UP)) = KEY_PRESSED Then
            If WeaponList.SelectedIndex <= 0 Then
                WeaponList.SelectedIndex = WeaponList.Items.Count - 1
            Else
                WeaponList.SelectedIndex -= 1
            End If
            SetAction(PlayerActor)
        End If
    End Sub
End Class
