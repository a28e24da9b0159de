Imports System.IO
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Audio

''' <summary>
''' Holds program-wide state: the graphics device and sprite batch, the XACT audio banks, a
''' name-keyed texture cache and the key bindings, plus tuning constants. Textures need
''' InitializeGraphics to have run first, and positional sounds need the player actor to exist.
''' </summary>
Module Globals

    Public Const GAME_STORY As String = "A robotic alien race has stolen a critical generator from our homeworld. A portal " & _
"has been opened to a quiet area near the last known location of the generator. We have sent in an advanced military humanoid robot to " & _
"retrieve this device. Safely guide the robot and return our generator!"
    Public Rand As New Random
    ''' <summary>
    ''' The first adapter in XNA's list; InitializeGraphics creates the device on it and InitDevice
    ''' resets the device against it.
    ''' </summary>
    Public XNAGraphicsAdapater As GraphicsAdapter = GraphicsAdapter.Adapters(0)
    ''' <summary>
    ''' Filled by InitializeGraphics and reused unchanged when InitDevice resets a lost device, so
    ''' both use the same back buffer settings.
    ''' </summary>
    Public presentParams As New PresentationParameters
    ''' <summary>
    ''' Declared WithEvents so InitDevice receives DeviceLost; assigning a new device in
    ''' InitializeGraphics moves that handler onto the new instance.
    ''' </summary>
    Public WithEvents GraphicsDevice As GraphicsDevice
    Public GraphicSprites As SpriteBatch
    Public XNAMouse, XNAMouseOld As MouseState

    Public NormalFont As SpriteFont
    Public GTAudioEngine As AudioEngine
    Public GTMusicWB, GTEffectsWB As WaveBank
    Public GTMusic, GTEffects As SoundBank
    Public GTPlayingMusic As Cue
    ''' <summary>
    ''' Texture cache rebuilt by LoadImages and searched by name in GetImage.
    ''' </summary>
    Private LoadedImages As New List(Of GTImage)
    ''' <summary>
    ''' Set by CheckRefreshRate: 0 at or below FRAME_RATE, otherwise derived from how far the
    ''' refresh rate exceeds it.
    ''' </summary>
    Public WaitFrame As Integer


#Region "GAME CONSTANTS"
    Public Const NORMAL_SONG_COUNT As Integer = 8
    Public Const ACTION_SONG_COUNT As Integer = 1
    Public Const BOSS_GENERATE_BADDIE As Integer = 300
    Public Const BOSS_GENERATE_BADDIE_RATIO As Double = 0.4
    Public Const BOSS_GENERATE_BADDIE_LIMIT As Integer = 4

    Public Const GENERAL_ENEMY_HEALTH_SCALE As Double = 0.8    'used to raise or lower the overall enemy health
    Public Const GENERAL_BOSS_HEALTH_SCALE As Double = 1.5

    Public Const DASH_TIME As Integer = 30
    Public Const ENEMY_MAX_HEALTH As Double = 45    'this isn't actually used, just a guideline to get sensible results
    ''' <summary>
    ''' At 60 frames per second this is 14400 frames, four minutes.
    ''' </summary>
    Public Const PORTAL_COOLDOWN As Integer = FRAME_RATE * 60 * 4   'how many frames between portals opening

    ''' <summary>
    ''' 150 pixels, three tiles of 50.
    ''' </summary>
    Public Const BG_TILE_SIZE As Integer = 3 * TILE_SIZE
    Public Const MINOR_THROW_TIME As Integer = 45
    Public Const MAXIMUM_SOUND_DISTANCE As Double = 6000
    Public Const SOUND_VOLUME As Double = 0.95
    ''' <summary>
    ''' At FRAME_RATE 60 these give 780 frames per room, 7020 frames before shaking and 3900 frames
    ''' before explosions, that is 13, 117 and 65 seconds.
    ''' </summary>
    Public Const ENDGAME_TIME_PER_ROOM As Integer = FRAME_RATE * 13
    Public Const ENDGAME_START_SHAKE As Integer = FRAME_RATE * 117
    Public Const ENDGAME_START_EXPLOSIONS As Integer = FRAME_RATE * 65
    Public Const ENDGAME_SHAKE_CHANCE As Integer = 12
    Public Const ENDGAME_EXPLOSION_CHANCE As Integer = 90
