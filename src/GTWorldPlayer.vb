Imports Microsoft.Xna.Framework.Graphics

Partial Public Class GTWorld

    ''' <summary>
    ''' Places the home portal on a free spot of the room's floor and returns the player standing in
    ''' it, armed with the power shot. The player is not inserted into a sector here.
    ''' </summary>
    Function CreatePlayer(ByRef room As GTRoom) As GTActor
        Dim sector As GTSector = SectorForRoom(room)
        Dim player As New GTActor("player", "hero", IMAGE_TYPE.COMPOUND)
        player.Movement = MOVEMENT_TYPE.PLAYER_CONTROLLED
        player.Sprite.UpdateSize(ROLL_SIZE, PLAYER_SIZE)
        player.Sprite.Tint = Color.Orange
        player.MaxHealth = GentrieveGame.PlayerStartHealth
        player.Health = player.MaxHealth
        GentrieveGame.MouseAction(PRIMARY_ACTION) = player.AddAbility(ITEM_TYPE.BIG_WEAP_POWER_SHOT)

        room.MoveObjToValidSpace(sector, player, False, True)
        Dim spot As GTTile = sector.GetTile(player.X - player.Sprite.TotalSizeX / 2, player.Y)
        PortalTile = New GTTile(TILE_TEMPLATE.PORTAL)
        PortalTile.MyX = spot.MyX
        PortalTile.MyY = spot.MyY
        sector.Tiles(spot.MyX, spot.MyY) = PortalTile
        StartX = PortalTile.MyX * TILE_SIZE
        StartY = PortalTile.MyY * TILE_SIZE

        player.X = StartX + player.Sprite.TotalSizeX / 2
        player.Y = StartY
        Return player
    End Function

End Class
