' Stand-in for ADODB (Microsoft ActiveX Data Objects): the enums that the program names.
Public Enum CursorTypeEnum
    adOpenUnspecified = -1
    adOpenStatic = 3
End Enum

Public Enum CursorLocationEnum
    adUseClient = 3
End Enum

Public Enum LockTypeEnum
    adLockUnspecified = -1
    adLockReadOnly = 1
    adLockOptimistic = 3
End Enum

Public Enum CommandTypeEnum
    adCmdUnspecified = -1
    adCmdFile = 256
End Enum

Public Enum AffectEnum
    adAffectCurrent = 1
End Enum

Public Enum ResyncEnum
    adResyncAllValues = 2
End Enum

Public Enum PersistFormatEnum
    adPersistXML = 1
End Enum

Public Enum StreamTypeEnum
    adTypeBinary = 1
End Enum
