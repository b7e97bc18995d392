Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Messages reported by the syntax nodes.
    ''' </summary>
    Friend NotInheritable Class ErrorLang

        ''' <summary>
        ''' The private constructor keeps the class from being created; callers read the messages
        ''' through its shared properties.
        ''' </summary>
        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property ExpectedDoFound() As String
            Get
                ' This message and the next ones up to ExpectedSemiColon have no placeholders, so
                ' they are reported as they stand, without String.Format.
                Return "Expected DO, found another token."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedDoAfterRecord() As String
            Get
                Return "Expected DO after the record, found another token."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedRecord() As String
            Get
                Return "Expected a record after WITH."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedDo() As String
            Get
                Return "Expected DO."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedThen() As String
            Get
                Return "Expected THEN."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedUntil() As String
            Get
                Return "Expected UNTIL."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedSemiColon() As String
            Get
                Return "Expected a semicolon."
            End Get
        End Property

        ''' <summary>   {0}: the token.   </summary>
        Friend Shared ReadOnly Property UnexpectedToken() As String
            Get
                ' The token text goes into {0} through String.Format, between the quotes.
                Return "Unexpected '{0}'."
            End Get
        End Property

        ''' <summary>   {0}: the name.   </summary>
        Friend Shared ReadOnly Property UnknownIdentifier() As String
            Get
                ' The name goes into {0} as written in the code, between the quotes.
                Return "Unknown identifier '{0}'."
            End Get
        End Property

        ''' <summary>   {0}: the object type, {1}: the number.   </summary>
        Friend Shared ReadOnly Property UnknownObject() As String
            Get
                ' Variable.Parse formats this with the value type and then the object number, so a
                ' value type with object number 18 reads as its enum name followed by "18 does not
                ' exist."
                Return "{0} {1} does not exist."
            End Get
        End Property

        ''' <summary>   {0}: the type found, {1}: the type expected.   </summary>
        Friend Shared ReadOnly Property IncompatibleType() As String
            Get
                ' The found type must be the first argument and the expected one the second;
                ' swapping them reverses the message.
                Return "Type {0} cannot be used as {1}."
            End Get
        End Property

    End Class
End Namespace
