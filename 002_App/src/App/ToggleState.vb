' Two-valued switch where Off is 0 and On is 1.
Namespace App
    Friend Enum ToggleState As Integer
        Off = 0
        ''' <summary>
        ''' Brackets let the keyword On serve as a member name.
        ''' </summary>
        [On] = 1
    End Enum
End Namespace
