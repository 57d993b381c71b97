''' <summary>
'''   How a file is transferred: by its extension, as text or as bytes (the index of the transfer-mode combo).
''' </summary>
Public Enum AwTransferMode
    Auto
    Ascii
    Binary
End Enum

''' <summary>
'''   Data connection mode.
''' </summary>
Public Enum AwConnectMode
    Passive
    Active
End Enum

''' <summary>
'''   Form in which a permission is written ("rw-r--r--" or "644").
''' </summary>
Public Enum AwPermissionFormat
    Unknown
    Text
    Number
End Enum
