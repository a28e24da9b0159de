''' <summary>
''' Creates, moves and ends every shot, thrown or placed weapon, shrapnel piece and grappling hook.
''' Fire is the one entry point: it checks the owner's cooldown, roll state and the ability's ammo,
''' then builds a projectile set up for the weapon type. It aims the projectile from the owner's
''' fire position, or from XX/YY when there is no owner, and queues it in the loaded sector's
''' ProjectilesToAdd. Each call to Update runs one step: it pins or pulls a hook, ages the
''' projectile, reacts to a tile hit and checks actors, passing any hit to RegisterHitWith. Each
''' ending path goes through DestroyProjectile, which frees the owner's hook slot, spawns explosion
''' shrapnel through CauseExplosion (which itself calls Fire with no owner) and queues removal.
''' </summary>
Public Class GTProjectile
    Inherits GTObject

    ''' <summary>
    ''' Shared ability used as the weapon source for ownerless explosions and for MULTI_SHOT's
    ''' sub-shots; each user sets ProvidesWeapon just before calling Fire, so that field holds
    ''' whatever the last user set.
    ''' </summary>
    Private Shared dummyAbility As New GTAbility(ITEM_TYPE.NONE, -1)
    ''' <summary>
    ''' Fires Count ownerless pieces of explosionType, each starting at (XX,YY) plus a random offset
    ''' of up to scatterX/scatterY and aimed at a random point within ±1000 of the centre, so each
    ''' piece flies in an effectively random direction. Damage is passed as Fire's damageMultiplier,
    ''' so shrapnel size and damage scale with it. Every piece is fired without sound.
    ''' </summary>
    Public Shared Sub CauseExplosion(XX As Double, YY As Double, Count As Integer, Damage As Double, Optional explosionType As WEAPON_TYPE = WEAPON_TYPE.SHRAPNEL, Optional scatterX As Integer = 0, Optional scatterY As Integer = 0, Optional trgt As SHOT_TARGET = SHOT_TARGET.EVERYONE)
        dummyAbility.ProvidesWeapon = explosionType

        For k As Integer = 0 To Count - 1
            Fire(Nothing, dummyAbility, XX + Rand.Next(-1000, 1000), YY + Rand.Next(-1000, 1000), Damage, XX + Rand.Next(-scatterX, scatterX), YY + Rand.Next(-scatterY, scatterY), trgt, False, False)
        Next
    End Sub
    ''' <summary>
    ''' Pushes the spawn point from the actor's centre toward the target by 37.5% of the sprite's
    ''' total width; e.g. if moveToValueX gives 1 for the aim angle, a 32-wide sprite fires from 12
    ''' units to the right.
    ''' </summary>
    Public Shared Function GetFirePositionX(ByRef actor As GTActor, targetX As Double, targetY As Double) As Double
        Return actor.X + moveToValueX(GetAngle(actor.X, actor.Y, targetX, targetY)) * (actor.Sprite.TotalSizeX * 0.375)
    End Function
    Public Shared Function GetFirePositionY(ByRef actor As GTActor, targetX As Double, targetY As Double) As Double
        Return actor.Y + moveToValueY(GetAngle(actor.X, actor.Y, targetX, targetY)) * (actor.Sprite.TotalSizeY * 0.375)
    End Function
    ''' <summary>
    ''' Returns the new projectile, or Nothing when none was spawned: no ability, owner on cooldown,
    ''' owner rolling with anything but a bomb, hook retraction, no ammo, DASH, or MULTI_SHOT (whose
    ''' sub-shots come from recursive calls). XX/YY are the start point only when own is Nothing.
    ''' Ammo is spent before the weapon switch, so DASH and MULTI_SHOT still use one.
    ''' </summary>
    Public Shared Function Fire(ByRef own As GTActor, useAbility As GTAbility, targetX As Double, targetY As Double, Optional damageMultiplier As Double = 1, Optional XX As Double = 0, Optional YY As Double = 0, Optional trgt As SHOT_TARGET = SHOT_TARGET.EVERYONE, Optional playSound As Boolean = True, Optional ignoreKeyboardAim As Boolean = False) As Object
        If useAbility Is Nothing Then
            Return Nothing
        End If

        ' Owner checks come before ammo is touched, so a blocked shot costs nothing.
        If own IsNot Nothing Then
            If own.ShotCooldown > 0 Then
                Return Nothing
            End If
            If own.IsRolling And Not (useAbility.ProvidesWeapon = WEAPON_TYPE.BOMB Or useAbility.ProvidesWeapon = WEAPON_TYPE.SUPERBOMB) Then
                Return Nothing
            End If

            ' For the player, a nonzero horizontal keyboard aim replaces the given target with a
            ' point offset from the player; only KeyboardAimX is tested. Sub-shots pass
            ' ignoreKeyboardAim so their spread targets are kept.
            If own Is GentrieveGame.PlayerActor And Not GentrieveGame.KeyboardAimX = 0 And Not ignoreKeyboardAim Then
                targetX = GentrieveGame.PlayerActor.X + GentrieveGame.KeyboardAimX
                targetY = GentrieveGame.PlayerActor.Y + GentrieveGame.KeyboardAimY
            End If
        End If

        ' Firing the hook while one is out retracts it: DestroyProjectile clears UsingHook, and no
        ' ammo is spent.
        If useAbility.ProvidesWeapon = WEAPON_TYPE.GRAPPLINGHOOK And own IsNot Nothing Then
            If own.UsingHook IsNot Nothing Then
                own.UsingHook.DestroyProjectile()
                Return Nothing
            End If
        End If

        ' Count 0 means empty; a negative Count passes this check and is never decremented, so it
        ' acts as unlimited.
        If useAbility.Count = 0 Then
            Return Nothing
        End If

        If useAbility.Count > 0 Then
            useAbility.Count -= 1
        End If

        Dim projToFire As GTProjectile = Nothing

        Dim Bouncy As Boolean
        Dim weapon As WEAPON_TYPE = useAbility.ProvidesWeapon
        ' Bouncy electric shots use the electric case with BOUNCING movement. Type is later taken
        ' from weapon, so on a hit they zap like ELECTRIC_SHOT; the ability keeps its own type.
        If weapon = WEAPON_TYPE.BOUNCY_ELECTRIC_SHOT Then
            Bouncy = True
            weapon = WEAPON_TYPE.ELECTRIC_SHOT
        End If

        Dim Speed As Double
        Select Case weapon
            ' DASH throws the owner itself toward the target and spawns no projectile.
            Case WEAPON_TYPE.DASH
                If own IsNot Nothing Then
                    own.ShotCooldown = 90
                    own.ThrowObject(targetX, targetY, True, True, False, True)

                End If
                Return Nothing
            Case WEAPON_TYPE.MUTLI_SUB_SHOT
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                ' Charged size grows linearly: SHOT_SIZE + (multiplier − 1) × CHARGE_SIZE, so a
                ' multiplier of 1 gives exactly SHOT_SIZE and 3 adds two CHARGE_SIZE steps. The
                ' other charged shots below use the same formula.
                projToFire.Sprite.UpdateSize(SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE), SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE))
                Speed = 11.25 / 1.5
                projToFire.IgnoreMaxSpeed = True
                projToFire.Damage = damageMultiplier * MULTI_SHOT_DMG
                projToFire.Movement = MOVEMENT_TYPE.FLYING
            Case WEAPON_TYPE.MULTI_SHOT
                ' MULTI_SHOT fires MUTLI_SUB_SHOT pieces through dummyAbility: one at the target
                ' with the full multiplier, and two at the same distance rotated 10 degrees either
                ' side with multiplier 1.
                dummyAbility.ProvidesWeapon = WEAPON_TYPE.MUTLI_SUB_SHOT
                Dim ang As Double = GetAngle(own.X, own.Y, targetX, targetY)
                Dim dist As Double = Distance(own.X, own.Y, targetX, targetY)

                Fire(own, dummyAbility, own.X + moveToValueX(ang - 10) * dist, own.Y + moveToValueY(ang - 10) * dist, 1, 0, 0, trgt, False, True)
                Fire(own, dummyAbility, targetX, targetY, damageMultiplier, 0, 0, trgt, False, True)
                Fire(own, dummyAbility, own.X + moveToValueX(ang + 10) * dist, own.Y + moveToValueY(ang + 10) * dist, 1, 0, 0, trgt, False, True)
                ' Above a multiplier of 3, 11 more pieces ring the owner at i × 360/11 degrees
                ' (about 32.7 apart), each at the target distance.
                If damageMultiplier > 3 Then
                    For i As Integer = 0 To 10
                        Fire(own, dummyAbility, own.X + moveToValueX(i * (360 / 11)) * dist, own.Y + moveToValueY(i * (360 / 11)) * dist, 1, 0, 0, trgt, False, True)
                    Next
                End If

                ' Cooldown is set only after all the sub-calls, and the sub-shot case sets none;
                ' if it were set first, each recursive Fire would stop at the cooldown check.
                If own IsNot Nothing Then
                    own.ShotCooldown = 15
                End If

                If playSound Then
                    Globals.PlaySound("multishot", own.X, own.Y, SOUND_VOLUME, 0.5 / damageMultiplier)
                End If

                Return Nothing
            Case WEAPON_TYPE.GRAPPLINGHOOK
                ' The hook is drawn as a line from its head to (X2,Y2); Update re-pins that end to
                ' the owner every step. Storing it in own.UsingHook is what lets the next Fire
                ' retract it and lets DestroyProjectile release it.
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_LINE)
                projToFire.Damage = 0
                projToFire.LifeTime = HOOK_LIFETIME
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                Speed = 9
                projToFire.IgnoreMaxSpeed = True
                projToFire.X2 = own.X
                projToFire.Y2 = own.Y
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                    own.UsingHook = projToFire
                End If

                If playSound Then
                    Globals.PlaySound("hookshot", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If
            ' Smoke is a slow, harmless, short-lived puff; missiles spawn it through
            ' CauseExplosion with SHOT_TARGET.NOBODY, so it never checks actors.
            Case WEAPON_TYPE.SMOKE
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(11, 11)
                Speed = 0.25
                projToFire.Damage = 0
                projToFire.LifeTime = 30
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            ' Water and lava deal no damage; their Type is what tile.TryToDestroy receives when
            ' they touch a tile.
            Case WEAPON_TYPE.WATER
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(11, 11)
                Speed = 3
                projToFire.Damage = 0
                projToFire.LifeTime = 45
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            Case WEAPON_TYPE.LAVA
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(11, 11)
                Speed = 3
                projToFire.Damage = 0
                projToFire.LifeTime = 45
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            Case WEAPON_TYPE.METAL_SHRAPNEL
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(11, 11)
                Speed = MAX_SPEED
                projToFire.Damage = 0
                projToFire.LifeTime = Rand.Next(60, 120)
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            Case WEAPON_TYPE.SHRAPNEL
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                ' Shrapnel size is SHOT_SIZE times the explosion's Damage, with SHRAPNEL_MIN_SIZE
                ' as the floor, and each piece's damage equals that multiplier; e.g. a super bomb
                ' passes 1.5, so each of its pieces deals 1.5.
                Dim SizeShrapnel As Double = SHOT_SIZE * damageMultiplier
                If SizeShrapnel < SHRAPNEL_MIN_SIZE Then
                    SizeShrapnel = SHRAPNEL_MIN_SIZE
                End If
                projToFire.Sprite.UpdateSize(SizeShrapnel, SizeShrapnel)
                Speed = MAX_SPEED
                projToFire.Damage = damageMultiplier
                projToFire.BounceAmount = 2 / 1.6
                projToFire.LifeTime = 30 * 1.5
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            ' Bomb and super-bomb shrapnel are built exactly like SHRAPNEL and differ only in
            ' Type, which sets the tint and what tile.TryToDestroy receives.
            Case WEAPON_TYPE.BOMB_SHRAPNEL
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                Dim SizeShrapnel As Double = SHOT_SIZE * damageMultiplier
                If SizeShrapnel < SHRAPNEL_MIN_SIZE Then
                    SizeShrapnel = SHRAPNEL_MIN_SIZE
                End If
                projToFire.Sprite.UpdateSize(SizeShrapnel, SizeShrapnel)
                Speed = MAX_SPEED
                projToFire.Damage = damageMultiplier
                projToFire.BounceAmount = 2 / 1.6
                projToFire.LifeTime = 30 * 1.5
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            Case WEAPON_TYPE.SUPER_BOMB_SHRAPNEL
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                Dim SizeShrapnel As Double = SHOT_SIZE * damageMultiplier
                If SizeShrapnel < SHRAPNEL_MIN_SIZE Then
                    SizeShrapnel = SHRAPNEL_MIN_SIZE
                End If
                projToFire.Sprite.UpdateSize(SizeShrapnel, SizeShrapnel)
                Speed = MAX_SPEED
                projToFire.Damage = damageMultiplier
                projToFire.BounceAmount = 2 / 1.6
                projToFire.LifeTime = 30 * 1.5
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 24
                End If
            Case WEAPON_TYPE.NORMAL_SHOT
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE), SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE))
                Speed = 11.25 / 1.5
                projToFire.IgnoreMaxSpeed = True
                ' Damage is multiplier × the element's base constant, so damage grows linearly
                ' with charge while size grows in CHARGE_SIZE steps.
                projToFire.Damage = damageMultiplier * POWER_SHOT_DMG
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                If own IsNot Nothing Then
                    own.ShotCooldown = 15
                End If
                If playSound Then
                    Globals.PlaySound("normalshot", own.X, own.Y, SOUND_VOLUME, 0.5 / damageMultiplier)
                End If
            Case WEAPON_TYPE.ICE_SHOT
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE), SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE))
                Speed = 11.25 / 1.5
                projToFire.IgnoreMaxSpeed = True
                projToFire.Damage = damageMultiplier * COLD_SHOT_DMG
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                If own IsNot Nothing Then
                    own.ShotCooldown = 14
                End If
                If playSound Then
                    Globals.PlaySound("iceshot", own.X, own.Y, 0.8075, 0.5 / damageMultiplier)
                End If
            Case WEAPON_TYPE.FIRE_SHOT
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE), SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE))
                Speed = 11.25 / 1.5
                projToFire.IgnoreMaxSpeed = True
                ' Among the charged shots, only fire shots get a fixed LifeTime; the others fall
                ' back to DEFAULT_SHOTTIME below.
                projToFire.LifeTime = 50
                projToFire.Damage = damageMultiplier * FIRE_SHOT_DMG
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                If own IsNot Nothing Then
                    own.ShotCooldown = 15
                End If
                If playSound Then
                    Globals.PlaySound("fireshot", own.X, own.Y, SOUND_VOLUME, 0.5 / damageMultiplier)
                End If
            Case WEAPON_TYPE.ELECTRIC_SHOT
                projToFire = New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE)
                projToFire.Sprite.UpdateSize(SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE), SHOT_SIZE + ((damageMultiplier - 1) * CHARGE_SIZE))
                Speed = 11.25 / 1.5
                projToFire.IgnoreMaxSpeed = True
                projToFire.Damage = damageMultiplier * ELECTRIC_SHOT_DMG

                If Bouncy Then
                    projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                Else
                    projToFire.Movement = MOVEMENT_TYPE.FLYING
                End If
                If own IsNot Nothing Then
                    own.ShotCooldown = 15
                End If

                If playSound Then
                    Globals.PlaySound("electricshot", own.X, own.Y, SOUND_VOLUME, 0.5 / (damageMultiplier))
                End If
            Case WEAPON_TYPE.MISSILE

                projToFire = New GTProjectile(SPRITE_TYPE.FULL, "missile")
                projToFire.Sprite.UpdateSize(MISSILE_SIZE, MISSILE_SIZE)
                Speed = MAX_SPEED
                projToFire.Damage = 5 * damageMultiplier
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                If own IsNot Nothing Then
                    own.ShotCooldown = 40
                End If
                If playSound Then
                    Globals.PlaySound("missileshot", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If
            Case WEAPON_TYPE.SUPERMISSILE
                projToFire = New GTProjectile(SPRITE_TYPE.FULL, "missile")
                projToFire.Sprite.UpdateSize(21, 21)
                Speed = MAX_SPEED
                projToFire.Damage = 12.5 * damageMultiplier
                projToFire.Movement = MOVEMENT_TYPE.FLYING
                If own IsNot Nothing Then
                    own.ShotCooldown = 75
                End If
                If playSound Then
                    Globals.PlaySound("supermissileshot", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If
            Case WEAPON_TYPE.BOMB
                projToFire = New GTProjectile(SPRITE_TYPE.FULL, "bomb")
                projToFire.Sprite.UpdateSize(BOMB_SIZE, BOMB_SIZE)
                ' Bombs get zero speed and FIXED movement, so they stay at the owner's position
                ' until they expire or touch an actor, and DestroyProjectile then explodes them.
                Speed = 0
                projToFire.Damage = 3.5 * damageMultiplier
                projToFire.Movement = MOVEMENT_TYPE.FIXED
                If own IsNot Nothing Then
                    own.ShotCooldown = 30
                End If
                If playSound Then
                    Globals.PlaySound("placebomb", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If

            Case WEAPON_TYPE.SUPERBOMB
                projToFire = New GTProjectile(SPRITE_TYPE.FULL, "bomb")
                projToFire.Sprite.UpdateSize(19, 19)
                Speed = 0
                projToFire.Damage = 17.5 * damageMultiplier
                projToFire.Movement = MOVEMENT_TYPE.FIXED
                If own IsNot Nothing Then
                    own.ShotCooldown = 3 * 35
                End If
                If playSound Then
                    Globals.PlaySound("placebomb", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If
            Case WEAPON_TYPE.GRENADE
                projToFire = New GTProjectile(SPRITE_TYPE.FULL, "grenade")
                projToFire.Sprite.UpdateSize(GRENADE_SIZE, GRENADE_SIZE)
                projToFire.Name = "Grenade"
                Speed = MAX_SPEED
                projToFire.Damage = 7.5 * damageMultiplier
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 60
                End If

                If playSound Then
                    Globals.PlaySound("throw", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If
            Case WEAPON_TYPE.SUPERGRENADE
                projToFire = New GTProjectile(SPRITE_TYPE.FULL, "grenade")
                projToFire.Sprite.UpdateSize(21, 21)
                projToFire.Name = "SuperGrenade"
                Speed = MAX_SPEED
                projToFire.Damage = 15 * damageMultiplier
                projToFire.Movement = MOVEMENT_TYPE.BOUNCING
                If own IsNot Nothing Then
                    own.ShotCooldown = 90
                End If

                If playSound Then
                    Globals.PlaySound("throw", own.X, own.Y, SOUND_VOLUME, 0.5)
                End If
        End Select

        ' Ownerless explosion pieces keep Owner as Nothing, so no actor is excluded from their
        ' hits and any explosion they cause targets everyone.
        projToFire.Owner = own
        projToFire.Target = trgt
        projToFire.Type = weapon
        projToFire.Sprite.Tint = GTSprite.GetWeaponTintColor(projToFire.Type)

        ' LifeTime 0 means no case set one, so a case cannot ask for a projectile that expires at
        ' once.
        If projToFire.LifeTime = 0 Then
            projToFire.LifeTime = DEFAULT_SHOTTIME
        End If

        projToFire.IgnoreFriction = True

        If own IsNot Nothing Then

            ' Flying shots start at the sprite-edge fire position; bouncing and fixed ones start
            ' at the owner's centre.
            If projToFire.Movement = MOVEMENT_TYPE.FLYING Then
                projToFire.X = GetFirePositionX(own, targetX, targetY)
                projToFire.Y = GetFirePositionY(own, targetX, targetY)
            Else
                projToFire.X = own.X
                projToFire.Y = own.Y
            End If

            ' The angle is recomputed from the actual spawn point, so the shot heads at the
            ' target. The +180 after the speeds are set flips only the drawn sprite, not the
            ' movement.
            projToFire.Sprite.Rotation = GetAngle(projToFire.X, projToFire.Y, targetX, targetY)
            projToFire.XSpeed = moveToValueX(projToFire.Sprite.Rotation)
            projToFire.YSpeed = moveToValueY(projToFire.Sprite.Rotation)
            projToFire.Sprite.Rotation += 180

        Else


            projToFire.XSpeed = moveToValueX(GetAngle(XX, YY, targetX, targetY))
            projToFire.YSpeed = moveToValueY(GetAngle(XX, YY, targetX, targetY))

            projToFire.X = XX
            projToFire.Y = YY
        End If

        ' Speed is applied last on both branches; Speed 0 leaves bombs motionless.
        projToFire.XSpeed *= Speed
        projToFire.YSpeed *= Speed

        GentrieveGame.LoadedSector.ProjectilesToAdd.Add(projToFire)


        Return projToFire
    End Function
    Public Sub New()
    End Sub
    Public Sub New(sprte_type As SPRITE_TYPE, Optional sprte_group As String = "")
        MyBase.New("projectile", sprte_type, sprte_group, IMAGE_TYPE.SIMPLE, False)
    End Sub
    ''' <summary>
    ''' Shrapnel from an owner other than the player targets only the player, while explosions from
    ''' the player or from no owner hit everyone; so an enemy's explosion skips other enemies unless
    ''' their sprite has IgnoreState.
    ''' </summary>
    Public Sub DestroyProjectile()

        Dim assignTrgt As SHOT_TARGET = SHOT_TARGET.EVERYONE
        If Type = WEAPON_TYPE.GRAPPLINGHOOK And Owner IsNot Nothing Then

            Owner.UsingHook = Nothing
        End If

        If Owner IsNot Nothing Then
            If Not Owner Is GentrieveGame.PlayerActor Then
                assignTrgt = SHOT_TARGET.PLAYER
            End If
        End If

        ' Only BOMB, GRENADE, MISSILE and their super forms burst, each into a fixed number of
        ' pieces with its own multiplier (e.g. super bomb: 7 pieces at 1.5). Shrapnel types are
        ' not in this chain, so explosions do not set off further explosions.
        If Explode Then
            If Type = WEAPON_TYPE.BOMB Then
                CauseExplosion(X, Y, 6, 1, WEAPON_TYPE.BOMB_SHRAPNEL, 0, 0, assignTrgt)
                PlaySound("quickboom", X, Y, 0.975, 0.5)
            ElseIf Type = WEAPON_TYPE.GRENADE Then
                CauseExplosion(X, Y, 5, 1, WEAPON_TYPE.SHRAPNEL, 0, 0, assignTrgt)
                PlaySound("lowquickboom", X, Y, 0.975, 0.5)
            ElseIf Type = WEAPON_TYPE.MISSILE Then
                CauseExplosion(X, Y, 4, 1, WEAPON_TYPE.SHRAPNEL, 0, 0, assignTrgt)
                PlaySound("missileboom", X, Y, 0.975, 0.5)
            ElseIf Type = WEAPON_TYPE.SUPERBOMB Then
                CauseExplosion(X, Y, 7, 1.5, WEAPON_TYPE.SUPER_BOMB_SHRAPNEL, 0, 0, assignTrgt)
                PlaySound("superbombboom", X, Y, 1, 0.7)
            ElseIf Type = WEAPON_TYPE.SUPERGRENADE Then
                CauseExplosion(X, Y, 6, 1.4, WEAPON_TYPE.SHRAPNEL, 0, 0, assignTrgt)
                PlaySound("verylowquickboom", X, Y, 1, 0.6)
            ElseIf Type = WEAPON_TYPE.SUPERMISSILE Then
                CauseExplosion(X, Y, 6, 1.25, WEAPON_TYPE.SHRAPNEL, 0, 0, assignTrgt)
                PlaySound("missileboom", X, Y, 1, 0.3)
            End If


        End If

        ' Update returns right after each call here, so a destroyed projectile does nothing more
        ' that step.
        GentrieveGame.LoadedSector.RemoveProjectiles.Add(Me)
    End Sub
    ''' <summary>
    ''' A hook first pins its line to the owner and grabs any item it touches. An anchored hook
    ''' pulls its owner toward the head at 0.75 × MAX_SPEED and lets go once its tile is no longer
    ''' SOLID. Anything else ages, moves through the base Update, reacts to a tile hit, expires, or
    ''' checks actors.
    ''' </summary>
    Public Sub Update()

        If Type = WEAPON_TYPE.GRAPPLINGHOOK And Owner IsNot Nothing Then

            X2 = Owner.X
            Y2 = Owner.Y

            Dim toPickup As GTItem
            ' Touching an item gives it to the owner, queues the item's removal and retracts the
            ' hook.
            For Each toPickup In GentrieveGame.LoadedSector.AllItems
                If toPickup.CheckCollision(Me) Then
                    Owner.PickupItem(toPickup.Type, False)

                    GentrieveGame.LoadedSector.RemoveItems.Add(toPickup)
                    DestroyProjectile()
                    Return
                End If
            Next


        End If


        ' While anchored, LifeTime does not count down, so the hook stays until its tile stops
        ' being SOLID or another Fire retracts it.
        If GrappleOwner IsNot Nothing Then
            Dim ang As Double = GetAngle(Owner.X, Owner.Y, X, Y)
            Owner.Move(moveToValueX(ang) * MAX_SPEED * 0.75, moveToValueY(ang) * MAX_SPEED * 0.75, False)
            If GrappleOwner.Type <> TILE_TYPE.SOLID Then
                DestroyProjectile()
            End If
        Else

            ' Aging comes before the move, so a LifeTime of 1 still gets one move and expires in
            ' the same step.
            LifeTime -= 1

            Dim tile As GTTile = MyBase.Update()
            If tile IsNot Nothing Then
                ' Flying projectiles stop at any tile they hit; bouncing and fixed ones stop only
                ' when TryToDestroy returns True. VB's Or does not short-circuit, so TryToDestroy
                ' runs for flying projectiles too.
                If Movement = MOVEMENT_TYPE.FLYING Or tile.TryToDestroy(Me, Type) Then

                    ' A hook that hits a tile not flagged DAMAGING anchors there with zero
                    ' velocity and keeps the tile in GrappleOwner; on a DAMAGING tile it is
                    ' destroyed like any other shot.
                    If Type = WEAPON_TYPE.GRAPPLINGHOOK And Owner IsNot Nothing And Not tile.Flags = TILE_FLAG.DAMAGING Then
                        GrappleOwner = tile
                        PlaySound("hookhit", X, Y, SOUND_VOLUME, 0.5)
                        XSpeed = 0
                        YSpeed = 0
                        Return
                    Else
                        DestroyProjectile()
                        Return
                    End If
                End If
            End If

            If LifeTime <= 0 Then
                DestroyProjectile()
            Else

                ' Missiles have a 1-in-4 chance each step to leave a smoke puff, scattered up to 3
                ' units.
                If Rand.Next(0, 4) = 0 And (Type = WEAPON_TYPE.SUPERMISSILE Or Type = WEAPON_TYPE.MISSILE) Then
                    CauseExplosion(X, Y, 1, 0, WEAPON_TYPE.SMOKE, 3, 3, SHOT_TARGET.NOBODY)
                End If

                ' Only the first actor that collides takes the hit; the owner and dead actors are
                ' skipped.
                If Not Target = SHOT_TARGET.NOBODY Then
                    Dim actor As GTActor
                    For Each actor In GentrieveGame.LoadedSector.AllActors
                        If actor Is Owner Then
                            Continue For
                        End If

                        If actor.Health <= 0 Then
                            Continue For
                        End If

                        ' Bouncing and fixed projectiles pass through actors whose sprite has
                        ' IgnoreState, yet shots aimed at the player can still hit those actors.
                        If actor.Sprite.IgnoreState AndAlso (Movement = MOVEMENT_TYPE.BOUNCING Or Movement = MOVEMENT_TYPE.FIXED) Then
                            Continue For
                        End If

                        If Target = SHOT_TARGET.PLAYER And Not (actor Is GentrieveGame.PlayerActor Or actor.Sprite.IgnoreState) Then
                            Continue For
                        End If

                        If CheckCollision(actor) Then
                            RegisterHitWith(actor)
                            Return
                        End If
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the effect for the projectile's Type: ice slows, electric zaps, the hook yanks the
    ''' hit actor toward its owner instead of damaging it, and anything else deals plain Damage. The
    ''' projectile is then destroyed, so a bomb or missile that hits an actor also explodes.
    ''' </summary>
    Public Sub RegisterHitWith(ByRef a As GTActor)

        Select Case Type
            Case WEAPON_TYPE.ICE_SHOT
                a.Damage(Damage, DAMAGE_EFFECT.SLOW)
            Case WEAPON_TYPE.ELECTRIC_SHOT
                a.Damage(Damage, DAMAGE_EFFECT.ZAP)
            Case WEAPON_TYPE.GRAPPLINGHOOK
                a.ThrowObject(Owner.X, Owner.Y, True, False, False, False)
            Case Else
                a.Damage(Damage, DAMAGE_EFFECT.NONE)
        End Select

        DestroyProjectile()
    End Sub
    Public Owner As GTActor
    Public Type As WEAPON_TYPE
    Public LifeTime As Integer
    ''' <summary>
    ''' Read by DestroyProjectile; nothing in this class sets it to False.
    ''' </summary>
    Public Explode As Boolean = True
    Public Target As SHOT_TARGET = SHOT_TARGET.EVERYONE
    ''' <summary>
    ''' Tile an anchored hook holds; while it is set, Update pulls the owner instead of moving and
    ''' aging the projectile.
    ''' </summary>
    Public GrappleOwner As GTTile
    Public Damage As Double
End Class
