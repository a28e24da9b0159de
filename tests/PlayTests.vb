''' <summary>
''' Plays scenes of a running game on the shared game thread: each test starts a fresh world through
''' StartWorld, drives the player's actor, tiles, items and timers directly, and checks the game
''' state and the text of the message form. Touching a tile is simulated by passing it to
''' HandleTileFlags in the second list, and PressKey runs one frame of the player's controls with a
''' key held. Sector changes only take effect on Render, and removals only on ExpungeObjects, so the
''' tests call these where a change must show. The last test needs no game and runs outside Run.
''' </summary>
<Collection("Game")>
Public Class PlayTests
    <Fact>
    Public Sub DeathShowsItsMessageAndOkBringsThePlayerBackAtTheHomePortal()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("death")
                ' The player is moved 100 pixels off the portal so the respawn checks below prove
                ' it was brought back; twice the maximum health is a killing blow, for which
                ' Damage returns True.
                player.X += 100
                Assert.True(player.Damage(player.MaxHealth * 2))
                Assert.True(Message.Visible)
                Assert.StartsWith("Your military robot has been destroyed.", Message.GTMsg.Text)

                ' OK on the death message makes a new actor with full health and one death
                ' counted, stands it on the home portal and adds it to the loaded sector.
                Message.GTMButton.PerformClick()
                Dim reborn As GTActor = Game.PlayerActor
                Assert.NotSame(player, reborn)
                Assert.Equal(reborn.MaxHealth, reborn.Health)
                Assert.Equal(1, reborn.DiedCount)
                Assert.Same(Game.LoadedWorld.PortalTile, Game.LoadedSector.GetTile(reborn.X - reborn.Sprite.TotalSizeX / 2, reborn.Y))
                Assert.Contains(reborn, Game.LoadedSector.AllActors)
            End Sub)
    End Sub

    <Fact>
    Public Sub GeneratorStartsTheCountdownAndTheHomePortalWinsTheGame()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("win")
                ' A room at least one room away from the start is made current, because the
                ' countdown's length comes from that distance.
                Dim farRoom As GTRoom = Game.LoadedSector.AllRooms.First(Function(r) r.RoomsFromStart > 0)
                Game.LoadedSector.CurrentRoom = farRoom
                ' Picking up the generator starts the end game, shows its message and grants the
                ' charge shot.
                player.PickupItem(ITEM_TYPE.BIG_GENERATOR)
                Assert.True(Game.EndGame)
                Assert.StartsWith("The Generator!", Message.GTMsg.Text)
                Assert.NotNull(player.GetAbility(ITEM_TYPE.BIG_CHARGE_SHOT))
                ' The countdown is the room's distance from the start times 780, for example 3
                ' rooms giving 2340; each ManageEndGame call takes one off and writes the
                ' destruction notice to the sector label.
                Dim timer As Long = farRoom.RoomsFromStart * 780
                Assert.Equal(timer, Game.EndGameTimer)
                Game.ManageEndGame()
                Assert.Equal(timer - 1, Game.EndGameTimer)
                Assert.Contains("Destruction in", Game.SectorLabel.Text)
                ' Its explosions throw four electric shots, every one of them bouncing.
                Game.LoadedSector.ProjectilesToAdd.Clear()
                GTProjectile.CauseExplosion(player.X, player.Y, 4, 1, WEAPON_TYPE.BOUNCY_ELECTRIC_SHOT)
                Assert.Equal(4, Game.LoadedSector.ProjectilesToAdd.Count)
                Assert.All(Game.LoadedSector.ProjectilesToAdd, Sub(p) Assert.Equal(MOVEMENT_TYPE.BOUNCING, p.Movement))

                ' Touching the home portal while the countdown runs wins: the message reports
                ' items collected, difficulty and deaths, and the player is queued for removal.
                player.HandleTileFlags(NoTiles(), New List(Of GTTile) From {Game.LoadedWorld.PortalTile}, NoTiles(), NoTiles())
                Assert.StartsWith("You have successfully retrieved the generator!", Message.GTMsg.Text)
                Assert.Contains("You collected 1 out of", Message.GTMsg.Text)
                Assert.Contains("Normal difficulty. You died 0 time(s).", Message.GTMsg.Text)
                Assert.Contains(player, Game.LoadedSector.RemoveActors)
            End Sub)
    End Sub

    <Fact>
    Public Sub CountdownRunningOutDestroysEverythingInTheSector()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("doom")
                player.PickupItem(ITEM_TYPE.BIG_GENERATOR, True)
                ' Setting the timer to zero makes the next ManageEndGame call end the countdown:
                ' the player's health drops to 0, the lost-generator message shows and every actor
                ' in the sector is queued for removal.
                Game.EndGameTimer = 0
                Game.ManageEndGame()
                Assert.Equal(0, player.Health)
                Assert.StartsWith("Your military robot has been destroyed and you have lost the generator.", Message.GTMsg.Text)
                Assert.All(Game.LoadedSector.AllActors, Sub(a) Assert.Contains(a, Game.LoadedSector.RemoveActors))
            End Sub)
    End Sub

    <Fact>
    Public Sub PickingUpAnItemShowsItsHelpPausesAndAsksForASave()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("items")
                ' An item made at the player's position is picked up by its own Update: it is
                ' queued for removal, its help shows, the game pauses and asks for a save, and the
                ' weapon list gains the missile.
                Dim item As GTItem = GTItem.GenerateItem(Game.LoadedSector, ITEM_TYPE.BIG_WEAP_MISSILE, player.X, player.Y)
                item.Update()
                Assert.Contains(item, Game.LoadedSector.RemoveItems)
                Assert.StartsWith("Missile!", Message.GTMsg.Text)
                Assert.True(Game.GamePaused)
                Assert.True(Game.NeedsPlayerSave)
                Assert.Contains("MISSILE", Game.WeaponList.Items.Cast(Of String)())
                Dim missiles As GTAbility = player.GetAbility(ITEM_TYPE.BIG_WEAP_MISSILE)
                ' The first missile expansion gives a cap of 7 and a full count of 7, and counts
                ' as one collected item.
                Assert.Equal(7, missiles.MaxCount)
                Assert.Equal(7, missiles.Count)
                Assert.Equal(1, player.ItemsCollected)

                ' A second expansion raises the cap; small pickups fill up to it and no further.
                missiles.Count = 0
                ' With the count zeroed, the second expansion's effect shows plainly: it adds 7 to
                ' the cap and to the count, 7 to 14 and 0 to 7.
                player.PickupItem(ITEM_TYPE.BIG_WEAP_MISSILE)
                Assert.Equal(14, missiles.MaxCount)
                Assert.Equal(7, missiles.Count)
                player.AddAmmo(ITEM_TYPE.SMALL_MISSILES)
                player.AddAmmo(ITEM_TYPE.SMALL_MISSILES)
                Assert.Equal(14, missiles.Count)
                ' Ammo for a weapon not owned changes nothing; health pickups heal up to the maximum.
                player.AddAmmo(ITEM_TYPE.SMALL_BOMBS)
                ' The bomb ammo did not grant the bomb weapon.
                Assert.Null(player.GetAbility(ITEM_TYPE.BIG_WEAP_BOMB))
                player.Health = player.MaxHealth - 5
                ' A super health pickup from 5 below the maximum stops exactly at the maximum.
                player.PickupItem(ITEM_TYPE.SMALL_SUPER_HEALTH)
                Assert.Equal(player.MaxHealth, player.Health)
            End Sub)
    End Sub

    <Fact>
    Public Sub FiringUsesAmmoAndAnEmptyWeaponDoesNotFire()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("firing")
                Dim missiles As GTAbility = player.AddAbility(ITEM_TYPE.BIG_WEAP_MISSILE, 7, 7)
                missiles.Count = 1
                ' One missile fires and leaves none; the cooldown is zeroed before each following
                ' shot so only the ammo decides whether Fire returns a projectile.
                Assert.NotNull(GTProjectile.Fire(player, missiles, player.X + 300, player.Y))
                Assert.Equal(0, missiles.Count)
                player.ShotCooldown = 0
                Assert.Null(GTProjectile.Fire(player, missiles, player.X + 300, player.Y))
                player.ShotCooldown = 0
                ' The power shot in mouse slot 0 fires with its count staying at -1.
                Assert.NotNull(GTProjectile.Fire(player, Game.MouseAction(0), player.X + 300, player.Y))
                Assert.Equal(-1, Game.MouseAction(0).Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub HomePortalRefillsHealthAndAmmo()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("refill")
                Dim missiles As GTAbility = player.AddAbility(ITEM_TYPE.BIG_WEAP_MISSILE, 7, 7)
                missiles.Count = 1
                player.Health = 5
                ' Touching the home portal fills health to the maximum and the missiles back to
                ' their cap of 7, and the info panel shows 100%.
                player.HandleTileFlags(NoTiles(), New List(Of GTTile) From {Game.LoadedWorld.PortalTile}, NoTiles(), NoTiles())
                Assert.Equal(player.MaxHealth, player.Health)
                Assert.Equal(7, missiles.Count)
                Assert.Equal("100%", Game.HealthPercent.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub DoorOpensOnlyToItsWeapon()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("doors")
                Dim shot As New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE) With {.Owner = player, .Type = WEAPON_TYPE.NORMAL_SHOT}
                Dim missile As New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE) With {.Owner = player, .Type = WEAPON_TYPE.MISSILE}
                Dim bomb As New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE) With {.Owner = player, .Type = WEAPON_TYPE.BOMB}

                ' The door is made solid first; a normal shot leaves it solid, while a missile
                ' turns it to air and lists it among the loaded sector's destroyed tiles.
                Dim missileDoor As New GTTile(TILE_TEMPLATE.VERTICAL_DOOR, WEAPON_TYPE.MISSILE)
                missileDoor.Type = TILE_TYPE.SOLID
                Assert.False(missileDoor.TryToDestroy(shot, WEAPON_TYPE.NORMAL_SHOT))
                Assert.Equal(TILE_TYPE.SOLID, missileDoor.Type)
                Assert.True(missileDoor.TryToDestroy(missile, WEAPON_TYPE.MISSILE))
                Assert.Equal(TILE_TYPE.AIR, missileDoor.Type)
                Assert.Contains(missileDoor, Game.LoadedSector.DestroyedTiles)

                ' A normal-shot door opens to any shot but not to a bomb, nor to an enemy's shot.
                Dim normalDoor As New GTTile(TILE_TEMPLATE.VERTICAL_DOOR, WEAPON_TYPE.NORMAL_SHOT)
                Assert.False(normalDoor.TryToDestroy(bomb, WEAPON_TYPE.BOMB))
                ' The enemy's shot is owned by an actor other than the player.
                Dim enemyShot As New GTProjectile(SPRITE_TYPE.PRIMITIVE_CIRCLE) With {.Owner = New GTActor("badguy", "littlebot"), .Type = WEAPON_TYPE.FIRE_SHOT}
                Assert.False(normalDoor.TryToDestroy(enemyShot, WEAPON_TYPE.FIRE_SHOT))
                Assert.True(normalDoor.TryToDestroy(missile, WEAPON_TYPE.MISSILE))
            End Sub)
    End Sub

    <Fact>
    Public Sub TeleporterRefusesUntilItMayBePlacedThenTakesThePlayerBack()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("teleporter")
                ' Without the teleporter both keys give the same refusal.
                PressKey(CustomKey(CUSTOM_KEY.PLACE_TELEPORTER))
                Assert.Equal("You do not have a personal teleporter.", Message.GTMsg.Text)
                PressKey(CustomKey(CUSTOM_KEY.USE_TELEPORTER))
                Assert.Equal("You do not have a personal teleporter.", Message.GTMsg.Text)

                player.AddAbility(ITEM_TYPE.BIG_TELEPORTER)
                ' With the teleporter, using it before placing is refused, and placing at half
                ' health is refused because at least 60% is needed.
                PressKey(CustomKey(CUSTOM_KEY.USE_TELEPORTER))
                Assert.Equal("The portal has not been placed.", Message.GTMsg.Text)
                player.Health = player.MaxHealth / 2
                PressKey(CustomKey(CUSTOM_KEY.PLACE_TELEPORTER))
                Assert.Equal("You need at least 60% health to place the portal!", Message.GTMsg.Text)

                player.Health = player.MaxHealth
                ' At full health placing records sector 0 and the player's X; placing again at
                ' once is refused with the full four-minute wait still to run.
                PressKey(CustomKey(CUSTOM_KEY.PLACE_TELEPORTER))
                Assert.Equal(0, Game.LoadedWorld.TeleportSectorIndex)
                Assert.Equal(player.X, Game.LoadedWorld.TeleportX)
                PressKey(CustomKey(CUSTOM_KEY.PLACE_TELEPORTER))
                Assert.Equal("You must wait 4 minutes and 0 seconds before placing the portal.", Message.GTMsg.Text)

                ' Using the teleporter hands the placed spot to the game as SectorPortalUsed; it
                ' is cleared afterwards because Render would otherwise act on it, as the next test
                ' shows.
                PressKey(CustomKey(CUSTOM_KEY.USE_TELEPORTER))
                Assert.Equal(player.X, Game.SectorPortalUsed.TeleportX)
                Assert.Equal(0, Game.SectorPortalUsed.SectorChangeIndex)
                Game.SectorPortalUsed = Nothing
            End Sub)
    End Sub

    <Fact>
    Public Sub SectorPortalMovesThePlayerToTheOtherSector()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("sectors")
                ' Sector index 1 must exist for the portal below, so an empty sector is added when
                ' the world has only one.
                If Game.LoadedWorld.AllSectors.Count < 2 Then Game.LoadedWorld.AllSectors.Add(New GTSector)
                Dim portal As New GTTile(TILE_TEMPLATE.SECTORMOVE) With {.SectorChangeIndex = 1, .TeleportX = 4000, .TeleportY = 3000}
                ' Touching the sector portal only records it; the move itself happens on the next
                ' Render.
                player.HandleTileFlags(NoTiles(), New List(Of GTTile) From {portal}, NoTiles(), NoTiles())
                Assert.Same(portal, Game.SectorPortalUsed)

                ' Render makes sector 1 current, adds the player there, queues it for removal from
                ' sector 0, places it at the portal's target and clears SectorPortalUsed.
                Game.Render()
                Assert.Same(Game.LoadedWorld.AllSectors(1), Game.LoadedSector)
                Assert.Contains(player, Game.LoadedSector.AllActors)
                Assert.Contains(player, Game.LoadedWorld.AllSectors(0).RemoveActors)
                Assert.Equal(4000, player.X)
                Assert.Equal(3000, player.Y)
                Assert.Null(Game.SectorPortalUsed)
            End Sub)
    End Sub

    <Fact>
    Public Sub BossRoomLocksItsDoorsUntilTheLastBossDropsItsItem()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("boss")
                Dim boss As GTRoom = Game.LoadedWorld.AllSectors.SelectMany(Function(s) s.AllRooms).First(Function(r) r.BossItemReward <> ITEM_TYPE.NONE)
                Dim reward As ITEM_TYPE = boss.BossItemReward
                Dim index As Integer = Game.LoadedWorld.AllSectors.IndexOf(Game.LoadedWorld.SectorForRoom(boss))
                ' The room's centre in pixels, at 50 per tile: a room at X 10 with width 6 gives
                ' (10 + 3) × 50 = 650.
                Dim centreX As Double = (boss.X + boss.SizeX / 2) * 50, centreY As Double = (boss.Y + boss.SizeY / 2) * 50
                ' In the home sector the player is simply moved; otherwise the game changes sector
                ' first.
                If index = 0 Then
                    player.X = centreX : player.Y = centreY
                Else
                    Game.MoveToNewSector(index, centreX, centreY)
                End If
                ' Updating the camera makes the boss room current, which locks each door that is
                ' not a portal: its tiles are listed in LockedTiles and no weapon destroys them.
                Game.UpdateCamera()
                Assert.Same(boss, Game.LoadedSector.CurrentRoom)
                Dim doors = boss.RoomDoors.Where(Function(d) Not d.IsPortal).ToList()
                Assert.All(doors, Sub(d) Assert.NotNull(d.LockedTiles))
                Dim lockedTiles = doors.SelectMany(Function(d) d.LockedTiles).ToList()
                Assert.NotEmpty(lockedTiles)
                Assert.All(lockedTiles, Sub(t) Assert.Equal(WEAPON_TYPE.NONE, t.Destruction))
                ' Coming back into the room, as after leaving it by the teleporter, locks its doors again.
                For Each d In boss.RoomDoors
                    d.LockDoor()
                Next

                ' The bosses are the room's actors other than the player whose sprites keep their
                ' state, and their number must equal the room's enemy maximum.
                Dim bosses = Game.LoadedSector.AllActors.Where(Function(a) a IsNot player AndAlso Not a.Sprite.IgnoreState AndAlso boss.InRoom(a.X, a.Y, Game.LoadedSector)).ToList()
                Assert.Equal(boss.EnemyMaxCount, bosses.Count)
                ' The reward must be absent before each kill; ExpungeObjects after each kill
                ' applies the removals, so only the last boss's death drops the reward.
                For Each enemy In bosses
                    Assert.DoesNotContain(Game.LoadedSector.AllItems, Function(i) i.Type = reward)
                    enemy.Damage(9999999)
                    Game.LoadedSector.ExpungeObjects()
                Next
                ' After the last boss the room is marked as a past boss room, its doors are
                ' unlocked and their tiles can be destroyed again.
                Assert.Contains(Game.LoadedSector.AllItems, Function(i) i.Type = reward)
                Assert.True(boss.WasBossRoom)
                Assert.All(doors, Sub(d) Assert.Null(d.LockedTiles))
                Assert.All(lockedTiles, Sub(t) Assert.NotEqual(WEAPON_TYPE.NONE, t.Destruction))
            End Sub)
    End Sub

    <Fact>
    Public Sub ShieldsSoakHitsAboveTheirThreshold()
        GameThread.Run(
            Sub()
                Dim player As GTActor = StartWorld("shields")
                player.AddAbility(ITEM_TYPE.BIG_SHIELDS)
                ' A 4-point hit leaves health unchanged and leaves 5.25 in the shield.
                Dim health As Double = player.Health
                player.Damage(4)
                Assert.Equal(health, player.Health)
                Assert.Equal(5.25, player.ShieldHealth, 6)
                player.ShieldHealth = 9.25
                ' A 12-point hit on a 9.25 shield passes the rest, 12 − 9.25 = 2.75, to health and
                ' empties the shield.
                player.Damage(12)
                Assert.Equal(health - 2.75, player.Health, 6)
                Assert.Equal(0, player.ShieldHealth)
                ' Below the threshold the shield takes nothing and is emptied.
                player.ShieldHealth = 2
                player.Damage(1)
                Assert.Equal(health - 3.75, player.Health, 6)
                Assert.Equal(0, player.ShieldHealth)
            End Sub)
    End Sub

    <Fact>
    Public Sub WeaponForAnItemDependsOnWhetherADoorAsks()
        ' The second argument asks for the weapon a door sees: the bomb gives shrapnel to doors,
        ' the multi shot its sub shot, and the grappling hook nothing to doors but its hook
        ' otherwise; shields give no weapon either way. No game state is used, so this runs
        ' outside Run.
        Assert.Equal(WEAPON_TYPE.BOMB, GTAbility.GetWeaponFromItem(ITEM_TYPE.BIG_WEAP_BOMB, False))
        Assert.Equal(WEAPON_TYPE.BOMB_SHRAPNEL, GTAbility.GetWeaponFromItem(ITEM_TYPE.BIG_WEAP_BOMB, True))
        Assert.Equal(WEAPON_TYPE.MUTLI_SUB_SHOT, GTAbility.GetWeaponFromItem(ITEM_TYPE.BIG_WEAP_MULTI_SHOT, True))
        Assert.Equal(WEAPON_TYPE.NONE, GTAbility.GetWeaponFromItem(ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK, True))
        Assert.Equal(WEAPON_TYPE.GRAPPLINGHOOK, GTAbility.GetWeaponFromItem(ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK, False))
        Assert.Equal(WEAPON_TYPE.NONE, GTAbility.GetWeaponFromItem(ITEM_TYPE.BIG_SHIELDS, False))
    End Sub
End Class
