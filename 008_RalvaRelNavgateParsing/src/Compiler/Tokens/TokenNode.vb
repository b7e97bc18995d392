Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace Compiler.Tokens

    ''' <summary>
    ''' Represents a general purpose token
    ''' </summary>
Public NotInheritable Class TokenNode
        Inherits TokenBase

    Private _Type As Tokens.TokenType = TokenType.Node

    Friend Overrides Property Type() As TokenType
        Get
            Return Me._Type
        End Get
        Set(ByVal value As TokenType)
            Me._Type = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the parent node
    ''' </summary>
    Friend Property ParentNode As ISyntaxNode

    ''' <summary>
    ''' Gets or sets the value of the token.
    ''' </summary>
    Friend Property Node As ISyntaxNode


    ''' <summary>
    ''' Gets the start offset of the text value this token represents
    ''' </summary>
    Friend Overrides ReadOnly Property StartOffset() As Integer
        Get
            Return Me.Node.StartOffset
        End Get
    End Property

    ''' <summary>
    ''' Gets the end offset of the text value this token represents
    ''' </summary>
    Friend Overrides ReadOnly Property EndOffset() As Integer
        Get
            Return Me.Node.EndOffset
        End Get
    End Property


    ''' <summary>
    ''' Gets the location this token starts at
    ''' </summary>
    Friend Overrides Property StartLocation() As Location
        Get
            If MyBase.StartLocation Is Nothing Then
                If Me.ParentNode Is Nothing Then
                    Return Nothing
                Else
                    For i As Integer = 0 To Me.ParentNode.Tokens.Count - 1
                        If Me.ParentNode.Tokens(i).Type = TokenType.Empty Then
                            Continue For
                        Else
                            Return Me.ParentNode.Tokens(i).StartLocation
                        End If
                    Next
                    Return Nothing
                End If
            Else
                Return MyBase.StartLocation
            End If
        End Get
        Set(ByVal value As Location)
            MyBase.StartLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the location this token ends at
    ''' </summary>
    Friend Overrides Property EndLocation() As Location
        Get
            If MyBase.EndLocation Is Nothing Then
                If Me.ParentNode Is Nothing Then
                    Return Nothing
                Else
                    For i As Integer = Me.ParentNode.Tokens.Count - 1 To 0 Step -1
                        If Me.ParentNode.Tokens(i).Type = TokenType.Empty Then
                            Continue For
                        Else
                            Return Me.ParentNode.Tokens(i).EndLocation
                        End If
                    Next
                    Return Nothing
                End If
            Else
                Return MyBase.EndLocation
            End If
        End Get
        Set(ByVal value As Location)
            MyBase.EndLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a string repesentation of the token
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Node.ToString
    End Function


End Class
End Namespace
