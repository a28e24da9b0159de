''' <summary>
''' Describes one collectable ability: which item it is, the weapon it grants, and a current and
''' maximum count. Shared helpers turn an item type into a display name and into the weapon it
''' fires, with a separate mapping for doors. The typed constructor fills the weapon through the
''' non-door mapping and starts the count full.
''' </summary>
<Serializable()>
Public Class GTAbility
    Public Type As ITEM_TYPE
    Public ProvidesWeapon As WEAPON_TYPE
    Public MaxCount As Integer
    Public Count As Integer

    ''' <summary>
    ''' Removes the BIG_, WEAP_ and SMALL_ markers wherever they occur, then turns the remaining
    ''' underscores into spaces; for example BIG_WEAP_SUPER_BOMB becomes SUPER BOMB.
    ''' </summary>
    Shared Function GetName(itm_type As ITEM_TYPE) As String
        Dim strName As String = itm_type.ToString
        Return strName.Replace("BIG_", "").Replace("WEAP_", "").Replace("SMALL_", "").Replace("_", " ")
    End Function

    ''' <summary>
    ''' With useForDoor set, the grappling hook and dash give NONE, and the bomb, super bomb and
    ''' multi shot give their shrapnel or sub-shot forms. Unlisted items give NONE either way.
    ''' </summary>
    Shared Function GetWeaponFromItem(item As ITEM_TYPE, useForDoor As Boolean) As WEAPON_TYPE
        Select Case item
            Case ITEM_TYPE.BIG_WEAP_GRAPPLING_HOOK
                If useForDoor Then Return WEAPON_TYPE.NONE
                Return WEAPON_TYPE.GRAPPLINGHOOK
            Case ITEM_TYPE.BIG_WEAP_BOMB
                If useForDoor Then Return WEAPON_TYPE.BOMB_SHRAPNEL
                Return WEAPON_TYPE.BOMB
            Case ITEM_TYPE.BIG_WEAP_ELECTRIC_SHOT
                Return WEAPON_TYPE.ELECTRIC_SHOT
            Case ITEM_TYPE.BIG_WEAP_FIRE_SHOT
                Return WEAPON_TYPE.FIRE_SHOT
            Case ITEM_TYPE.BIG_WEAP_ICE_SHOT
                Return WEAPON_TYPE.ICE_SHOT
            Case ITEM_TYPE.BIG_WEAP_DASH
                If useForDoor Then Return WEAPON_TYPE.NONE
                Return WEAPON_TYPE.DASH
            Case ITEM_TYPE.BIG_WEAP_GRENADE
                Return WEAPON_TYPE.GRENADE
            Case ITEM_TYPE.BIG_WEAP_MISSILE
                Return WEAPON_TYPE.MISSILE
            Case ITEM_TYPE.BIG_WEAP_POWER_SHOT
                Return WEAPON_TYPE.NORMAL_SHOT
            Case ITEM_TYPE.BIG_WEAP_MULTI_SHOT
                If useForDoor Then Return WEAPON_TYPE.MUTLI_SUB_SHOT
                Return WEAPON_TYPE.MULTI_SHOT
            Case ITEM_TYPE.BIG_WEAP_SUPER_BOMB
                If useForDoor Then Return WEAPON_TYPE.SUPER_BOMB_SHRAPNEL
                Return WEAPON_TYPE.SUPERBOMB
            Case ITEM_TYPE.BIG_WEAP_SUPER_GRENADE
                Return WEAPON_TYPE.SUPERGRENADE
            Case ITEM_TYPE.BIG_WEAP_SUPER_MISSILE
                Return WEAPON_TYPE.SUPERMISSILE
            Case Else
                Return WEAPON_TYPE.NONE
        End Select
    End Function

    Sub New()

    End Sub

    ''' <summary>
    ''' Without max the ability holds 5 and starts full, because Count copies MaxCount.
    ''' </summary>
    Sub New(typ As ITEM_TYPE, Optional max As Integer = 5)
        Me.Type = typ
        Me.MaxCount = max
        Me.Count = Me.MaxCount
        Me.ProvidesWeapon = GetWeaponFromItem(typ, False)
    End Sub


End Class