#End Region


#Region "TERRAIN GENERATION CONSTANTS"
    Public Const MIN_ROOM_SIZE_X As Integer = 19
    Public Const MIN_ROOM_SIZE_Y As Integer = 15
    Public Const HEALTH_PACK_EVERY_X_ITEMS As Integer = 2
    Public Const SECRETS_PER_ROOM As Integer = 2

    Public Const MAX_ROOM_ALLOCATE_ATTEMPTS As Integer = 50
    Public Const TRANSITION_ROOM_SIZE_X As Integer = 25
    Public Const TRANSITION_ROOM_SIZE_Y As Integer = 20
    Public Const DOOR_EDGES_BUFFER As Integer = 8
    Public Const ENEMY_DENSITY As Integer = 50  'the lower, the higher the density
    Public Const ENEMY_INCREASE_PER_ITEM As Integer = 3
    Public Const ENEMY_POWER_VARIATION As Double = 0.3
    Public Const MAX_AI_SIZE As Integer = 98
    Public Const ROOM_ENEMY_TIMEOUT As Integer = 30 * FRAME_RATE    'how long till killed enemies respawn back to full health

    ''' <summary>
    ''' Canvas target size over sector width in tiles, about 6.67 across and 5.33 down, so one full
    ''' sector spans a 1000 by 800 view.
    ''' </summary>
    Public Const MAP_ZOOM_X As Double = 1000 / SECTOR_SIZE_TILES
    Public Const MAP_ZOOM_Y As Double = 800 / SECTOR_SIZE_TILES
    Public Const EASY_DROP_RATE As Integer = 2
    Public Const NORMAL_DROP_RATE As Integer = 3
    Public Const HARD_DROP_RATE As Integer = 4
#End Region

