' Creates pickup items in a sector and lets the player collect them. GenerateItemsFromDeadActor
' works out how many drops an actor's power earns and lists the item types the player currently
' lacks. It passes random picks from that list to GenerateItem, which chooses an image group and
' tint by type, sets size and movement by whether the type name contains "big", and adds the item
' to the sector's AllItems. Each Update checks for contact with the player actor, who picks the
' item up, and the item is then queued in the sector's RemoveItems. Render draws the optional
' container sprite before the item itself.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

<Serializable()> Public Class GTItem
    Inherits GTObject

#Region "Variables"
    Public Type As ITEM_TYPE
    Public ItemContainer As GTSprite
#End Region

#Region "Static Public"
    ''' <summary>
    ''' The drop count comes from power, then is divided by a random roll. For example, if Power /
    ''' DROPS_PER_POWER is 2.5, TempNumOfDrops is 1 + 2 = 3. With ItemDropRate 2 the divisor is 1 or
    ''' 2, giving 3 drops or Floor(1.5) = 1 drop.
    ''' </summary>
    Public Shared Sub GenerateItemsFromDeadActor(ByRef actor As GTActor)
        'Drop items based on the Actor power
        Dim TempNumOfDrops As Integer = 1 + Math.Floor(actor.Power / DROPS_PER_POWER)
        ' Random.Next excludes its upper bound, so the +1 makes ItemDropRate itself a possible
        ' divisor. The result is 0 whenever the roll exceeds TempNumOfDrops.
        Dim TempDrops As Integer = Math.Floor(TempNumOfDrops / Globals.Rand.Next(1, GentrieveGame.ItemDropRate + 1))

        'Return if zero drops at the end of all random mods
        If TempDrops = 0 Then Exit Sub

        'Get a list of what we need
        Dim NeededItems As New List(Of ITEM_TYPE)
        ' Missing health adds SMALL_HEALTH twice and SMALL_SUPER_HEALTH once. When health is the
        ' only need, a drop is small health 2 times in 3.
        With GentrieveGame.PlayerActor
            If .Health < .MaxHealth Then
                NeededItems.Add(ITEM_TYPE.SMALL_HEALTH)
                NeededItems.Add(ITEM_TYPE.SMALL_HEALTH)
                NeededItems.Add(ITEM_TYPE.SMALL_SUPER_HEALTH)
            End If
            If Not .FullAmmo(WEAPON_TYPE.BOMB) Then NeededItems.Add(ITEM_TYPE.SMALL_BOMBS)
            If Not .FullAmmo(WEAPON_TYPE.GRENADE) Then NeededItems.Add(ITEM_TYPE.SMALL_GRENADES)
            If Not .FullAmmo(WEAPON_TYPE.MISSILE) Then NeededItems.Add(ITEM_TYPE.SMALL_MISSILES)
            If Not .FullAmmo(WEAPON_TYPE.SUPERBOMB) Then NeededItems.Add(ITEM_TYPE.SMALL_SUPER_BOMBS)
            If Not .FullAmmo(WEAPON_TYPE.SUPERGRENADE) Then NeededItems.Add(ITEM_TYPE.SMALL_SUPER_GRENADES)
            If Not .FullAmmo(WEAPON_TYPE.SUPERMISSILE) Then NeededItems.Add(ITEM_TYPE.SMALL_SUPER_MISSILES)
        End With

        'Return if we have full items
        If NeededItems.Count = 0 Then Exit Sub

        'Drop the items randomly near the actor
        Dim CurX As Double
        Dim CurY As Double
        Dim CurItemType As ITEM_TYPE
        ' Each drop picks its type independently, so the same type can drop more than once.
        For i = 1 To TempDrops
            'Get random location near actor
            CurX = actor.X + Globals.Rand.Next(-actor.Sprite.TotalSizeX * 0.25, actor.Sprite.TotalSizeX * 0.25)
            CurY = actor.Y + Globals.Rand.Next(-actor.Sprite.TotalSizeY * 0.25, actor.Sprite.TotalSizeY * 0.25)

            'Get random item
            CurItemType = NeededItems(Globals.Rand.Next(0, NeededItems.Count))

            'Generate that item
            GenerateItem(GentrieveGame.LoadedSector, CurItemType, CurX, CurY)
        Next
    End Sub

    ''' <summary>
    ''' Small and big versions of a weapon share an image group and tint, and only the sizing below
    ''' tells them apart. The new item is returned after it has been added to forSector.AllItems.
    ''' </summary>
    Public Shared Function GenerateItem(ByVal forSector As GTSector, ByVal typ As ITEM_TYPE, ByVal XX As Double, ByVal YY As Double) As GTItem
        Dim GTI As GTItem = Nothing
        'Set the image and possibly tint
        If typ = ITEM_TYPE.SMALL_MISSILES Or typ = ITEM_TYPE.BIG_WEAP_MISSILE Then
            GTI = New GTItem(typ, "missile")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.MISSILE)
        ElseIf typ = ITEM_TYPE.SMALL_SUPER_GRENADES Or typ = ITEM_TYPE.BIG_WEAP_SUPER_GRENADE Then
            GTI = New GTItem(typ, "grenade")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.SUPERGRENADE)
        ElseIf typ = ITEM_TYPE.SMALL_SUPER_MISSILES Or typ = ITEM_TYPE.BIG_WEAP_SUPER_MISSILE Then
            GTI = New GTItem(typ, "missile")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.SUPERMISSILE)
        ElseIf typ = ITEM_TYPE.SMALL_SUPER_BOMBS Or typ = ITEM_TYPE.BIG_WEAP_SUPER_BOMB Then
            GTI = New GTItem(typ, "bomb")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.SUPERBOMB)
        ElseIf typ = ITEM_TYPE.SMALL_BOMBS Or typ = ITEM_TYPE.BIG_WEAP_BOMB Then
            GTI = New GTItem(typ, "bomb")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.BOMB)
        ElseIf typ = ITEM_TYPE.SMALL_GRENADES Or typ = ITEM_TYPE.BIG_WEAP_GRENADE Then
            GTI = New GTItem(typ, "grenade")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.GRENADE)

        ElseIf typ = ITEM_TYPE.SMALL_HEALTH Then
            GTI = New GTItem(typ, "healthcross")
            GTI.Sprite.Tint = Color.Red
        ElseIf typ = ITEM_TYPE.SMALL_SUPER_HEALTH Then
            GTI = New GTItem(typ, "healthcross")
            GTI.Sprite.Tint = Color.Yellow
        ElseIf typ = ITEM_TYPE.BIG_HEALTH_PACK Then
            GTI = New GTItem(typ, "healthcross")
            GTI.Sprite.Tint = Color.Green

        ElseIf typ = ITEM_TYPE.BIG_CHARGE_SHOT Then
            GTI = New GTItem(typ, "chargeshot")
        ElseIf typ = ITEM_TYPE.BIG_TELEPORTER Then
            GTI = New GTItem(typ, "teleporter")

        ElseIf typ = ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT Then
            GTI = New GTItem(typ, "bolt")
        ElseIf typ = ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK Then
            GTI = New GTItem(typ, "hook")
        ElseIf typ = ITEM_TYPE.BIG_DOUBLE_JUMP Then
            GTI = New GTItem(typ, "doublejump")
        ElseIf typ = ITEM_TYPE.BIG_MEGA_JUMP Then
            GTI = New GTItem(typ, "megajump")
        ElseIf typ = ITEM_TYPE.BIG_WEAP_FIRE_SHOT Then
            GTI = New GTItem(typ, "fire")
        ElseIf typ = ITEM_TYPE.BIG_ROLLERBALL Then
            GTI = New GTItem(typ, "rollerball")
        ElseIf typ = ITEM_TYPE.BIG_ROLLERBALL_JUMP Then
            GTI = New GTItem(typ, "rollerjump")
        ElseIf typ = ITEM_TYPE.BIG_WEAP_ICE_SHOT Then
            GTI = New GTItem(typ, "icecube")
        ElseIf typ = ITEM_TYPE.BIG_WEAP_MULTI_SHOT Then
            GTI = New GTItem(typ, "multibeam")
            GTI.Sprite.Tint = GTSprite.GetWeaponTintColor(WEAPON_TYPE.MULTI_SHOT)
        ElseIf typ = ITEM_TYPE.BIG_WEAP_DASH Then
            GTI = New GTItem(typ, "dash")

        ElseIf typ = ITEM_TYPE.BIG_LAVA_SUIT Then
            GTI = New GTItem(typ, "suit")
            GTI.Sprite.Tint = Color.Red
        ElseIf typ = ITEM_TYPE.BIG_SWIM_SUIT Then
            GTI = New GTItem(typ, "suit")
            GTI.Sprite.Tint = Color.Blue

        ElseIf typ = ITEM_TYPE.BIG_SHIELDS Then
            GTI = New GTItem(typ, "ball")
            GTI.Sprite.Tint = Color.DodgerBlue
        ElseIf typ = ITEM_TYPE.BIG_GENERATOR Then
            GTI = New GTItem(typ, "generator")
        End If
        ' The constructor passes the type only as a name to the base class, so Type is stored
        ' here. The sizing check below and the pickup in Update both read it.
        GTI.Type = typ

        'Set item location
        GTI.X = XX
        GTI.Y = YY

        'Big or little based on type
        If GTI.Type.ToString.ToLower.Contains("big") Then
            'Make an item container
            GTI.ItemContainer = New GTSprite("itemcontainer", IMAGE_TYPE.SIMPLE)
            ' This branch runs when the lower-cased enum name contains "big", so ITEM_TYPE member
            ' names decide the size and movement. Big items draw a 35x45 sprite inside a
            ' BIG_ITEM_SIZE x 56 container and stay still. Other items get a SMALL_ITEM_SIZE x 25
            ' sprite and FIXED movement.
            GTI.Sprite.UpdateSize(35, 45)
            GTI.ItemContainer.UpdateSize(BIG_ITEM_SIZE, 56)

            'Make the item stationary
            GTI.Movement = MOVEMENT_TYPE.STATIONARY
        Else
            'Make item dimensions
            GTI.Sprite.UpdateSize(SMALL_ITEM_SIZE, 25)

            'Make the item fixed moving
            GTI.Movement = MOVEMENT_TYPE.FIXED
        End If

        'Add the new item to the item mgr
        forSector.AllItems.Add(GTI)

        'Return
        Return GTI
    End Function
#End Region

#Region "Public"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Type is not set here; GenerateItem assigns it right after construction.
    ''' </summary>
    Public Sub New(ByVal typ As ITEM_TYPE, ByVal img_group As String)
        MyBase.New(typ.ToString, SPRITE_TYPE.FULL, img_group, IMAGE_TYPE.SIMPLE)

    End Sub

    ''' <summary>
    ''' The tile from the base Update is returned unchanged. Only the player actor is tested, and
    ''' the loop stops after the first pickup. The item is queued in RemoveItems rather than taken
    ''' out of AllItems here.
    ''' </summary>
    Public Overloads Function Update() As GTTile
        Dim CurTile As GTTile = Nothing
        CurTile = MyBase.Update

        'Check for a collision with the player
        For Each act In GentrieveGame.LoadedSector.AllActors
            If act Is GentrieveGame.PlayerActor Then
                If Me.CheckCollision(act) Then
                    act.PickupItem(Me.Type, False)

                    'Remove this item from the sector manager
                    GentrieveGame.LoadedSector.RemoveItems.Add(Me)
                    Exit For
                End If
            End If
        Next act
        Return CurTile
    End Function

    ''' <summary>
    ''' The container is drawn first so the item sprite lands on top of it. The container is shifted
    ''' half a pixel left, which GTSprite.Render rounds through CInt.
    ''' </summary>
    Public Overloads Sub Render(ByRef SB As SpriteBatch)
        If Not Me.ItemContainer Is Nothing Then
            Me.ItemContainer.Render(SB, Me.X - 0.5, Me.Y)
        End If

        MyBase.Render(SB)

        ' GTSprite.Render lowers Fade by 0.05 per call and clamps it at 0. Resetting it to 1
        ' starts another pass from the sector back colour to the tint, so the item pulses over
        ' about 20 calls.
        If Me.Sprite.Fade <= 0 Then Me.Sprite.Fade = 1
    End Sub
#End Region
End Class
