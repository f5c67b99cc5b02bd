''' <summary>The compass direction an immovable faces; NotSet (-1) until chosen, as the other direction enums.</summary>
Public Enum eIDirection
    NotSet = -1
    North
    NorthEast
    East
    SouthEast
    South
    SouthWest
    West
    NorthWest
End Enum
