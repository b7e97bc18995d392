Namespace Parsing

    Partial Public NotInheritable Class ParseObject

        Private pTableNo As Integer
        ''' <summary>
        ''' Created with this instance as owner, so SourceCode.MakeReady pops data item layers from
        ''' this object's Scope.
        ''' </summary>
        Private ReadOnly pSourceCode As New SourceCode(Me)

        ''' <summary>
        ''' The table no. of the object under check.
        ''' </summary>
        Friend Property TableNo As Integer
            Set(value As Integer)
                ' Set by Sentinel.Prepare before the object is checked; DataItemTableNo starts
                ' from it.
                pTableNo = value
            End Set
            Get
                Return pTableNo
            End Get
        End Property

        Friend ReadOnly Property SourceCode As SourceCode
            Get
                Return pSourceCode
            End Get
        End Property

    End Class

End Namespace
