' Read, Write and Execute take separate bits, so they combine with Or, e.g. Read Or Write = 6.
Namespace App
    Friend Enum AccessFlags As Integer
        Read = 2
        Write = 4
        Execute = 8
    End Enum
End Namespace
