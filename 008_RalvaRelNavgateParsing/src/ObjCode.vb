''' <summary>   Separators of the C/AL object text.   </summary>
Friend NotInheritable Class ObjCode

    ''' <summary>   Written after a property name, before the value.   </summary>
    Friend Const colSep As String = "="

    ''' <summary>   Written after the language code of a caption, before the caption.   </summary>
    Friend Const languageSep As String = "="

End Class
