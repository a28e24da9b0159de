Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
<Serializable()> _
Public Class GTActor
    Inherits GTObject

    Public Health As Double
    Public MaxHealth As Double
    ''' <summary>
    ''' NonSerialized fields come back with default values after deserialization: ShotCooldown 0,
    ''' ChargedShot 0, and the cue, hook and child sprites Nothing. PrepareShieldObjects must run
    ''' again before the actor is inserted or frozen.
    ''' </summary>
    <NonSerialized()> Public ShotCooldown As Integer
    Public Abilities As New List(Of GTAbility)
    Public Power As Integer
    <NonSerialized()> Public ChargedShot As Double
    <NonSerialized()> Public ChargedShotSound As Cue
    <NonSerialized()> Public UsingHook As GTProjectile
    Public ShieldHealth As Double
    <NonSerialized()> Public _chargeSprite As GTObject
    <NonSerialized()> Public _shieldSprite As GTObject
    Public GameTime As Long
    Public ItemsCollected As Integer
    <NonSerialized()> Public DiedCount As Integer

    ''' <summary>
    ''' -1 and 1 serve directly as the sign of the walking step and are flipped by multiplying by
    ''' -1.
    ''' </summary>
    Dim AI_walking_dir As WALKING_DIR = WALKING_DIR.LEFT
    Private triedJump As Boolean = False
    Public Enum WEAPON_POWER
        NONE = 0
        SMALL = 1
        MEDIUM = 2
        LARGE = 3
    End Enum
    Private Enum WALKING_DIR
        LEFT = -1
        RIGHT = 1
    End Enum

    ''' <summary>
    ''' This constructor skips PrepareShieldObjects and leaves both child sprites Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    'Freezes this actor and all of its children that it uses for objects
    Public Sub Freeze(ByRef sector As GTSector)
        'Set the frozen objects aside
        sector.FrozenActors.Add(Me)
        ' The child sprites are frozen with the actor so UnFreeze can restore them together.
        sector.FrozenObjects.Add(_chargeSprite)
        sector.FrozenObjects.Add(_shieldSprite)

        'Remove all the objects from the given sector
        Me.RemoveFrom(sector)
    End Sub

    'Unfreezes this actor and its children and adds them to the objects to remove from the frozen lists
    Public Sub UnFreeze(ByRef sector As GTSector, ByRef remFreezeObj As List(Of GTObject), ByRef remFreezeAct As List(Of GTActor))
        'Put the objects back into the given sector
        Me.InsertInto(sector)

        'Add the actors to remove from the frozen actor and objects lists
        remFreezeAct.Add(Me)
        ' Removal from the frozen lists is left to the caller through these lists.
        remFreezeObj.Add(_chargeSprite)
        remFreezeObj.Add(_shieldSprite)
    End Sub

    Public Function Copy() As GTActor

        ' A temporary actor with the same name and image group supplies a new sprite, an empty
        ' ability list and new child sprites, so the clone shares none of these with Me.
        ' Everything else, including AI state, comes from MemberwiseClone. The copy is not
        ' inserted into any sector.
        Dim act As GTActor = New GTActor(Me.Name, Me.Sprite.FileGroup, Me.Sprite.Type)
        Dim actr As GTActor = Me.MemberwiseClone()
        actr.Sprite = act.Sprite
        actr.Abilities = act.Abilities
        actr._chargeSprite = act._chargeSprite
        actr._shieldSprite = act._shieldSprite
        actr.Sprite.UpdateSize(Me.Sprite.TotalSizeX, Me.Sprite.TotalSizeY)

        'Add to the list
        For Each abil As GTAbility In Me.Abilities
            actr.Abilities.Add(abil)
        Next

        'Set the tint color
        If actr.Abilities.Count > 0 Then
            actr.Sprite.Tint = GTSprite.GetWeaponTintColor(actr.Abilities(0).ProvidesWeapon)
        End If

        Return actr

    End Function

    'Gives a passive ability to this actor.
    'The ability given should be powerful enough for the level generation
    Public Sub GivePassive(Optional ByVal ignoreChargeShot As Boolean = False)
        'This ability can only be a 'passive'
        'Determines if charge shot may be given as an option (for flying entities)
        Dim addNum As Integer = 0
        ' Rand.Next excludes its upper bound and the charge shot is the last case, so lowering the
        ' bound by 1 removes it. Flyers then always get shields, and walkers get mega jump or
        ' shields.
        If ignoreChargeShot Then addNum = 1
        If Me.Movement = MOVEMENT_TYPE.FLYING Then
            Select Case Rand.Next(0, 2 - addNum)
                Case 0
                    Me.AddAbility(ITEM_TYPE.BIG_SHIELDS)
                Case 1
                    Me.AddAbility(ITEM_TYPE.BIG_CHARGE_SHOT)
            End Select
        Else
            Select Case Rand.Next(0, 3 - addNum)
                Case 0
                    Me.AddAbility(ITEM_TYPE.BIG_MEGA_JUMP)
                Case 1
                    Me.AddAbility(ITEM_TYPE.BIG_SHIELDS)
                Case 2
                    Me.AddAbility(ITEM_TYPE.BIG_CHARGE_SHOT)
            End Select
        End If
    End Sub

    'Gives a new weapon type based on the strength provided
    Public Sub GiveWeapon(ByVal weap As WEAPON_POWER, ByVal skipGrenade As Boolean)
        ' WEAPON_POWER.NONE matches no case and gives nothing.
        Select Case weap
            Case WEAPON_POWER.SMALL
                Select Case Rand.Next(0, 5)
                    ' A Count of -1 marks unlimited ammo. The shot weapons here are already set to
                    ' -1 by AddAbility.
                    Case 0 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_POWER_SHOT).Count = -1
                    Case 1 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_FIRE_SHOT).Count = -1
                    Case 2 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_ICE_SHOT).Count = -1
                    Case 3 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT).Count = -1
                    Case 4 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_MULTI_SHOT).Count = -1
                End Select
            Case WEAPON_POWER.MEDIUM
                ' Grenades are offered only to actors that do not walk normally and only without
                ' skipGrenade; all others get missiles.
                If Me.Movement <> MOVEMENT_TYPE.NORMAL_WALK And Not skipGrenade Then
                    Select Case Rand.Next(0, 2)
                        Case 0 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_MISSILE).Count = -1
                        Case 1 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_GRENADE).Count = -1
                    End Select
                Else
                    Me.AddAbility(ITEM_TYPE.BIG_WEAP_MISSILE).Count = -1
                End If
            Case WEAPON_POWER.LARGE
                'This weapon can only be used by flying nor fixed robots
                If Me.Movement <> MOVEMENT_TYPE.NORMAL_WALK And Not skipGrenade Then
                    Select Case Rand.Next(0, 2)
                        Case 0 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_SUPER_MISSILE).Count = -1
                        Case 1 : Me.AddAbility(ITEM_TYPE.BIG_WEAP_SUPER_GRENADE).Count = -1
                    End Select
                Else
                    Me.AddAbility(ITEM_TYPE.BIG_WEAP_SUPER_MISSILE).Count = -1
                End If
        End Select
    End Sub

    'A function that generates a powerless actor that moves slowly and spins
    Public Shared Function GenerateRock(ByRef forSector As GTSector, ByVal MaxPower As Integer)
        ' maxSize is 68, so size ranges from 35 to 67. Power scales with size: MaxPower 10 and
        ' size 51 gives 4 × 7.5 = 30.
        Dim maxSize As Integer = Math.Floor(TILE_SIZE * 1.36)
        Dim res As GTActor
        Dim size As Integer = Rand.Next(35, maxSize)
        Select Case Rand.Next(0, 2)
            Case 0 : res = New GTActor("rock1", "rock1", IMAGE_TYPE.SIMPLE, True)
            Case 1 : res = New GTActor("rock2", "rock2", IMAGE_TYPE.SIMPLE, True)
        End Select
        'Power is 4 times as this is due to the fact that rocks bounce
        res.Power = CInt(4 * ((MaxPower * size) / maxSize))
        res.Sprite.UpdateImage()
        'Update the size
        res.Sprite.UpdateSize(size, size)
        'See if the room has a corresponding color
        If forSector.RockColor.R <> Nothing Then
            ' RockColor.R is a Byte, so comparing it with Nothing compares it with 0, and a rock
            ' color with zero red falls back to white.
            res.Sprite.Tint = forSector.RockColor
        Else
            res.Sprite.Tint = Color.White
        End If
        res.Movement = MOVEMENT_TYPE.BOUNCING
        ' Rocks always have 25 health whatever their power.
        res.MaxHealth = 25
        res.Health = res.MaxHealth
        res.InsertInto(forSector)

        Return res
    End Function

    'Generator function that allows many robots to be created.
    'The ability set on each robot depends upon the power level set to it
    Public Shared Function GenerateActor(ByRef forSector As GTSector, ByVal pwr As Integer, ByVal XX As Double, ByVal YY As Double, Optional ByVal skipAdd As Boolean = False, Optional ByVal skipGrenade As Boolean = False) As GTActor
        'Do not make a actor that is too weak. They must be useful.
        If pwr <= 0 Then Return Nothing
        ' Power 1–7 is tier 1, 8–15 tier 2, 16–25 tier 3 and 26 or more tier 4. Each tier picks a
        ' walker, flyer or fixed bot with equal odds, and each case sets both variables.
        Dim sprType As String
        Dim moveType As MOVEMENT_TYPE
        'Choose the enemy to create based on the power level
        If pwr <= SMALL_ENEMY_THRESHOLD Then
            'Tier 1 Bot Carriers
            Select Case Rand.Next(0, 3)
                Case 0 : sprType = "littlebot" : moveType = MOVEMENT_TYPE.NORMAL_WALK
                Case 1 : sprType = "securitybot" : moveType = MOVEMENT_TYPE.FLYING
                Case 2 : sprType = "fixedbot" : moveType = MOVEMENT_TYPE.FIXED
            End Select
        ElseIf pwr > SMALL_ENEMY_THRESHOLD And pwr <= MEDIUM_ENEMY_THRESHOLD Then
            'Tier 2 Bot Carriers
            Select Case Rand.Next(0, 3)
                Case 0 : sprType = "twoleg" : moveType = MOVEMENT_TYPE.NORMAL_WALK
                Case 1 : sprType = "midship" : moveType = MOVEMENT_TYPE.FLYING
                Case 2 : sprType = "fixedbot" : moveType = MOVEMENT_TYPE.FIXED
            End Select
        ElseIf pwr > MEDIUM_ENEMY_THRESHOLD And pwr <= LARGE_ENEMY_THRESHOLD Then
            'Tier 3 Bot Carriers
            Select Case Rand.Next(0, 3)
                Case 0 : sprType = "ballbot" : moveType = MOVEMENT_TYPE.NORMAL_WALK
                Case 1 : sprType = "swordship" : moveType = MOVEMENT_TYPE.FLYING
                Case 2 : sprType = "xxxbot" : moveType = MOVEMENT_TYPE.FIXED
            End Select
        Else
            'Tier 4 Bot Carriers
            Select Case Rand.Next(0, 3)
                Case 0 : sprType = "battlebot" : moveType = MOVEMENT_TYPE.NORMAL_WALK
                Case 1 : sprType = "advisor" : moveType = MOVEMENT_TYPE.FLYING
                Case 2 : sprType = "xxxbot" : moveType = MOVEMENT_TYPE.FIXED
            End Select
        End If
        'Deciding if a given actor have two images requires yet another check
        Dim res As GTActor
        ' Only battlebot uses the compound image, which processAI turns toward the player.
        If sprType = "battlebot" Then
            res = New GTActor("compoundbadguy", sprType, IMAGE_TYPE.COMPOUND)
        Else
            res = New GTActor("badguy", sprType)
        End If
        'Reset the values
        res.Power = pwr
        res.Movement = moveType
        res.MaxHealth = res.Power
        res.Health = res.Power
        'Update the size
        Dim newsize As Integer = res.Power
        'Create the abilities to give to the actor
        If Rand.Next(0, 2) = 0 Or res.Power > MEDIUM_ENEMY_THRESHOLD Or res.Movement = MOVEMENT_TYPE.FIXED Then
            'Crate a randomly powerful weapon for this robot
            If res.Power <= SMALL_ENEMY_THRESHOLD Then
                'All 7 and below robots can have small weapons
                res.GiveWeapon(WEAPON_POWER.SMALL, skipGrenade)
            ElseIf res.Power > SMALL_ENEMY_THRESHOLD And res.Power <= MEDIUM_ENEMY_THRESHOLD Then
                'Robots of 8-15 can have small or medium weapons and/or passive abilities
                Select Case Rand.Next(0, 2)
                    Case 0 : res.GiveWeapon(WEAPON_POWER.SMALL, skipGrenade) : res.GivePassive()
                    Case 1 : res.GiveWeapon(WEAPON_POWER.MEDIUM, skipGrenade)
                End Select
                'The new size due to the passive abilities given increases
                newsize = res.Power - SMALL_ENEMY_THRESHOLD + 2
            ElseIf res.Power > MEDIUM_ENEMY_THRESHOLD And res.Power <= LARGE_ENEMY_THRESHOLD Then
                'Robots of 16-25 can have medium or large weapons and/or passive abilities
                Select Case Rand.Next(0, 2)
                    Case 0 : res.GiveWeapon(WEAPON_POWER.MEDIUM, skipGrenade) : res.GivePassive(True)
                    Case 1 : res.GiveWeapon(WEAPON_POWER.LARGE, skipGrenade)
                End Select
                'The new size due to the passive abilities given increases
                newsize = res.Power - MEDIUM_ENEMY_THRESHOLD + 4
            Else
                'Robots of 26+ get small and large weapons and passive abilities
                res.GiveWeapon(WEAPON_POWER.SMALL, skipGrenade)
                res.GiveWeapon(WEAPON_POWER.LARGE, skipGrenade)
                res.GivePassive()
                'The new size due to the passive abilities given increases
                newsize = res.Power - LARGE_ENEMY_THRESHOLD + 6
            End If
            'Add a bit of armor to the enemy
            If res.Movement <> MOVEMENT_TYPE.FIXED Then
                ' Armed actors that are not fixed keep 75% of their health: power 20 gives 15.
                ' Power above 15 and fixed actors are always armed.
                res.MaxHealth *= 0.75
                res.Health = res.MaxHealth
            End If
        Else
            If res.Power > SMALL_ENEMY_THRESHOLD Then
                'This enemy is stronger. Give a passive ability instead to prevent shots from occuring too quickly
                res.GivePassive(True)
                'The new size due to the passive abilities given increases
                newsize = res.Power - SMALL_ENEMY_THRESHOLD + 2
            End If
        End If

        'Rescale newsize
        newsize = newsize * 4 + 30
        ' Size examples: unarmed power 5 gives 50; armed power 20 gives (20 - 15 + 4) × 4 + 30 =
        ' 66; armed power 42 gives 122, capped to 98.
        If newsize > MAX_AI_SIZE Then newsize = MAX_AI_SIZE
        'Fixed robots don't grow with power
        If res.Movement = MOVEMENT_TYPE.FIXED Then newsize = TILE_SIZE
        res.Sprite.UpdateSize(newsize, newsize)
        'Set the tint color
        If res.Abilities.Count > 0 Then
            res.Sprite.Tint = GTSprite.GetWeaponTintColor(res.Abilities(0).ProvidesWeapon)
        End If

        res.X = XX
        res.Y = YY

        ' With skipAdd the caller inserts the actor; processAI queues it through ActorsToAdd.
        If Not skipAdd Then res.InsertInto(forSector)

        'Return the generated GTActor
        Return res

    End Function

    'Tries to pickup the given item
    Public Sub PickupItem(ByRef item As ITEM_TYPE, Optional ByVal ignoreHelp As Boolean = False)
        'Maps the generator to the big charge shot for the user
        If item = ITEM_TYPE.BIG_GENERATOR Then
            ' The generator also grants the charge shot before the BIG_ branch below.
            Me.AddAbility(ITEM_TYPE.BIG_CHARGE_SHOT)
        End If
        'The ID of "BIG_" has pre-determined common and uncommon items
        If item.ToString.Contains("BIG_") Then
            'Play the sound effect
            PlaySound("bigitem", Me.X, Me.Y, SOUND_VOLUME, 0.5)
            ' This branch is chosen by the enum member's name containing "BIG_", so renaming
            ' ITEM_TYPE members changes how they are picked up. All other members are treated as
            ' heals or ammo.
            If Me Is GentrieveGame.PlayerActor Then
                'The player needs to save their information too!
                GentrieveGame.NeedsPlayerSave = True
                'The charge shot requires a special text to be outputted to the screen when a first time is picked up
                Dim showHelp As Boolean = True
                ' This check runs before the Select below adds the item, so a first pickup finds
                ' no match and shows help. Health packs and the generator never add an ability of
                ' their own type, so they show help on every pickup unless ignoreHelp is set.
                For Each abil In Me.Abilities
                    If abil.Type = item Then
                        showHelp = False
                        Exit For
                    End If
                Next
                'Show the help if the first time has been collected
                If showHelp And Not ignoreHelp Then
                    GentrieveGame.ShowItemHelp(item)
                End If
            End If
            'Add the ability to the actor depending on the type of ability to add
            Select Case item
                'Do special things with the following items
                'Health Pack - Increases the MaxHealth
                Case ITEM_TYPE.BIG_HEALTH_PACK
                    ' A health pack raises MaxHealth and refills health fully; ItemsCollected
                    ' still counts it.
                    Me.MaxHealth += GentrieveGame.HealthPackIncrease
                    Me.Health = Me.MaxHealth
                    If Me Is GentrieveGame.PlayerActor Then
                        GentrieveGame.UpdateHealth(Me)
                    End If
                ' Bombs add 13 to both max and count, missiles and grenades 7, and everything else
                ' AddAbility's default of 5.
                Case ITEM_TYPE.BIG_WEAP_BOMB : Me.AddAbility(item, 13, 13)
                Case ITEM_TYPE.BIG_WEAP_MISSILE : Me.AddAbility(item, 7, 7)
                Case ITEM_TYPE.BIG_WEAP_GRENADE : Me.AddAbility(item, 7, 7)
                'Generator - Ends the game
                Case ITEM_TYPE.BIG_GENERATOR
                    ' The escape timer is RoomsFromStart × 780 (13 × 60), so a room 5 away from
                    ' the start gives 3900.
                    GentrieveGame.EndGame = True
                    'Give yourself 13 seconds per room to escape
                    GentrieveGame.EndGameTimer = GentrieveGame.LoadedSector.CurrentRoom.RoomsFromStart * ENDGAME_TIME_PER_ROOM
                    PlayMusic(Rand.Next(0, ACTION_SONG_COUNT), True)
                Case Else : Me.AddAbility(item)
            End Select
            Me.ItemsCollected += 1
        Else
            'The other items are only added ammo
            'If this is health, give a special sound effect
            If item = ITEM_TYPE.SMALL_HEALTH Then
                PlaySound("smallitem", Me.X, Me.Y, SOUND_VOLUME, 0.5)
                ' Small health heals 10 and super health 20, both capped at MaxHealth by Heal.
                Me.Heal(SMALL_HEALTH_HEAL)
            ElseIf item = ITEM_TYPE.SMALL_SUPER_HEALTH Then
                PlaySound("smallitem", Me.X, Me.Y, SOUND_VOLUME, 0.5)
                Me.Heal(SUPER_HEALTH_HEAL)
            Else
                PlaySound("smallitem", Me.X, Me.Y, SOUND_VOLUME, 0.5)
                Me.AddAmmo(item)
            End If
        End If
    End Sub

    'Adds the given ability to the GTActor in question
    Public Function AddAbility(ByVal typ As ITEM_TYPE, Optional ByVal addToMax As Integer = 5, Optional ByVal addToCount As Integer = 5) As GTAbility
        Dim Abil As GTAbility = Me.GetAbility(typ)
        'If this ability doesn't exist, create a new one for them
        If Abil Is Nothing Then
            ' On first pickup addToMax sets the starting max and addToCount is not used;
            ' addToCount only adds to an existing ability.
            Abil = New GTAbility(typ, addToMax)
            Me.Abilities.Add(Abil)
        Else
            'Add the max count and/or count to it for them
            Abil.MaxCount += addToMax
            ' For unlimited weapons both counts are forced back to -1 just below, so these
            ' additions do not stick.
            Abil.Count += addToCount
        End If
        'Give the unlimited ammunition to weapons that can be powered up
        If Abil.Type = ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT Or Abil.Type = ITEM_TYPE.BIG_WEAP_FIRE_SHOT Or Abil.Type = ITEM_TYPE.BIG_WEAP_ICE_SHOT Or _
            Abil.Type = ITEM_TYPE.BIG_WEAP_POWER_SHOT Or Abil.Type = ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK Or Abil.Type = ITEM_TYPE.BIG_WEAP_MULTI_SHOT Or _
            Abil.Type = ITEM_TYPE.BIG_WEAP_DASH Then
            'Mark that this ability has unlimited ammunition
            Abil.Count = -1 : Abil.MaxCount = -1
        End If
        'Upon collecting a double jump, increase the max amount of jumps afterwards
        If Abil.Type = ITEM_TYPE.BIG_DOUBLE_JUMP And Me.MaxJumpCount < 2 Then
            ' This only raises the limit to 2, so it never lowers the 9999 from mega jump.
            Me.MaxJumpCount = 2
        End If
        If Abil.Type = ITEM_TYPE.BIG_MEGA_JUMP Then
            Me.MaxJumpCount = 9999
        End If
        If Abil.Type = ITEM_TYPE.BIG_SHIELDS Then
            ' Each shield pickup refills the shield to 9.25, the cap Update enforces.
            Me.ShieldHealth = MAX_SHIELDS
        End If

        'Update the information panel
        If Me Is GentrieveGame.PlayerActor Then
            GentrieveGame.UpdateInfoPanel(Me)
        End If
        Return Abil
    End Function

    'Removes this GTActor from the default sector
    Public Sub RemoveFrom(ByRef sector As GTSector)
        ' Removal is queued, and both child sprites always go with the actor.
        sector.RemoveActors.Add(Me)
        'Remove the attached objects in the same fashion
        sector.RemoveObjects.Add(_chargeSprite)
        sector.RemoveObjects.Add(_shieldSprite)
        'Stop the charge sound to avoid issues
        If Me.ChargedShotSound IsNot Nothing Then
            ' The cue stops immediately here, unlike the AsAuthored stop in ResetChargedShot and
            ' ChargeShot.
            Me.ChargedShotSound.Stop(AudioStopOptions.Immediate)
            Me.ChargedShotSound = Nothing
        End If
    End Sub
    'Inserts this GTActor into the given sector
    Public Sub InsertInto(ByRef sector As GTSector)
        ' The child sprites must already exist from PrepareShieldObjects; otherwise Nothing is
        ' added to AllObjects.
        sector.AllActors.Add(Me)
        'Add the attached objects in the same fashion
        sector.AllObjects.Add(_chargeSprite)
        sector.AllObjects.Add(_shieldSprite)
    End Sub

    'Determines if the given ability has been collected yet
    Public Function GetAbility(ByVal typ As ITEM_TYPE) As GTAbility
        For Each abil In Me.Abilities
            If abil.Type = typ Then
                Return abil
            End If
        Next
        Return Nothing
    End Function

    Public Sub PrepareShieldObjects()
        Me._chargeSprite = New GTObject("chargeball", SPRITE_TYPE.PRIMITIVE_CIRCLE, "", IMAGE_TYPE.SIMPLE, False)
        Me._shieldSprite = New GTObject("shield", SPRITE_TYPE.PRIMITIVE_CIRCLE, "", IMAGE_TYPE.SIMPLE, False)
        'Set the movement mode - Fixed because its position is updated within its parent object rather than on its own. It also can't be interacted with by any other entity
        Me._chargeSprite.Movement = MOVEMENT_TYPE.FIXED
        Me._chargeSprite.Sprite.Visible = False
        Me._shieldSprite.Movement = MOVEMENT_TYPE.FIXED
        Me._shieldSprite.Sprite.Visible = False
        Me._shieldSprite.Sprite.Tint = Color.DodgerBlue
    End Sub

    Private flyToX As Double
    Private flyToY As Double
    Public Sub New(ByVal actor_name As String, ByVal group_name As String, Optional ByVal img_type As IMAGE_TYPE = IMAGE_TYPE.SIMPLE, Optional ByVal _ignorestate As Boolean = False)
        MyBase.New(actor_name, SPRITE_TYPE.FULL, group_name, img_type, _ignorestate)
        Me.Health = 10
        Me.MaxHealth = Me.Health
        'Prepare the attached shield objects
        Me.PrepareShieldObjects()
    End Sub

    Public Sub Update()
        MyBase.Update()
        If Me.ShotCooldown > 0 Then Me.ShotCooldown -= 1
        'If this actor has shields, update them
        If Me.GetAbility(ITEM_TYPE.BIG_SHIELDS) IsNot Nothing Then
            'Regenerates at different quickness depending if the object is the player
            If Me Is GentrieveGame.PlayerActor Then
                ' From empty, the player regenerates to the 9.25 cap in about 617 updates and an
                ' enemy in about 1850.
                Me.ShieldHealth += SHIELD_CHARGE_RATE
            Else
                Me.ShieldHealth += 0.005
            End If
            If Me.ShieldHealth > MAX_SHIELDS Then Me.ShieldHealth = MAX_SHIELDS
            'If the object is the player, update the shield indicator
            If Me Is GentrieveGame.PlayerActor Then
                GentrieveGame.UpdateShields(Me)
            End If
            'If there is any shields active on the shield object, update those too
            If Me._shieldSprite.Sprite.Visible Then
                'Update the shield to the correct positon and size
                Me._shieldSprite.X = Me.X
                Me._shieldSprite.Y = Me.Y
                Me._shieldSprite.Sprite.UpdateSize(Me.Sprite.TotalSizeX + 10, Me.Sprite.TotalSizeY + 10)
                'Fades the image
                Me._shieldSprite.Sprite.Fade += 0.1
                ' Damage sets Fade to 0, so the shield shows for 10 updates at 0.1 each.
                If Me._shieldSprite.Sprite.Fade >= 1 Then
                    Me._shieldSprite.Sprite.Visible = False
                End If
            End If
        End If
    End Sub

    'Returns whether or not the enemy can see the object given by the ID
    Public Function CanSee(ByRef target As GTActor) As Boolean
        'This is a funciton so it can be altered in case line of sight probelms occur!
        Return GentrieveGame.LoadedSector.LineOfSight(Me.X, Me.Y, target.X, target.Y, DEFAULT_LOS_DISTANCE, False) <> TILE_TYPE.SOLID
    End Function

    'Returns whether or not this weapon can be fired due to no ammo/picked up
    Public Function FullAmmo(ByVal weaponType As WEAPON_TYPE) As Boolean
        'If the actor has the ability, return whether max ammo has been collected
        For Each abil In Me.Abilities
            ' Only the first ability providing this weapon is checked. Unlimited ammo compares -1
            ' with -1 and counts as full, and an actor without the weapon also counts as full.
            If abil.ProvidesWeapon = weaponType Then
                Return abil.Count = abil.MaxCount
            End If
        Next
        'Default to having it set to true if this actor doesn't have the weapon
        Return True
    End Function

    'Adds ammo depending on the given item collected
    Public Sub AddAmmo(ByVal item As ITEM_TYPE)
        'Try to find the type of ability that matches it up (using "close enough")
        Dim abil As GTAbility, ammo As Integer
        ' abil stays Nothing for any item not listed, so such items change nothing.
        Select Case item
            Case ITEM_TYPE.SMALL_BOMBS
                abil = Me.GetAbility(ITEM_TYPE.BIG_WEAP_BOMB) : ammo = 10
            Case ITEM_TYPE.SMALL_GRENADES
                abil = Me.GetAbility(ITEM_TYPE.BIG_WEAP_GRENADE) : ammo = 7
            Case ITEM_TYPE.SMALL_MISSILES
                abil = Me.GetAbility(ITEM_TYPE.BIG_WEAP_MISSILE) : ammo = 7
            Case ITEM_TYPE.SMALL_SUPER_BOMBS
                abil = Me.GetAbility(ITEM_TYPE.BIG_WEAP_SUPER_BOMB) : ammo = 5
            Case ITEM_TYPE.SMALL_SUPER_GRENADES
                abil = Me.GetAbility(ITEM_TYPE.BIG_WEAP_SUPER_GRENADE) : ammo = 3
            Case ITEM_TYPE.SMALL_SUPER_MISSILES
                abil = Me.GetAbility(ITEM_TYPE.BIG_WEAP_SUPER_MISSILE) : ammo = 3
        End Select
        If abil IsNot Nothing Then
            abil.Count += ammo
            ' Example: missiles at 5 of 7 plus 7 are capped at 7.
            If abil.Count > abil.MaxCount Then abil.Count = abil.MaxCount
            'Update the information panel
            If Me Is GentrieveGame.PlayerActor Then
                GentrieveGame.UpdateAmmo(Me)
            End If
        End If ' Otherwise, do nothing
    End Sub

    'Prepares this actor for a new, fresh charged shot (new shooting sound created, incresed speed/power output)
    Public Sub ResetChargedShot()
        Me._chargeSprite.Sprite.Visible = False
        ' 1 is the uncharged baseline that ChargeShot counts up from.
        Me.ChargedShot = 1
        If Me.ChargedShotSound IsNot Nothing Then
            Me.ChargedShotSound.Stop(AudioStopOptions.AsAuthored)
            Me.ChargedShotSound = Nothing
        End If
    End Sub

    'Charges the projectile for the ability that was passed in. When shoot = True, fires the projectile at the given 
    'target position
    Public Sub ChargeShot(ByRef abil As GTAbility, ByVal shoot As Boolean, ByVal targetX As Double, ByVal targetY As Double, Optional ByVal chargeMultiplier As Double = 1)
        'If no ability was given (null object), stop right away
        If abil Is Nothing Then Exit Sub
        'If charge shot cannot be done, then stop.
        If Me.IsRolling Then Call Me.ResetChargedShot()
        'A fully charged shot can be only done on weapons
        If abil.ProvidesWeapon = WEAPON_TYPE.FIRE_SHOT Or abil.ProvidesWeapon = WEAPON_TYPE.ICE_SHOT Or abil.ProvidesWeapon = WEAPON_TYPE.ELECTRIC_SHOT Or _
            abil.ProvidesWeapon = WEAPON_TYPE.NORMAL_SHOT Or abil.ProvidesWeapon = WEAPON_TYPE.MULTI_SHOT Then
            ' Only these five shot weapons charge, and only when the actor owns BIG_CHARGE_SHOT. A
            ' rolling actor is reset above but may start charging again in the same call.
            If Me.GetAbility(ITEM_TYPE.BIG_CHARGE_SHOT) Is Nothing Then Exit Sub
            'If not shooting, charge the shot. Else, shoot the charged shot at the place provided
            If Not shoot Then
                'The maximum shot power is 4.
                If Me.ChargedShot < MAX_CHARGE_SHOT Then
                    ' ChargedShot runs from 1, the uncharged value ResetChargedShot sets, up to 4,
                    ' rising by 0.03 × chargeMultiplier per call. At multiplier 1 it takes 39
                    ' calls to reach 2.15 and 100 calls to reach 4.
                    Me.ChargedShot += CHARGE_RATE * chargeMultiplier
                    'Bound the charge shot
                    If Me.ChargedShot > MAX_CHARGE_SHOT Then Me.ChargedShot = MAX_CHARGE_SHOT
                End If
                'Make the charge shot visible (and unpassable by projectiles) if it reaches a certain size (2.15+)
                If Me.ChargedShot >= CHARGE_THRESHOLD Then
                    ' 2.15 is the same threshold used for firing below and in processAI; under it
                    ' the charge is neither shown nor fireable. The sprite diameter is 15 +
                    ' (charge - 1) × 8, which is 24.2 at 2.15 and 39 at full charge.
                    Me._chargeSprite.Sprite.Visible = True
                    Me._chargeSprite.X = GTProjectile.GetFirePositionX(Me, targetX, targetY)
                    Me._chargeSprite.Y = GTProjectile.GetFirePositionY(Me, targetX, targetY)
                    'The size grows with the charge of the shot
                    Me._chargeSprite.Sprite.UpdateSize(SHOT_SIZE + ((Me.ChargedShot - 1) * CHARGE_SIZE), SHOT_SIZE + ((Me.ChargedShot - 1) * CHARGE_SIZE))
                    'Tint the charge to the weapon's color
                    Me._chargeSprite.Sprite.Tint = GTSprite.GetWeaponTintColor(abil.ProvidesWeapon)
                    'Bound the fade to begin at full brightness
                    If Me._chargeSprite.Sprite.Fade < 0.5 Then Me._chargeSprite.Sprite.Fade = 1
                    'Play the sound forming up
                    If Me.ChargedShotSound Is Nothing Then
                        Me.ChargedShotSound = GTEffects.GetCue("chargeshot")
                        PlayCuedSound(Me.ChargedShotSound, Me.X, Me.Y, SOUND_VOLUME, 0.1)
                    Else
                        ' The last argument rises with the charge, from about 0.58 at 2.15 to 1.0
                        ' at 4. The cue is created once and reused until the shot is fired or
                        ' reset.
                        PlayCuedSound(Me.ChargedShotSound, Me.X, Me.Y, SOUND_VOLUME, 0.1 + (0.9 * (Me.ChargedShot / MAX_CHARGE_SHOT)))
                    End If
                End If
            Else
                'Make sure the shot is at least begun to be formed. Otherwise don't do anything
                If Me.ChargedShot >= CHARGE_THRESHOLD Then
                    'Turn off the charged shot
                    Me._chargeSprite.Sprite.Visible = False
                    ' Releasing below 2.15 fires nothing, but the charge is still set back to 1
                    ' further down, so an early release throws the charge away.
                    If Me.ChargedShotSound IsNot Nothing Then Me.ChargedShotSound.Stop(AudioStopOptions.AsAuthored)
                    Me.ChargedShotSound = Nothing
                    'Shoot the actual projectile
                    If Me Is GentrieveGame.PlayerActor Then
                        'Fire an everyone charged shot
                        GTProjectile.Fire(Me, abil, targetX, targetY, Me.ChargedShot, 0, 0, SHOT_TARGET.EVERYONE, True, False)
                    Else
                        'Fire an enemy charged shot
                        GTProjectile.Fire(Me, abil, targetX, targetY, Me.ChargedShot, 0, 0, SHOT_TARGET.PLAYER, True, False)
                    End If
                End If
            End If
            'Reset the charge shot - Just in case!
            If shoot Then
                Me.ChargedShot = 1
            End If
        End If
    End Sub

    'Handles the tiles which are going to be touched by the player
    Private _usePortal As Boolean
    Public Sub HandleTileFlags(ByRef topTiles As List(Of GTTile), ByRef bottomTiles As List(Of GTTile), ByRef leftTiles As List(Of GTTile), ByRef rightTiles As List(Of GTTile))
        Dim solidTiles As New List(Of GTTile)
        Dim lastSeen As Boolean = True
        'Only add the tiles from the top/bottom/left/right that are going in that direction. We don't want to damage the player when they're traveling careless towards a spike path
        If Me.YSpeed <= 0 Then
            ' The bottom list and the tile under the actor's centre are always checked; top, left
            ' and right only when moving toward them. Zero XSpeed includes both sides.
            solidTiles.AddRange(topTiles.ToArray)
        End If
        If Me.XSpeed <= 0 Then
            solidTiles.AddRange(leftTiles.ToArray)
        End If
        If Me.XSpeed >= 0 Then
            solidTiles.AddRange(rightTiles.ToArray)
        End If
        solidTiles.AddRange(bottomTiles.ToArray)
        solidTiles.Add(GentrieveGame.LoadedSector.GetTile(Me.X, Me.Y))
        For Each tl As GTTile In solidTiles
            ' The refill reads and writes PlayerActor, not Me, so whichever actor calls this on
            ' the portal tile refills the player.
            If tl Is GentrieveGame.LoadedWorld.PortalTile Then
                'Fill up the players ammo/health
                Dim somethingWasDone As Boolean = False
                If GentrieveGame.PlayerActor.Health < GentrieveGame.PlayerActor.MaxHealth Then
                    GentrieveGame.PlayerActor.Health = GentrieveGame.PlayerActor.MaxHealth
                    somethingWasDone = True
                End If
                For Each Abil As GTAbility In GentrieveGame.PlayerActor.Abilities
                    If Abil.ProvidesWeapon = WEAPON_TYPE.BOMB Or Abil.ProvidesWeapon = WEAPON_TYPE.MISSILE Or Abil.ProvidesWeapon = WEAPON_TYPE.GRENADE Then
                        ' Only abilities providing BOMB, MISSILE or GRENADE are refilled.
                        If Abil.Count < Abil.MaxCount Then Abil.Count = Abil.MaxCount : somethingWasDone = True
                    End If
                Next
                'Play the testification that ammo has been filled up
                If somethingWasDone Then
                    PlaySound("portalvisit", Me.X, Me.Y, SOUND_VOLUME, 0.5)
                    GentrieveGame.UpdateAmmo(GentrieveGame.PlayerActor)
                    GentrieveGame.UpdateHealth(GentrieveGame.PlayerActor)
                End If
                'Win the game if the game has met the winning conditions
                If GentrieveGame.EndGame Then
                    PlaySound("portalvisit", Me.X, Me.Y, SOUND_VOLUME, 0.5)
                    'Reset the game - Player Wins!
                    GentrieveGame.WinGame()
                End If
            End If
            'See if the seed flags say to damage or change sectors...
            If tl.Fade > 0 And tl.Type <> TILE_TYPE.LIQUID Then
                'An exception to the rules: Liquids (lava/water) interact by completely filling the tile (shouldn't count as solid when swimming... only when walking)

            Else
                ' Reached when the tile's Fade is 0 or the tile is liquid.
                Select Case tl.Flags
                    ' A damaging tile takes 10% of MaxHealth per touch, so MaxHealth 40 loses 4.
                    ' It is skipped while this actor's Fade is nonzero from an earlier hit, and
                    ' liquid damaging tiles do nothing with the lava suit.
                    Case TILE_FLAG.DAMAGING
                        'If this is a vacuume tile, use the lava suit to protect! (it only works on vacuume)
                        If tl.Type = TILE_TYPE.LIQUID And Me.GetAbility(ITEM_TYPE.BIG_LAVA_SUIT) IsNot Nothing Then

                        Else
                            'Make sure the player isn't in the process of damaging
                            If Me.Sprite.Fade <> 0 Then Continue For
                            'Do damage on the actor for this tile (not solid damage!)
                            Call Me.Damage(Me.MaxHealth * 0.1, DAMAGE_EFFECT.WIGGLE)
                        End If
                    Case TILE_FLAG.SECTOR_CHANGING
                        ' Touching any sector-changing tile in a call keeps the latch set.
                        ' _usePortal clears only on a call that touches none, so standing on the
                        ' tile sets SectorPortalUsed once.
                        lastSeen = False ' No reset in the portal used system flag
                        If (Me Is GentrieveGame.PlayerActor) And Not Me._usePortal Then
                            ' Only the player changes sectors, and an active hook is destroyed
                            ' first.
                            If Me.UsingHook IsNot Nothing Then Me.UsingHook.DestroyProjectile()
                            Me._usePortal = True
                            GentrieveGame.SectorPortalUsed = tl
                        End If
                End Select
            End If
        Next
        'Toggle the usePortal back to false if this tile was last actually seem!
        If lastSeen And Me._usePortal Then
            Me._usePortal = False
        End If
    End Sub

    'Handles the AI for the actor. Checks for shooting potential, picking up obstacles, and more!
    Public Sub processAI(ByRef topTiles As List(Of GTTile), ByRef bottomTiles As List(Of GTTile), ByRef leftTiles As List(Of GTTile), ByRef rightTiles As List(Of GTTile))
        'Don't do anything if this is a constant sprite state change..
        If Me.Sprite.IgnoreState Then Exit Sub ' Don't need to process AI for something (is a particle effect of some sort). That's not an actor

        'First, start by doing the AI for the weapons that are owned
        Dim hasWeapon As Boolean = False
        For Each abil As GTAbility In Me.Abilities
            'If this person has a weapon, either charge the weapon or want to shoot it
            If abil.ProvidesWeapon <> WEAPON_TYPE.NONE AndAlso abil.ProvidesWeapon <> WEAPON_TYPE.GRAPPLINGHOOK Then
                ' The grappling hook is not counted as a weapon here, so a hook-only flyer is
                ' treated as unarmed by the retarget rule below.
                hasWeapon = True
                'Look for a chargeable shot
                Dim canChargeShot As Boolean = (abil.ProvidesWeapon = WEAPON_TYPE.ELECTRIC_SHOT Or abil.ProvidesWeapon = WEAPON_TYPE.FIRE_SHOT Or _
                    abil.ProvidesWeapon = WEAPON_TYPE.ICE_SHOT Or abil.ProvidesWeapon = WEAPON_TYPE.NORMAL_SHOT)
                'First, find out the base odds of firing the weapon in the first place... Then, increase them or decrease them by weapon type
                Dim chanceToFire As Integer = AI_FIRE_RATE
                If abil.ProvidesWeapon = WEAPON_TYPE.MISSILE Or abil.ProvidesWeapon = WEAPON_TYPE.GRENADE Then
                    ' chanceToFire is an Integer, so 60 × 2.25 stores 135 and 60 × 3.5 stores 210.
                    ' Each weapon rolls 1 in that number per update, so an actor with several
                    ' weapons fires more often.
                    chanceToFire *= 2.25
                ElseIf abil.ProvidesWeapon = WEAPON_TYPE.SUPERGRENADE Or abil.ProvidesWeapon = WEAPON_TYPE.SUPERMISSILE Then
                    chanceToFire *= 3.5
                End If
                'Otherwise, try to do damage to them! (they're 60 to 1 odds - cooldown was added when adding ammo - and can see them!)
                If GentrieveGame.PlayerActor.Health > 0 And Rand.Next(0, chanceToFire) = 0 AndAlso CanSee(GentrieveGame.PlayerActor) Then
                    ' Getting here needs a living player, a won roll and line of sight. Because of
                    ' AndAlso, CanSee runs only after the roll succeeds.
                    If Me.ChargedShot >= CHARGE_THRESHOLD And canChargeShot Then
                        Me.ChargeShot(abil, True, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y)
                    Else
                        GTProjectile.Fire(Me, abil, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y, 1, 0, 0, SHOT_TARGET.PLAYER, True, False)
                    End If
                Else
                    If canChargeShot Then
                        'See if it's possible to charge the shot (if no freeze timer!)
                        If Me.ChargedShot >= CHARGE_THRESHOLD Or GentrieveGame.PlayerActor.FrozenTimer = 0 Or abil.ProvidesWeapon <> WEAPON_TYPE.ICE_SHOT Then
                            ' Charging is skipped only when all three hold: the weapon is
                            ' ICE_SHOT, the player is already frozen, and the charge is under
                            ' 2.15. Every chargeable weapon adds to the one shared ChargedShot, so
                            ' two such weapons charge twice as fast.
                            Me.ChargeShot(abil, False, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y)
                        End If
                    End If
                End If
            End If
        Next

        'If this actor has a two-direction image, look at the direction the enemy is at
        If Me.Sprite.Type = IMAGE_TYPE.COMPOUND Then
            Me.LookAt(GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y)
        End If

        'Stop here if the player is currently holidng this object or this object is currently getting thrown
        If GentrieveGame.PlayerActor.HoldingObject Is Me Or Me.JustThrownBy IsNot Nothing Then Exit Sub

        'Do the AI for the object... detect surrounding obstacles and change direction if needed... don't if there's a lot of actors around
        'First, get an accurate view of the obstacles around the person... maybe
        Dim hasSolidSides As Boolean = False
        Dim hasSolidTopBottom As Boolean = False
        ' Side and ceiling checks run only when topTiles is given, and then the left and right
        ' lists must not be Nothing. A side counts only when it lies in the current walking
        ' direction.
        If topTiles IsNot Nothing Then
            For Each tl As GTTile In leftTiles
                If (IsSolid(tl)) And AI_walking_dir = WALKING_DIR.LEFT Then
                    hasSolidSides = True
                End If
            Next
            For Each tl As GTTile In rightTiles
                If (IsSolid(tl)) And AI_walking_dir = WALKING_DIR.RIGHT Then
                    hasSolidSides = True
                End If
            Next
            For Each tl As GTTile In topTiles
                If (IsSolid(tl)) Then
                    hasSolidTopBottom = True
                End If
            Next
        End If
        'Afterwards handle the AI based on Movement Style, weapons found and more
        Select Case Me.Movement
            Case MOVEMENT_TYPE.NORMAL_WALK
                Dim canJump As Boolean = (Distance(Me.X, Me.Y, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y) > 300)
                'Walking is different in detecting whether or not the person needs to move, needs to turn around, needs to jump, etc.
                '1. Detects of he is standing next to an obstacle in front of him... if so turn around
                '2. If he isn't standing near to an object in front of him and has at least something below him (isn't flying)...
                '  -If he gets within 300 pixels of the player, have him move toward the player and jump whenever he can
                ' Else - have him jump periodically but randomly
                Dim jumpCheckGap As Boolean = False
                ' True when walking toward the player or level with it on X, False when walking
                ' away.
                Dim isBehindOfPlayer As Boolean = If(GentrieveGame.PlayerActor.X > Me.X And Me.AI_walking_dir = WALKING_DIR.LEFT Or GentrieveGame.PlayerActor.X < Me.X And Me.AI_walking_dir = WALKING_DIR.RIGHT, False, True)
                '3. If there is a hole in the ground before the player, jump through the hole or eventually turn around
                'Do search to try to find if there is a gap beneath the player
                For Each tl As GTTile In bottomTiles
                    ' Tile columns are converted to X units as MyX × 50, taking tiles as 50 wide.
                    ' A gap counts only for a non-solid bottom tile ahead of the actor while it is
                    ' standing.
                    If tl.Type <> TILE_TYPE.SOLID And Me.State = OBJECT_STATE.STANDING And ((Me.AI_walking_dir = WALKING_DIR.RIGHT And tl.MyX * TILE_SIZE > Me.X) Or (Me.AI_walking_dir = WALKING_DIR.LEFT And tl.MyX * TILE_SIZE + TILE_SIZE < Me.X)) Then
                        jumpCheckGap = True
                        Exit For
                    End If
                Next

                'By default, don't move. Then, move if any obstacle is detected as needing to move based on the AI!
                Me.Move(Me.AI_walking_dir * DEFAULT_WALK_SPEED, 0, False)
                'If the person has noticed a hole in the ground, turn around if the playerDist is above 150 pixels or he is next to the person
                If jumpCheckGap And (Not isBehindOfPlayer Or canJump Or Me.GetBoundries(BOUNDRY.BOTTOM) > GentrieveGame.PlayerActor.Y) Then
                    ' Walking away from the player, being more than 300 away, or having its bottom
                    ' below the player's Y makes the actor turn at a gap instead of entering it.
                    Me.AI_walking_dir = Me.AI_walking_dir * -1
                End If
                'If the person has noticed the player is above him, that he is falling, he is not using a jump block, and can jump...
                If (Me.State = OBJECT_STATE.FALLING Or Me.State = OBJECT_STATE.SWIMMING) And GentrieveGame.PlayerActor.Y > Me.Y And Not isBehindOfPlayer And Not canJump Then
                    Me.AI_walking_dir = Me.AI_walking_dir * -1
                End If
                'If the person has noticed the player is in the room, then don't let him fall from gravity.
                '  If he is falling upwards, the player is not further than 70 pixels away from him AND here is solid ground above him, reset jump count!
                If hasSolidTopBottom Then Me.JumpsUsed = MaxJumpCount
                'Otherwise, jump away if the player is in the room, if the person CAN JUMP AWAY directly/backwards, there is no obstacles directly in front ot him or 
                '  the player isn't within 120 pixels of him.
                '  **(Occasionally, randomly jump away when the player tries to get near to him)
                If hasSolidSides Or Rand.Next(0, AI_JUMP_RATE) = 0 Or (Me.JumpsUsed > 0 And Me.YSpeed < 0) Then
                    ' The 1 in 300 roll triggers a turn or jump now and then even with no wall
                    ' ahead. Under a solid ceiling JumpsUsed was just set to MaxJumpCount, so once
                    ' YSpeed is positive this reads the actor as out of jumps and turns it.
                    If Not isBehindOfPlayer Or Me.MaxJumpCount = 0 Or (Me.MaxJumpCount <= Me.JumpsUsed And Me.YSpeed > 0) Then
                        Me.AI_walking_dir *= -1 ' Turn around
                    ElseIf Me.State = OBJECT_STATE.STANDING Or Me.YSpeed >= 0 Then
                        Me.Jump(DEFAULT_JUMP, True)
                    ElseIf GentrieveGame.PlayerActor.Y < Me.Y Then
                        Me.Jump(DEFAULT_JUMP, False)
                    End If
                End If
            Case MOVEMENT_TYPE.FLYING
                'Fly directly at them - Move directly towards them. Basically, flies in the direction the player is in...
                '  They aim for the ceiling or ground whenever possible
                If (flyToX = 0 And flyToY = 0) Or Rand.Next(0, FIND_NEW_FLY_POS) = 0 Or (Me.XSpeed = 0 And Me.YSpeed = 0) Or GentrieveGame.LoadedSector.GetTile(flyToX, flyToY).Type = TILE_TYPE.LIQUID _
                    Or Not hasWeapon And Distance(Me.X, Me.Y, flyToX, flyToY) < 50 Then
                    ' New target when there is none yet, on a 1 in 180 roll, when stopped, when
                    ' the target tile is liquid, or when unarmed and within 50 of it. And binds
                    ' tighter than Or, so the distance test applies only to unarmed actors.
                    Dim shots As Integer = 0
                    Do
                        ' Offsets run from -250 to 249. A spot is accepted when it has line of
                        ' sight to the player and from the actor; after 31 tries the last sample
                        ' is kept even if blocked.
                        flyToX = Me.X + Rand.Next(-FLY_POS_AREA, FLY_POS_AREA)
                        flyToY = Me.Y + Rand.Next(-FLY_POS_AREA, FLY_POS_AREA)
                        If GentrieveGame.LoadedSector.LineOfSight(flyToX, flyToY, GentrieveGame.PlayerActor.X, GentrieveGame.PlayerActor.Y, DEFAULT_LOS_DISTANCE, False) <> TILE_TYPE.SOLID _
                            AndAlso GentrieveGame.LoadedSector.LineOfSight(Me.X, Me.Y, flyToX, flyToY, DEFAULT_LOS_DISTANCE, False) <> TILE_TYPE.SOLID Then
                            Exit Do
                        End If
                        shots += 1 : If shots > FLY_POS_CHECKS Then Exit Do
                    Loop
                End If
                'Move toward the target direction with a slow speed
                Dim moveToAngle As Double = GetAngle(Me.X, Me.Y, flyToX, flyToY)
                Me.Move(moveToValueX(moveToAngle) * DEFAULT_WALK_SPEED, moveToValueY(moveToAngle) * DEFAULT_WALK_SPEED, False)
                If GentrieveGame.PlayerActor.X > Me.X Then
                    Me.Sprite.UpdateDirection(SpriteEffects.FlipHorizontally, IMAGE_SECTION.TOP)
                Else
                    Me.Sprite.UpdateDirection(SpriteEffects.None, IMAGE_SECTION.TOP)
                End If
        End Select
        'Afterwards adds objects randomly if this enemy can drop items
        '....Don't need to worry about the rest as it can't shoot, nor do any AI...
        If Me.Movement = MOVEMENT_TYPE.BOUNCING Or Me.Movement = MOVEMENT_TYPE.FIXED Then
            'They can only drop items if they can drop items (Room's final item type isn't none) and the room can have more enemies (having <4 enemies in it), Maximum of 1 drop rate / 5 seconds
            If GentrieveGame.LoadedSector.CurrentRoom.BossItemReward <> ITEM_TYPE.NONE AndAlso Rand.Next(0, BOSS_GENERATE_BADDIE) = 0 AndAlso GentrieveGame.LoadedSector.CurrentRoom.ActorsInRoom(False) < BOSS_GENERATE_BADDIE_LIMIT Then
                'This object is allowed to be created. Now create it at the location that was given
                'The power level is 40% the current power level of the room.
                Dim pwr As Double = Math.Floor(GentrieveGame.LoadedSector.CurrentRoom.EnemiesUsed(0).Power * BOSS_GENERATE_BADDIE_RATIO)
                ' The new actor gets 40% of the power of the room's first enemy, floored, with a
                ' minimum of 2: power 20 gives 8 and power 4 gives 2. The minimum also keeps
                ' GenerateActor from returning Nothing.
                If pwr < 2 Then pwr = 2
                Dim newActor As GTActor
                Do
                    ' skipAdd is True, so rejected fixed bots are never inserted. Each try has a 1
                    ' in 3 chance of a fixed bot, and submerged rooms pass skipGrenade.
                    newActor = GTActor.GenerateActor(GentrieveGame.LoadedSector, pwr, Me.X, Me.Y, True, If(GentrieveGame.LoadedSector.CurrentRoom.IsSubmerged = LIQUID_SUBMERGE.NONE, False, True))
                Loop Until newActor.Movement <> MOVEMENT_TYPE.FIXED 'Do NOT make fixed bots be dropped --- they are sucky gifts!
                'Update the generated actor for optimal drop
                newActor.Sprite.UpdateSize(45, 45)
                'Add it to the list of actors to add
                GentrieveGame.LoadedSector.ActorsToAdd.Add(newActor)
            End If
        End If

        'Check to see if the player touched you while the player was alive. If so, damage him up! Ignores things that use no damage (ex. fire bots)
        Dim touchedPlayer As Boolean = (GentrieveGame.PlayerActor.Sprite.Fade = 0 And CheckCollision(GentrieveGame.PlayerActor)) AndAlso Me.JustThrownBy Is Nothing
        If touchedPlayer And Me.HoldingObject Is Nothing And Not GentrieveGame.PlayerActor.DashThrow Then
            ' Example: MaxHealth 15 deals 4. Touch damage also needs the player's Fade at 0, this
            ' actor neither thrown nor holding anything, and the player not dash-throwing.
            GentrieveGame.PlayerActor.Damage(Math.Ceiling(Me.MaxHealth * BUMP_DAMAGE_FACTOR), DAMAGE_EFFECT.WIGGLE)
        End If

        ' Make sure not to go out of bounds when walking...
        If Me.XSpeed > AI_MAX_SPEED Then Me.XSpeed = AI_MAX_SPEED
        If Me.XSpeed < -AI_MAX_SPEED Then Me.XSpeed = -AI_MAX_SPEED
        ' YSpeed is clamped only for flyers, so walkers and bouncers keep their full jump and fall
        ' speeds.
        If Me.Movement = MOVEMENT_TYPE.FLYING Then
            If Me.YSpeed > AI_MAX_SPEED Then Me.YSpeed = AI_MAX_SPEED
            If Me.YSpeed < -AI_MAX_SPEED Then Me.YSpeed = -AI_MAX_SPEED
        End If
    End Sub

    'Heal the Actor by the given amount (Cannot heal above maxHealth)
    Public Sub Heal(ByVal amount As Double)
        Me.Health += amount
        'Make sure not to auto-heal!
        If Me.Health > Me.MaxHealth Then Me.Health = Me.MaxHealth
        If Me Is GentrieveGame.PlayerActor Then
            GentrieveGame.UpdateHealth(Me)
        End If
    End Sub

    'Damages the GTActor in question (returns true if dead)
    Public Function Damage(ByVal amount As Double, Optional ByVal effect As DAMAGE_EFFECT = DAMAGE_EFFECT.NONE) As Boolean
        'See if this actor doesn't have an active shield..
        If Me.ShieldHealth >= SHIELD_THRESHOLD Then
            'They do! Use up that shield before anything happens!
            Dim backupAMT As Double = amount
            'Minus the current shield using up health
            amount -= Me.ShieldHealth
            ' The shield soaks damage only while ShieldHealth is at least 2.75 (0.25 × 11). The
            ' hit and the shield then each lose the other's old value. Example: a shield of 9.25
            ' taking 4 leaves amount at -5.25 and the shield at 5.25, so no health is lost; taking
            ' 12 leaves 2.75 damage and an empty shield.
            Me.ShieldHealth -= backupAMT
            If Me.ShieldHealth <= 0 Then
                Me.ShieldHealth = 0
            End If
            'Show the shield for a bit
            Me._shieldSprite.Sprite.Visible = True
            Me._shieldSprite.Sprite.Fade = 0
            Me._shieldSprite.X = Me.X
            Me._shieldSprite.Y = Me.Y
            PlaySound("shieldhit", Me.X, Me.Y, SOUND_VOLUME, 0.5)
        Else
            ' Any hit that lands while the shield is below 2.75 drops it to 0, so regeneration in
            ' Update starts over. The player needs about 184 updates at 0.015 to get back to 2.75.
            Me.ShieldHealth = 0
        End If
        'If their is any remaining amount of damage, do that too!
        If amount <= 0 Then Return False
        ' A hit the shield fully absorbs returns before Sprite.Fade is set, so it opens no
        ' recovery window.
        Me.Health -= amount
        If Me.Health < 0 Then Me.Health = 0
        PlaySound("damage", Me.X, Me.Y, SOUND_VOLUME, 0.5)
        If Me Is GentrieveGame.PlayerActor Then
            GentrieveGame.UpdateHealth(Me)
        End If
        ' A nonzero Fade after a hit acts as the recovery window. HandleTileFlags skips damaging
        ' tiles while this actor's Fade is not 0, and processAI skips touch damage while the
        ' player's Fade is not 0.
        Me.Sprite.Fade = 1 ' Turn on the fade of the device --- for color changing of device
        'Destroy the actor if it dies and ... set off this actor's explosion
        If Me.Health = 0 Then
            ' Health was clamped to 0 above, so this exact test catches every lethal hit. A 60 ×
            ' 60 sprite gives an explosion value of 8 and offsets of 13.5 and 30.
            GTProjectile.CauseExplosion(Me.X, Me.Y, (Me.Sprite.TotalSizeX + Me.Sprite.TotalSizeY) / 15, 0, WEAPON_TYPE.METAL_SHRAPNEL, Me.Sprite.TotalSizeX * FEATHER_OBJECT_EDGES / 2, Me.Sprite.TotalSizeY / 2, SHOT_TARGET.NOBODY)
            If Not Me.Sprite.IgnoreState Then
                'Only drop objects and drain batteries if the object actually existed...
                GTItem.GenerateItemsFromDeadActor(Me)
            End If
            Me.ResetChargedShot() 'Deactivate the charged shot (also deactivates the sound!)
            If Me.HoldingObject IsNot Nothing Then Me.ThrowObject(Me.X, Me.Y, False, False, False, False)
            If Me.UsingHook IsNot Nothing Then Me.UsingHook.DestroyProjectile()
            ' RemoveFrom only queues this actor and its child sprites, so the rest of this method
            ' still runs against the loaded sector.
            Me.RemoveFrom(GentrieveGame.LoadedSector)
            If Me.Power >= MEDIUM_ENEMY_THRESHOLD Then
                PlaySound("bigdeath", Me.X, Me.Y, SOUND_VOLUME, 0.5)
            Else
                PlaySound("smalldeath", Me.X, Me.Y, SOUND_VOLUME, 0.5)
            End If
            'If this object is the last object of the room, the drop chunks of the room number name!
            Me.DiedCount += 1
            'Drop the chunks of the name if the room only had the player and this object in it - only move this on with no items in the room
            If GentrieveGame.LoadedSector.CurrentRoom.BossItemReward <> ITEM_TYPE.NONE AndAlso GentrieveGame.LoadedSector.CurrentRoom.ActorsInRoom(False) = 2 And Not Me.Sprite.IgnoreState And Not Me Is GentrieveGame.PlayerActor Then
                'Drop the item that will allow the entry into the new area!
                GTItem.GenerateItem(GentrieveGame.LoadedSector, GentrieveGame.LoadedSector.CurrentRoom.BossItemReward, Me.X, Me.Y)
                ' Clearing the reward makes this drop happen only once. It also stops rocks and
                ' fixed bots in processAI from spawning more enemies in this room, since they need
                ' a reward other than NONE.
                GentrieveGame.LoadedSector.CurrentRoom.BossItemReward = ITEM_TYPE.NONE
                'Unlock the doors in the room since this was the last (boss) robot to die
                GentrieveGame.LoadedSector.CurrentRoom.WasBossRoom = True
                For Each room As GTRoomPassage In GentrieveGame.LoadedSector.CurrentRoom.RoomDoors
                    room.UnlockDoor()
                Next
                'Setting the WasBossRoom triggers the sectors to change to the current sector's music!
                PlayMusic(GentrieveGame.LoadedSector.SongUsed, False)
            End If
            'Show the sorry message indicating something has been destroyed
            If Me Is GentrieveGame.PlayerActor Then
                'The news flash 
                GTMessage.ResetPlayerOnClick = True
                If Not GentrieveGame.EndGame Then
                    GTMessage.ShowMessage("Your military robot has been destroyed. A new one is being prepared at the portal...")
                Else
                    GTMessage.ShowMessage("Your military robot has been destroyed and you have lost the generator. Please try again!")
                End If
            End If
            'The actor is dead
            Return True
        Else
            Select Case effect
                Case DAMAGE_EFFECT.SLOW
                    'The object is frozen for how much damage was taken from it
                    If Me Is GentrieveGame.PlayerActor Then
                        'Simply decrease his speed when moving
                        Me.XSpeed /= 2
                        Me.YSpeed /= 2
                    Else
                        'Make the object completely freeze in place and then start to move again
                        Me.XSpeed = 0
                        Me.YSpeed = 0
                    End If
                    'Only have it frozen if does more than 3.75 points of damage at a time!
                    If amount >= 0.75 * 5 And Me.Power <= LARGE_ENEMY_THRESHOLD Then
                        'Make a freezing sound which is disabled as movement is disabled
                        PlaySound("freeze", Me.X, Me.Y, SOUND_VOLUME, 0.5)
                        ' Example: 5 damage gives a FrozenTimer of 300. Actors above power 25 are
                        ' slowed but never frozen.
                        Me.FrozenTimer = amount * FRAME_RATE
                    End If
                Case DAMAGE_EFFECT.WIGGLE
                    'Shake the player!
                    Me.XSpeed += Rand.Next(-10, 10) / 4
                    Me.YSpeed += Rand.Next(-2, 8) / 4
                Case DAMAGE_EFFECT.ZAP
                    'Move to a random place in the room
                    If amount >= 3.15 And Me.Power <= LARGE_ENEMY_THRESHOLD And Not Me Is GentrieveGame.PlayerActor Then
                        GentrieveGame.LoadedSector.CurrentRoom.MoveObjToValidSpace(GentrieveGame.LoadedSector, Me, True, False)
                    Else
                        If Me Is GentrieveGame.PlayerActor Then
                            Me.XSpeed += Rand.Next(-10, 10) / 4
                            If amount > 3.15 Then
                                Me.YSpeed = 5
                            Else
                                Me.YSpeed += Rand.Next(-2, 8) / 4
                            End If
                        Else
                            'Also make them throw the object that they're holding
                            Me.ThrowObject(Rand.Next(Me.X - 100, Me.X + 100), Rand.Next(Me.Y - 100, Me.Y + 100), True, True, False, False)
                        End If
                    End If
            End Select
        End If
        Return False
    End Function
End Class
