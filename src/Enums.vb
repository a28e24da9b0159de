''' <summary>
''' Defines the named constant sets for map boundaries, exploration state, tile kinds and flags,
''' room layouts, object and movement states, liquids, pickups, weapons and sprite image states.
''' Each member without an explicit value takes the previous value plus one, starting at zero, so
''' its number depends on its position in the list.
''' </summary>
Public Enum BOUNDRY
    TOP
    BOTTOM
    LEFT
    RIGHT
End Enum

Public Enum EXPLORED_TYPE As Integer
    HIDDEN
    REVEALED
    EXPLORED
End Enum

Public Enum SHOT_TARGET
    EVERYONE
    PLAYER
    NOBODY
End Enum

''' <summary>
''' NONE takes 0, which is the value an unassigned SPRITE_TYPE variable holds.
''' </summary>
Public Enum SPRITE_TYPE As Integer
    NONE
    PRIMITIVE_LINE
    PRIMITIVE_CIRCLE
    FULL
End Enum

Public Enum DAMAGE_EFFECT As Integer
    NONE
    ZAP
    WIGGLE
    SLOW
End Enum

Public Enum IMAGE_TYPE As Integer
    SIMPLE
    COMPOUND
End Enum

''' <summary>
''' Values run from AIR = 0 to PORTAL = 11, and inserting a member renumbers every later one.
''' </summary>
Public Enum TILE_TEMPLATE As Integer
    AIR
    LIQUID
    LAVA
    SPIKES
    GROUND
    HORIZONTAL_DOOR
    VERTICAL_DOOR
    TELEPORTER
    SECTORMOVE
    GRASS
    GRASS2
    PORTAL
End Enum

Public Enum TILE_FLAG As Integer
    NONE
    DAMAGING
    SECTOR_CHANGING
    BLOCK_AI
End Enum

''' <summary>
''' Explicit values pin AIR, SOLID and LIQUID to 0, 1 and 2, so reordering these lines leaves their
''' numbers unchanged.
''' </summary>
Public Enum TILE_TYPE As Integer
    AIR = 0
    SOLID = 1
    LIQUID = 2
End Enum

Public Enum ROOM_TYPE
    RANDOM              'Required: ALL
    FULL_PLATFORMS      'Required: Plaform
    DOOR_PLATFORMS      'Required: Plaform
    HILLY               'Required: Plaform
    VERTICAL_TOWERS     'Required: Plaform
    PLATFORMS_POOLS     'Required: Plaform, Pool, Liquid
    PLATFORM_SPIKES     'Required: Plaform, Spike
    PLATFORM_VERTS      'Required: Plaform
    LARGE_POOL          'Required: Pool, Liquid
    POOL_PIT            'Required: Pool, Liquid
    TUNNELS             'Required: Ground, Liquid
End Enum

Public Enum OBJECT_STATE
    STANDING
    FALLING
    SWIMMING
    UNKNOWN
End Enum

Public Enum MOVEMENT_TYPE
    STATIONARY
    FIXED
    NORMAL_WALK
    BOUNCING
    FLYING
    SWIMMING
    PLAYER_CONTROLLED
End Enum

Public Enum LIQUID_SUBMERGE
    NONE
    WATER
    LAVA
End Enum

''' <summary>
''' NONE is 0 and the eight SMALL_ entries take 1 to 8, so BIG_WEAP_DASH is 9 and BIG_GENERATOR is
''' 32.
''' </summary>
Public Enum ITEM_TYPE
    NONE
    SMALL_MISSILES
    SMALL_BOMBS
    SMALL_GRENADES
    SMALL_SUPER_MISSILES
    SMALL_SUPER_BOMBS
    SMALL_SUPER_GRENADES
    SMALL_HEALTH
    SMALL_SUPER_HEALTH

    BIG_WEAP_DASH
    BIG_WEAP_MULTI_SHOT
    BIG_WEAP_POWER_SHOT
    BIG_WEAP_BOMB
    BIG_WEAP_MISSILE
    BIG_ROLLERBALL
    BIG_SHIELDS
    BIG_TELEPORTER
    BIG_WEAP_GRENADE
    BIG_SWIM_SUIT
    BIG_WEAP_ELECTRIC_SHOT
    BIG_WEAP_FIRE_SHOT
    BIG_HEALTH_PACK
    BIG_LAVA_SUIT
    BIG_WEAP_ICE_SHOT
    BIG_ROLLERBALL_JUMP
    BIG_DOUBLE_JUMP
    BIG_CHARGE_SHOT
    BIG_WEAP_SUPER_BOMB
    BIG_WEAP_SUPER_GRENADE
    BIG_WEAP_SUPER_MISSILE
    BIG_WEAP_GRAPPLING_HOOK
    BIG_MEGA_JUMP
    BIG_GENERATOR
End Enum

''' <summary>
''' NONE is 0, so a default-initialised WEAPON_TYPE holds NONE, and SMOKE ends the list at 22.
''' </summary>
Public Enum WEAPON_TYPE
    NONE
    DASH
    WATER
    NORMAL_SHOT
    ICE_SHOT
    MULTI_SHOT
    MUTLI_SUB_SHOT
    FIRE_SHOT
    ELECTRIC_SHOT
    BOUNCY_ELECTRIC_SHOT
    MISSILE
    SUPERMISSILE
    BOMB
    SUPERBOMB
    GRENADE
    SUPERGRENADE
    GRAPPLINGHOOK
    SHRAPNEL
    BOMB_SHRAPNEL
    SUPER_BOMB_SHRAPNEL
    METAL_SHRAPNEL
    LAVA
    SMOKE
End Enum

Public Enum IMAGE_STATE
    STANDING
    JUMPING
    WALKING
    FORWARD
    UP
    DOWN
    DIAGUP
    DIAGDOWN
    ROLLING
End Enum

Public Enum IMAGE_SECTION
    TOP
    BOTTOM
    ''' <summary>
    ''' NONE is set to -1 so it stays clear of the 0 and 1 that TOP and BOTTOM take implicitly.
    ''' </summary>
    NONE = -1
End Enum
