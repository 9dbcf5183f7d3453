' Lists four certificate storage choices, valued zero to three.
Namespace DigitalSigningOld
Public Enum StorageType
    Storage_MY = 0
    Storage_ROOT = 1
    Storage_CA = 2
    Storage_SPC = 3
End Enum
End Namespace
