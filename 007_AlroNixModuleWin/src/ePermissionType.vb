''' <summary>
''' Whether a role is allowed an operation, denied it, or neither.
''' </summary>
Public Enum ePermissionType
    NotSet
    Allow
    Deny
End Enum
