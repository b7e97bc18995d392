''' <summary>   Control characters the readers test for.   </summary>
Friend Enum SpecialCharacters
    ShiftIn = 15
End Enum
