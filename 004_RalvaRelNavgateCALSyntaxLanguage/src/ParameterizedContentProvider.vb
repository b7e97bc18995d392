#Region " Namespaces "

Imports System.Windows.Controls
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
Imports ActiproSoftware.Text

#End Region

Friend NotInheritable Class ParameterizedContentProvider
    Implements IParameterizedContentProvider

#Region " Fields "

    Private ReadOnly functionName As String
    Private ReadOnly returnValue As RalvaRel.Navgate.Parsing.CALObject.Value
    Private ReadOnly commonImageValue As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.CommonImage

#End Region

#Region " ParameterList "

    Public _parameters As RalvaRel.Navgate.Parsing.References.Parameters

#End Region

    Private currentParameterIndex As Integer?

#Region " New "

    Public Sub New(ByVal functionName2 As String, returnValue2 As RalvaRel.Navgate.Parsing.CALObject.Value, commonImage2 As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.CommonImage)
        Me.functionName = functionName2
        Me.returnValue = returnValue2
        Me.commonImageValue = commonImage2
    End Sub

#End Region

End Class
