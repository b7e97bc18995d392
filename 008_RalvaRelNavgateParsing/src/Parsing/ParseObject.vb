Namespace Parsing

    Partial Public NotInheritable Class ParseObject

        Private pBg As Integer
        Private ReadOnly pSourceCode As New SourceCode(Me)

        ''' <summary>
        ''' The table no. of the object under check.
        ''' </summary>
        Friend Property Bg As Integer
            Set(value As Integer)
                pBg = value
            End Set
            Get
                Return pBg
            End Get
        End Property

        Friend ReadOnly Property SourceCode As SourceCode
            Get
                Return pSourceCode
            End Get
        End Property

    End Class

End Namespace
