''' <summary>
'''   Shell special folder that FolderBrowser browses from (the shell's CSIDL number).
''' </summary>
Public Enum SpecialFolder
    Desktop = 0
End Enum
