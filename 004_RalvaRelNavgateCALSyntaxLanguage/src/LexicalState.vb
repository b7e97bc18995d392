Imports ActiproSoftware.Text.Lexing.Implementation

''' <summary>
''' Represents a lexical state for a specific language.
''' </summary>
Friend NotInheritable Class LexicalState
    Inherits LexicalStateBase

#Region " Private Members "

    Private primaryValue As Integer
    Private secondaryValue As Integer

#End Region

    Public Sub New(ByVal id As Integer, ByVal key As String)
        MyBase.New(id, key)
    End Sub

End Class