#Region "WEAPON SPECIFIC CONSTANTS"

    Public Const FIRE_SHOT_DMG As Double = 1.5
    Public Const ELECTRIC_SHOT_DMG As Double = 0.85
    Public Const POWER_SHOT_DMG As Double = 1.125
    ''' <summary>
    ''' Evaluates to about 0.643.
    ''' </summary>
    Public Const MULTI_SHOT_DMG As Double = 0.9 / 1.4
    Public Const COLD_SHOT_DMG As Double = 1
    Public Const DASH_DAMAGE As Double = 1.25
#End Region


#Region "GAME CONSTANTS"
    Public Const KEY_PRESSED As Integer = 1
    Public Const KEY_HELD As Integer = 2
    ''' <summary>
    ''' The frame-count constants in this module are multiples of this, so changing it rescales them
    ''' all; CheckRefreshRate also compares the monitor against it.
    ''' </summary>
    Public Const FRAME_RATE As Integer = 60
    Public Const DEFAULT_PLAYRATE As Integer = 1
    ''' <summary>
    ''' InitializeGraphics fixes the back buffer at this size, and the mouse conversion helpers
    ''' scale between it and the canvas control's real size.
    ''' </summary>
    Public Const CANVAS_TARGET_WIDTH As Integer = 1000
    Public Const CANVAS_TARGET_HEIGHT As Integer = 800
    Public Const TILE_SIZE As Integer = 50
    ''' <summary>
    ''' Evaluates to 270 frames.
    ''' </summary>
    Public Const TILE_TEMP_DESTROY_TIME As Integer = FRAME_RATE * 4.5 'how many frames till can't be a spawnpoint again in case of all spawns destroyed
    Public Const SECTOR_SIZE_TILES As Integer = 150

    'Physics
    Public Const GRAVITY As Double = TILE_SIZE / 400
    ''' <summary>
    ''' Physics values scale with TILE_SIZE; at 50 this gives MAX_SPEED 6, GRAVITY 0.125 and
    ''' AIR_CONTROL 1.
    ''' </summary>
    Public Const MAX_SPEED As Double = TILE_SIZE * 12 / 100
    Public Const AIR_CONTROL As Double = TILE_SIZE / 50
    Public Const WATER_X_FRICTION As Double = 0.835
    Public Const WATER_Y_FRICTION As Double = 0.95
    Public Const WATER_X_MOVE_FRICTION As Double = 0.9

    Public Const GROUND_FRICTION As Double = 0.91
    Public Const ROLLING_FRICTION As Double = 0.94
    Public Const AIR_FRICTION As Double = 0.91

    ''' <summary>
    ''' At TILE_SIZE 50: walk speed 0.275, jump 5 and edge feathering 0.45.
    ''' </summary>
    Public Const DEFAULT_WALK_SPEED As Double = TILE_SIZE * 11 / 2000
    Public Const DEFAULT_JUMP As Double = TILE_SIZE / 10
    Public Const FEATHER_OBJECT_EDGES As Double = TILE_SIZE * 9 / 1000


    'Terrain shrapnel generation
    Public Const SHRAPNEL_MIN_SIZE As Integer = 14

    'Weapons
    Public Const SHOT_SIZE As Integer = 15
    Public Const MISSILE_SIZE As Integer = 17
    Public Const BOMB_SIZE As Integer = 15
    Public Const GRENADE_SIZE As Integer = 17
    Public Const CHARGE_SIZE As Double = 8

    ' Set mouse variables
    Public Const MOUSE_LEFT As Integer = 0
    Public Const MOUSE_RIGHT As Integer = 1

    ' Movement
    Public Const BOUNCE_AMOUNT As Double = 0.5
    Public Const LIQUID_FADE_AMOUNT As Double = 0.65

    'Objects
    Public Const DEFAULT_SHOTTIME As Integer = 150
    Public Const SMALL_ITEM_SIZE As Integer = 20
    Public Const BIG_ITEM_SIZE As Integer = 45

    Public Const PRIMARY_ACTION As Integer = 0
    Public Const SECONDARY_ACTION As Integer = 1

    'AI
    Public Const AI_MAX_SPEED As Double = 2
    Public Const AI_JUMP_RATE As Integer = FRAME_RATE * 5

    ''' <summary>
    ''' Evaluates to about 16.7.
    ''' </summary>
    Public Const LOS_STEP As Double = FRAME_RATE / 3.6        'check the Line Of Sight every X pixels

    ''' <summary>
    ''' Seventeen tiles, 850 at TILE_SIZE 50.
    ''' </summary>
    Public Const DEFAULT_LOS_DISTANCE As Double = TILE_SIZE * 17

    ' A.I. flying baddies
    Public Const FIND_NEW_FLY_POS As Integer = FRAME_RATE * 3
    Public Const FLY_POS_AREA As Double = TILE_SIZE * 5
    Public Const FLY_POS_CHECKS As Integer = 30

    'Enemy threshhold point values for when to throw an item at you when killed
    Public Const SMALL_ENEMY_THRESHOLD As Integer = 7
    Public Const MEDIUM_ENEMY_THRESHOLD As Integer = 15
    Public Const LARGE_ENEMY_THRESHOLD As Integer = 25


    'Player Size
    Public Const BUMP_DAMAGE_FACTOR As Double = 0.25

    ''' <summary>
    ''' 80 and 40 at TILE_SIZE 50, so the rolled form is half the standing size.
    ''' </summary>
    Public Const PLAYER_SIZE As Integer = TILE_SIZE * 8 / 5
    Public Const ROLL_SIZE As Integer = TILE_SIZE * 4 / 5

    'misc
    Public Const DROPS_PER_POWER As Integer = 10
    Public Const SUPER_HEALTH_HEAL As Integer = 20
    Public Const SMALL_HEALTH_HEAL As Integer = 10
    Public Const MAX_CHARGE_SHOT As Double = 4
    Public Const CHARGE_RATE As Double = 0.03
    Public Const CHARGE_THRESHOLD As Double = 2.15
    ''' <summary>
    ''' 30 frames, half a second at FRAME_RATE.
    ''' </summary>
    Public Const HOOK_LIFETIME As Integer = FRAME_RATE / 2
    Public Const TILE_SLOWING_SPEED As Double = 2

    Public Const SHIELD_THRESHOLD As Double = 2.75
    Public Const MAX_SHIELDS As Double = 9.25
    Public Const SHIELD_CHARGE_RATE As Double = 0.015

    Public Const AI_FIRE_RATE As Integer = FRAME_RATE
    Public Const JUMP_MAX_TIME As Integer = FRAME_RATE / 4 '15 frames
    ''' <summary>
    ''' Must equal the number of CUSTOM_KEY members, 16. CustomKey uses it as the array's upper
    ''' bound, giving slots 0 to 16 for enum values 0 to 15.
    ''' </summary>
    Public Const CUSTOM_KEY_COUNT As Integer = 16

#End Region

#Region "GAME GLOBALS"
    'Important game info
    Public CustomKey(CUSTOM_KEY_COUNT) As Integer

#End Region

#Region "Custom Enums"

    ''' <summary>
    ''' Each member's position is its index into CustomKey, so reordering or inserting members
    ''' changes which slot an action reads. Both key-set routines below assign all 16.
    ''' </summary>
    Public Enum CUSTOM_KEY
        JUMP
        MOVE_LEFT
        MOVE_RIGHT
        ROLLERBALL_TOGGLE
        WEAPON_UP
        WEAPON_DOWN
        FIRE_PRIMARY
        FIRE_SECONDARY
        AIM_UP
        AIM_LEFT
        AIM_RIGHT
        AIM_DOWN
        PLACE_TELEPORTER
        USE_TELEPORTER
        PICKUP_OBJECT
        TOGGLE_MAP
    End Enum

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Sets the message before showing or closing the form, then pumps the message loop so the
    ''' change paints while the caller keeps the UI thread busy loading.
    ''' </summary>
    Public Sub LoadingStatus(ByVal show As Boolean, Optional ByVal msg As String = "")
        LoadingScreen.Owner = GentrieveGame
        LoadingScreen.StatusMessage.Text = msg
        If show Then
            LoadingScreen.Show()
        Else
            LoadingScreen.Close()
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Atan2 of point 1 minus point 2 is the direction from point 2 to point 1. Adding 180 reverses
    ''' it to point 1 toward point 2 and shifts the range to above 0 up to 360. From (0,0) to (0,10)
    ''' gives Atan2(-10,0) = -90, so 90; to (10,0) gives 180 + 180 = 360 rather than 0.
    ''' </summary>
    Public Function GetAngle(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return 180 + Math.Atan2(Y1 - Y2, X1 - X2) * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Folds the raw difference into -180 to 180 with one correction, which covers inputs within
    ''' one 360-degree range, such as GetAngle results. For 350 and 10 the raw 340 becomes -20,
    ''' returned as 20 unless ignoreSign is False.
    ''' </summary>
    Public Function AngleDiff(ByVal ang1 As Double, ByVal ang2 As Double, Optional ignoreSign As Boolean = True) As Double
        'Returns the difference in angles of 2 given angles

        Dim angdiff As Double
        angdiff = ang1 - ang2

        If angdiff > 180 Then angdiff = -(360 - angdiff)
        If angdiff < -180 Then angdiff = 360 + angdiff
        If ignoreSign = True Then Return Math.Abs(angdiff)

        Return angdiff
    End Function

    Public Function Distance(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return Math.Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
    End Function

    ''' <summary>
    ''' Maps the screen cursor into canvas coordinates: offset from the canvas position, scaled by
    ''' target width over actual width, plus the scroll offset. With the canvas 500 wide the scale
    ''' is 2, so a cursor 100 pixels in lands at 200 plus CanvasOffsetX.
    ''' </summary>
    Public Function GetMousePosX() As Double
        GetMousePosX = (Cursor.Position.X - GentrieveGame.GameCanvas.Location.X) * (CANVAS_TARGET_WIDTH / GentrieveGame.GameCanvas.Size.Width) + GentrieveGame.CanvasOffsetX
    End Function

    Public Function GetMousePosY() As Double
        ' Outer width minus client width covers both side borders, so half of it is one border.
        ' The title bar is the remaining height difference after the top and bottom borders. A
        ' form 16 wider and 39 taller than its client gives border 8 and title bar 23.
        Dim clientBorderSize As Integer = (GentrieveGame.Size.Width - GentrieveGame.ClientSize.Width) / 2
        Dim titleBarSpace As Integer = GentrieveGame.Size.Height - GentrieveGame.ClientSize.Height - 2 * clientBorderSize
        GetMousePosY = (Cursor.Position.Y - GentrieveGame.GameCanvas.Location.Y - titleBarSpace - clientBorderSize) * (CANVAS_TARGET_HEIGHT / GentrieveGame.GameCanvas.Size.Height) + GentrieveGame.CanvasOffsetY
    End Function

    ''' <summary>
    ''' Inverse of GetMousePosY, from canvas coordinates back to cursor coordinates; its border and
    ''' title bar terms must stay in step with that function.
    ''' </summary>
    Public Function PosYToMouseY(ByVal y As Double) As Double
        Dim clientBorderSize As Integer = (GentrieveGame.Size.Width - GentrieveGame.ClientSize.Width) / 2
        Dim titleBarSpace As Integer = GentrieveGame.Size.Height - GentrieveGame.ClientSize.Height - 2 * clientBorderSize
        PosYToMouseY = (y - GentrieveGame.CanvasOffsetY) * (GentrieveGame.GameCanvas.Height / CANVAS_TARGET_HEIGHT) + GentrieveGame.GameCanvas.Location.Y + clientBorderSize + titleBarSpace

    End Function

    ''' <summary>
    ''' Inverse of GetMousePosX, mapping a canvas X position back to cursor X.
    ''' </summary>
    Public Function PosXToMouseX(ByVal x As Double) As Double
        PosXToMouseX = (x - GentrieveGame.CanvasOffsetX) * (GentrieveGame.GameCanvas.Width / CANVAS_TARGET_WIDTH) + GentrieveGame.GameCanvas.Location.X

    End Function

    ''' <summary>
    ''' Horizontal part of a unit step for an angle in degrees, in GetAngle's convention. For
    ''' example, ang 0 gives about 1 here and about 0 from moveToValueY, and ang 90 gives the
    ''' reverse.
    ''' </summary>
    Public Function moveToValueX(ByVal ang As Double) As Double
        Return Math.Sin((90 - ang) * 0.0174520069808)
    End Function

    Public Function moveToValueY(ByVal ang As Double) As Double
        Return Math.Cos((90 - ang) * 0.0174520069808)
    End Function


    ''' <summary>
    ''' Renders text through GDI+ into a bitmap sized by MeasureString against the game window. It
    ''' encodes that bitmap as PNG in memory and loads it into an XNA texture returned through
    ''' Texture1. The stream is rewound first because Save leaves it at the end, and GraphicsDevice
    ''' must already exist.
    ''' </summary>
    Public Sub WriteText(ByVal str As String, ByVal FontName As String, ByVal FontSize As Single, ByVal _FontStyle As FontStyle, ByVal StringColour As Brush, ByRef Texture1 As Texture2D)
        Dim NewFont As New System.Drawing.Font(FontName, FontSize, _FontStyle)
        Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(GentrieveGame.Handle)
        Dim stringSize As SizeF = gr.MeasureString(str, NewFont)
        Dim newImage As New System.Drawing.Bitmap(CInt(stringSize.Width), CInt(stringSize.Height))
        Dim g2 As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(newImage)
        g2.TextRenderingHint =
        System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        g2.DrawString(str, NewFont, StringColour, 0, 0)
        Dim ms As New MemoryStream()
        newImage.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        ms.Position = 0
        Texture1 = Texture2D.FromFile(GraphicsDevice, ms)
        g2.Dispose() : newImage.Dispose() : gr.Dispose() : NewFont.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on DeviceLost. It creates the device when none exists, resets it with the saved
    ''' parameters when it reports NotReset, and leaves other states alone.
    ''' </summary>
    Sub InitDevice(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphicsDevice.DeviceLost
        If GraphicsDevice Is Nothing Then
            InitializeGraphics()
        ElseIf GraphicsDevice.GraphicsDeviceStatus = GraphicsDeviceStatus.NotReset Then
            GraphicsDevice.Reset(presentParams, XNAGraphicsAdapater)
        End If
    End Sub

    ''' <summary>
    ''' Stops every actor's charged-shot cue at once and clears the reference; the world rumble
    ''' stops only when evenRumble is True. And does not short-circuit, so LoadedWorld is read even
    ''' when evenRumble is False.
    ''' </summary>
    Sub StopSounds(ByVal evenRumble As Boolean)
        For Each act As GTActor In GentrieveGame.LoadedSector.AllActors
            If act.ChargedShotSound IsNot Nothing Then
                act.ChargedShotSound.Stop(AudioStopOptions.Immediate)
                act.ChargedShotSound = Nothing
            End If
        Next
        If evenRumble And GentrieveGame.LoadedWorld.RumbleSound IsNot Nothing Then
            GentrieveGame.LoadedWorld.RumbleSound.Stop(AudioStopOptions.Immediate)
        End If
    End Sub
    Sub PlayMusic(ByVal musicIndex As Integer, ByVal actionMusic As Boolean)
        ' Cue names are one-based, so index 0 plays normal1 or action1, and PlayMusic(2, False)
        ' plays normal3. The previous cue stops AsAuthored, letting any authored release play out.
        musicIndex += 1
        If GTPlayingMusic IsNot Nothing Then
            GTPlayingMusic.Stop(AudioStopOptions.AsAuthored)
        End If
        Dim musicSel As String = "normal"
        If actionMusic Then musicSel = "action"
        GTPlayingMusic = GTMusic.GetCue(musicSel & musicIndex.ToString)
        GTPlayingMusic.Play()
    End Sub


    ''' <summary>
    ''' Loads fixed file names next to the executable, opening every bank against the engine, so the
    ''' engine loads first. The music wave bank uses the streaming constructor with offset 0 and
    ''' packet size 16, while effects load fully into memory.
    ''' </summary>
    Sub InitializeAudio()
        Dim currentDir As String = Path.GetDirectoryName(Application.ExecutablePath)
        GTAudioEngine = New AudioEngine(currentDir & "\gentrieve_audio.xgs")
        GTMusicWB = New WaveBank(GTAudioEngine, currentDir & "\MusicWaveBank.xwb", 0, 16)
        GTEffectsWB = New WaveBank(GTAudioEngine, currentDir & "\EffectsWaveBank.xwb")
        GTEffects = New SoundBank(GTAudioEngine, currentDir & "\EffectsSoundBank.xsb")
        GTMusic = New SoundBank(GTAudioEngine, currentDir & "\MusicSoundBank.xsb")
        GTAudioEngine.Update()

    End Sub

    ''' <summary>
    ''' Volume falls linearly with distance from the player: 100 times volumeScale times one minus
    ''' distance over 6000. At 3000 with the default 0.95 that is 47.5, and beyond 6000 nothing
    ''' plays. Each call takes a fresh cue, so plays of one sound can overlap; the cue must define
    ''' Volume and Pitch variables.
    ''' </summary>
    Public Sub PlaySound(ByVal soundName As String, ByVal XX As Double, ByVal YY As Double, Optional ByVal volumeScale As Double = Globals.SOUND_VOLUME, Optional ByVal pitchScale As Double = 0.5)
        Dim dist As Double = Distance(XX, YY, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y)
        If dist > MAXIMUM_SOUND_DISTANCE Then Exit Sub

        Dim Volume As Double = 100 * volumeScale * (1 - (dist / MAXIMUM_SOUND_DISTANCE))
        Dim s As Cue = GTEffects.GetCue(soundName)
        s.SetVariable("Volume", CSng(Volume))
        s.SetVariable("Pitch", CSng(pitchScale * 100))
        s.Play()
    End Sub

    ''' <summary>
    ''' Same falloff as PlaySound but on a cue the caller keeps, so calling it every frame tracks
    ''' distance. It starts the cue only when it is neither playing nor stopped, since a stopped
    ''' XACT cue cannot be replayed. Out of range it returns early and the cue keeps its last
    ''' volume.
    ''' </summary>
    Public Sub PlayCuedSound(ByRef soundCue As Cue, ByVal XX As Double, ByVal YY As Double, Optional ByVal volumeScale As Double = Globals.SOUND_VOLUME, Optional ByVal pitchScale As Double = 0.5)
        Dim dist As Double = Distance(XX, YY, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y)
        If dist > MAXIMUM_SOUND_DISTANCE Then Exit Sub


        Dim Volume As Double = 100 * volumeScale * (1 - (dist / MAXIMUM_SOUND_DISTANCE))
        soundCue.SetVariable("Volume", CSng(Volume))
        soundCue.SetVariable("Pitch", CSng(pitchScale * 100))
        If Not soundCue.IsPlaying And Not soundCue.IsStopped Then
            soundCue.Play()
        End If
    End Sub
    ''' <summary>
    ''' The ratio is the refresh rate over 60, minus one. At 60 Hz or less WaitFrame is 0. Declining
    ''' at 75 Hz gives ratio 0.25 and WaitFrame 4, and at 120 Hz ratio 1 and WaitFrame 1. Accepting
    ''' changes the rate and rebuilds the device without touching WaitFrame.
    ''' </summary>
    Public Sub CheckRefreshRate()
        Dim ratio As Double = (GraphicsDevice.DisplayMode.RefreshRate / FRAME_RATE) - 1
        If ratio <= 0 Then
            WaitFrame = 0
        Else
            If MsgBox("Gentrieve detected your monitor's refresh rate running at " & GraphicsDevice.DisplayMode.RefreshRate.ToString _
                          & "hz. This game runs best at 60hz. Do you want Gentrieve to automatically set it for you?", _
                      MsgBoxStyle.YesNo, "Refresh Rate Setting") = vbYes Then
                resChanger.setRefreshRate()
                InitializeGraphics()
            Else
                WaitFrame = CInt(Math.Ceiling(ratio ^ -1))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds a hardware device on the game canvas with a fixed 1000 by 800 back buffer. Any
    ''' exception is shown in a message box and the result is False.
    ''' </summary>
    Private Function InitializeGraphics() As Boolean
        Try

            presentParams.SwapEffect = SwapEffect.Discard

            presentParams.BackBufferHeight = CANVAS_TARGET_HEIGHT
            presentParams.BackBufferWidth = CANVAS_TARGET_WIDTH
            ' Disposes the sprite batch before the device it was built on.
            If GraphicsDevice IsNot Nothing Then GraphicSprites.Dispose() : GraphicsDevice.Dispose()
            GraphicsDevice = New GraphicsDevice(XNAGraphicsAdapater, DeviceType.Hardware, GentrieveGame.GameCanvas.Handle, presentParams)
            GraphicSprites = New SpriteBatch(GraphicsDevice)


            InitializeGraphics = True
        Catch ex As Exception
            MsgBox(ex.Message)
            InitializeGraphics = False
        End Try
    End Function

    ''' <summary>
    ''' Holds the texture frames of one image file. A missing file, or an extension other than .gif
    ''' or .png, leaves StoredFrames empty and Name unset; extensions match regardless of case.
    ''' </summary>
    Class GTImage
        Public StoredFrames As List(Of Texture2D)
        Public Name As String
        Sub New(ByVal imagefile As String)
            StoredFrames = New List(Of Texture2D)
            If Not File.Exists(imagefile) Then Exit Sub
            Select Case Path.GetExtension(imagefile).ToLower
                Case ".gif"
                    Dim gif As New GifImage(Image.FromFile(imagefile))
                    For i As Integer = 0 To gif.frameCount - 1
                        Dim img As Image = gif.GetFrame(i)
                        StoredFrames.Add(Globals.ConvertImageToTexture2D(img, i))
                        img.Dispose()
                    Next
                    gif.gifImage.Dispose()
                Case ".png"
                    Dim img As Image = Image.FromFile(imagefile)
                    StoredFrames.Add(Globals.ConvertImageToTexture2D(img))
                    img.Dispose()
                Case Else
                    Exit Sub
            End Select
            ' Set only after loading succeeds, so player.png is found as player.
            Name = Path.GetFileNameWithoutExtension(imagefile)
        End Sub
    End Class


    ''' <summary>
    ''' Selects the requested time frame, encodes it as PNG into memory, rewinds and hands the
    ''' stream to XNA; GraphicsDevice must exist.
    ''' </summary>
    Public Function ConvertImageToTexture2D(ByRef img As Image, Optional ByVal frame As Integer = 0) As Texture2D
        Dim ms As New MemoryStream()
        img.SelectActiveFrame(Imaging.FrameDimension.Time, frame)
        img.Save(ms, Imaging.ImageFormat.Png)
        ms.Position = 0
        Return Texture2D.FromFile(GraphicsDevice, ms)
    End Function

    ''' <summary>
    ''' Returns the first cache entry whose name matches, or Nothing. The frame index wraps with
    ''' Mod, so a running counter cycles an animation: frame 7 of a 3-frame image gives frame 1.
    ''' HasAnim is written only when passed in as True, and then reports whether the image has more
    ''' than one frame.
    ''' </summary>
    Public Function GetImage(ByVal img_needed As String, Optional ByVal frame As Integer = 0, Optional ByRef HasAnim As Boolean = False) As Texture2D
        Dim out As Texture2D = Nothing
        For Each GT As GTImage In LoadedImages
            If img_needed = GT.Name Then
                If HasAnim = True Then
                    HasAnim = (GT.StoredFrames.Count > 1)
                End If
                out = GT.StoredFrames.Item(frame Mod GT.StoredFrames.Count)
                Exit For
            End If
        Next
        Return out
    End Function

    ''' <summary>
    ''' Clears the cache and reloads from a folder beside the executable, GIFs before PNGs, so when
    ''' both share a name GetImage returns the GIF. Returns the number of entries added.
    ''' </summary>
    Public Function LoadImages(ByVal relative_directory As String) As Integer
        LoadedImages.Clear()
        Dim currentDir As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), relative_directory)
        Dim gif, png As String
        For Each gif In Directory.GetFiles(currentDir, "*.gif")
            LoadedImages.Add(New GTImage(gif))
        Next
        For Each png In Directory.GetFiles(currentDir, "*.png")
            LoadedImages.Add(New GTImage(png))
        Next
        Return LoadedImages.Count
    End Function

    ''' <summary>
    ''' Writes all 16 CUSTOM_KEY slots, storing the Keys values as integers.
    ''' </summary>
    Public Sub SetDefaultKeys()
        CustomKey(CUSTOM_KEY.JUMP) = Keys.W
        CustomKey(CUSTOM_KEY.MOVE_LEFT) = Keys.A
        CustomKey(CUSTOM_KEY.MOVE_RIGHT) = Keys.D
        CustomKey(CUSTOM_KEY.ROLLERBALL_TOGGLE) = Keys.S
        CustomKey(CUSTOM_KEY.WEAPON_UP) = Keys.Q
        CustomKey(CUSTOM_KEY.WEAPON_DOWN) = Keys.E
        CustomKey(CUSTOM_KEY.FIRE_PRIMARY) = Keys.OemSemicolon
        CustomKey(CUSTOM_KEY.FIRE_SECONDARY) = Keys.OemQuotes
        CustomKey(CUSTOM_KEY.PICKUP_OBJECT) = Keys.Space
        CustomKey(CUSTOM_KEY.USE_TELEPORTER) = Keys.T
        CustomKey(CUSTOM_KEY.PLACE_TELEPORTER) = Keys.P
        CustomKey(CUSTOM_KEY.AIM_DOWN) = Keys.K
        CustomKey(CUSTOM_KEY.AIM_LEFT) = Keys.J
        CustomKey(CUSTOM_KEY.AIM_UP) = Keys.I
        CustomKey(CUSTOM_KEY.AIM_RIGHT) = Keys.L
        CustomKey(CUSTOM_KEY.TOGGLE_MAP) = Keys.M
    End Sub

    ''' <summary>
    ''' A and D serve both movement and aiming left and right, and W and S aim up and down, so one
    ''' key can trigger two actions.
    ''' </summary>
    Public Sub SetMetroidKeys()
        CustomKey(CUSTOM_KEY.JUMP) = Keys.J
        CustomKey(CUSTOM_KEY.MOVE_LEFT) = Keys.A
        CustomKey(CUSTOM_KEY.MOVE_RIGHT) = Keys.D
        CustomKey(CUSTOM_KEY.ROLLERBALL_TOGGLE) = Keys.X
        CustomKey(CUSTOM_KEY.WEAPON_UP) = Keys.Q
        CustomKey(CUSTOM_KEY.WEAPON_DOWN) = Keys.E
        CustomKey(CUSTOM_KEY.FIRE_PRIMARY) = Keys.K
        CustomKey(CUSTOM_KEY.FIRE_SECONDARY) = Keys.L
        CustomKey(CUSTOM_KEY.PICKUP_OBJECT) = Keys.Space
        CustomKey(CUSTOM_KEY.USE_TELEPORTER) = Keys.T
        CustomKey(CUSTOM_KEY.PLACE_TELEPORTER) = Keys.P
        CustomKey(CUSTOM_KEY.AIM_DOWN) = Keys.S
        CustomKey(CUSTOM_KEY.AIM_LEFT) = Keys.A
        CustomKey(CUSTOM_KEY.AIM_UP) = Keys.W
        CustomKey(CUSTOM_KEY.AIM_RIGHT) = Keys.D
        CustomKey(CUSTOM_KEY.TOGGLE_MAP) = Keys.M
    End Sub

End Module
