' Marks a doorway at a tile position with a facing direction, a linked room and an optional target
' sector index. LockDoor collects the door's tiles once. It makes ordinary doors indestructible
' while remembering their destruction type, and turns portal tiles into invisible air. UnlockDoor
' reverses this and discards the list, so it must follow a LockDoor. The room link, the remembered
' destruction and the tile list are excluded from serialization.
Imports Microsoft.Xna.Framework.Graphics

<Serializable>
Public Class GTRoomPassage
    Public X As Integer
    Public Y As Integer
    <NonSerialized>
    Public ToRoom As GTRoom
    Public IsPortal As Boolean
    Public IsHidden As Boolean
    Public DoorDir As GTSector.DRAW_DIRECTION


    <NonSerialized>
    Private PrevDestruction As WEAPON_TYPE
    Public ToSectorIndex As Integer
    Public Sub New()
    End Sub
    Public Sub New(XX As Integer, YY As Integer, ByRef _toroom As GTRoom, dir As GTSector.DRAW_DIRECTION, portal As Boolean, hidden As Boolean, Optional toSector As Integer = -1)
        X = XX
        Y = YY
        ToRoom = _toroom
        DoorDir = dir
        IsPortal = portal
        IsHidden = hidden
        ToSectorIndex = toSector
    End Sub
    <NonSerialized>
    Public LockedTiles As List(Of GTTile)


    ''' <summary>
    ''' Walks three tiles centred on (X,Y): horizontally for UP/DOWN doors and vertically for
    ''' LEFT/RIGHT. Portals first shift one tile on the other axis, e.g. a DOWN door at (10,5)
    ''' checks (9..11,5), but as a portal it checks (9..11,4). Only tiles with a destruction type or
    ''' the SECTOR_CHANGING flag are kept, so the list can be shorter than three.
    ''' </summary>
    Private Function GetDoorTiles() As List(Of GTTile)

        Dim Tiles As New List(Of GTTile)

        Dim incX As Integer
        Dim incY As Integer
        Dim picX As Integer = X
        Dim picY As Integer = Y

        Select Case DoorDir
            Case GTSector.DRAW_DIRECTION.DOWN
                If IsPortal Then
                    picY -= 1
                End If

                picX -= 1
                incX = 1
            Case GTSector.DRAW_DIRECTION.UP
                If IsPortal Then
                    picY += 1
                End If

                picX -= 1
                incX = 1
            Case GTSector.DRAW_DIRECTION.LEFT
                If IsPortal Then
                    picX += 1
                End If

                picY -= 1
                incY = 1
            Case GTSector.DRAW_DIRECTION.RIGHT
                If IsPortal Then
                    picX -= 1
                End If

                picY -= 1
                incY = 1
        End Select

        For i As Integer = 1 To 3
            Dim tile As GTTile = GentrieveGame.LoadedSector.GetTile(picX, picY)

            If Not tile.Destruction = WEAPON_TYPE.NONE Or tile.Flags = TILE_FLAG.SECTOR_CHANGING Then
                Tiles.Add(tile)
            End If

            picX += incX
            picY += incY
        Next

        Return Tiles
    End Function
    ''' <summary>
    ''' Only the first non-NONE destruction is remembered, and a second lock keeps the first lock's
    ''' tiles, so locking twice keeps the original. One value is restored to every tile.
    ''' </summary>
    Public Sub LockDoor()

        If LockedTiles Is Nothing Then LockedTiles = GetDoorTiles()


        Select Case IsPortal
            Case False
                For Each t In LockedTiles
                    If PrevDestruction = WEAPON_TYPE.NONE Then
                        PrevDestruction = t.Destruction
                    End If
                    t.Destruction = WEAPON_TYPE.NONE
                    t.UpdateDestruction(True)
                    If Not IsHidden Then
                        ' While locked, visible doors are tinted white; UnlockDoor restores the
                        ' weapon tint.
                        t.Tint = Color.White
                    End If
                Next
            Case True
                ' Portal tiles become invisible, unflagged air; unlocking turns them back into
                ' visible SECTOR_CHANGING liquid, whatever they were before.
                For Each t In LockedTiles
                    t.Visible = False
                    t.Flags = TILE_FLAG.NONE
                    t.Type = TILE_TYPE.AIR
                Next
        End Select
    End Sub
    Public Sub UnlockDoor()

        Select Case IsPortal
            Case False
                For Each t In LockedTiles
                    t.Destruction = PrevDestruction
                    If Not IsHidden Then
                        t.Tint = GTSprite.GetWeaponTintColor(t.Destruction)
                    End If
                Next

                ' Reset so the next LockDoor reads a fresh value from the tiles.
                PrevDestruction = WEAPON_TYPE.NONE
            Case True
                For Each t In LockedTiles
                    t.Visible = True
                    t.Flags = TILE_FLAG.SECTOR_CHANGING
                    t.Type = TILE_TYPE.LIQUID
                Next
        End Select

        ' Dropping the list makes the next LockDoor collect the tiles again.
        LockedTiles.Clear()
        LockedTiles = Nothing
    End Sub


End Class
