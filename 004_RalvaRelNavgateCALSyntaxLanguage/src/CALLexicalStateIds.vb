Imports ActiproSoftware.Text.Lexing.Implementation

''' <summary>
''' Contains constants for the different parse states.
''' </summary>
Friend NotInheritable Class CalLexicalStateIds
    Inherits LexicalStateIdProviderBase

#Region " StateDescriptionAttribute "

    Private NotInheritable Class StateDescriptionAttribute
        Inherits System.Attribute

        Private ReadOnly descriptionText As String

        Public Sub New(descriptionValue As String)
            Me.descriptionText = descriptionValue
        End Sub

        Public ReadOnly Property Description() As String
            Get
                Return Me.descriptionText
            End Get
        End Property


    End Class

#End Region

#Region " Constants "

    Public Const Comment As Integer = 2
    Public Const StringLiteral As Integer = 3
    Public Const Number As Integer = 5
    Public Const Identifier As Integer = 7
    Public Const Code As Integer = 8
    Public Const [Operator] As Integer = 9
    Public Const Keyword As Integer = 10
    Public Const Symbol As Integer = 11
    Public Const [Default] As Integer = 12

#End Region

#Region " Methods "

    ''' <summary>Returns the minimum allowed ID.</summary>
    Public Overrides ReadOnly Property MinId() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>Returns the maximum allowed ID.</summary>
    Public Overrides ReadOnly Property MaxId() As Integer
        Get
            Return [Default]
        End Get
    End Property

    ''' <summary>
    ''' Returns a value indicating if the specified ID is within a valid range.
    ''' </summary>
    Public Overrides Function ContainsId(ByVal id As Integer) As Boolean
        If id < Me.MinId Then
            Return False
        ElseIf id <= Me.MaxId Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>Returns the name of the constant that holds the ID.</summary>
    Public Overrides Function GetKey(ByVal id As Integer) As String
        Dim field = StateField(id)
        If field Is Nothing Then
            Return Nothing
        End If
        Return field.Name
    End Function

    ''' <summary>
    ''' Returns the description of the ID: the constant's StateDescription when it carries one,
    ''' otherwise its name.
    ''' </summary>
    Public Overrides Function GetDescription(ByVal id As Integer) As String
        Dim field = StateField(id)
        If field Is Nothing Then
            Return Nothing
        End If
        Dim description = CType(System.Attribute.GetCustomAttribute(field, GetType(StateDescriptionAttribute)), StateDescriptionAttribute)
        If description Is Nothing Then
            Return field.Name
        End If
        Return description.Description
    End Function

    Private Shared Function StateField(ByVal id As Integer) As System.Reflection.FieldInfo
        For Each field In GetType(CalLexicalStateIds).GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
            If field.IsLiteral AndAlso CInt(field.GetRawConstantValue()) = id Then
                Return field
            End If
        Next
        Return Nothing
    End Function

#End Region

End Class
