''' <summary>A permission choice of a custom role setup: not set, allowed or denied.</summary>
Public Enum ePermissionType
    NotSet
    Allow
    Deny
End Enum
