' Supplies the parameter-info tip for one function. Name, return value and icon are fixed at
' construction. The caller fills the public _parameters, and the session sets ParameterIndex as
' the caret moves between arguments. GetContent rebuilds the markup on every call, escaping each
' text part and bolding the current parameter, then renders it through HtmlContentProvider.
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

    ''' <summary>
    ''' Filled by the caller after construction. Nothing gives an empty list, shown as name().
    ''' </summary>
    Public _parameters As RalvaRel.Navgate.Parsing.References.Parameters

#End Region

    ''' <summary>
    ''' Nothing means no parameter is highlighted.
    ''' </summary>
    Private currentParameterIndex As Integer?

#Region " New "

    Public Sub New(ByVal functionName As String, returnValue As RalvaRel.Navgate.Parsing.CALObject.Value, commonImage As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.CommonImage)
        Me.functionName = functionName
        Me.returnValue = returnValue
        Me.commonImageValue = commonImage
    End Sub

#End Region

#Region " ParameterIndex "

    Public Property ParameterIndex As Integer? Implements IParameterizedContentProvider.ParameterIndex
        Get
            Return currentParameterIndex
        End Get
        Set(value As Integer?)
            currentParameterIndex = value
        End Set
    End Property

#End Region

#Region " GetContent "

    ''' <summary>
    ''' The signature as markup: name(parameters) and the return value, the current parameter in bold.
    ''' </summary>
    Public Function GetContent() As Object Implements IContentProvider.GetContent
        Dim builder As New System.Text.StringBuilder()
        ' Escaping keeps characters such as < and & in names from being read as markup.
        builder.Append(System.Security.SecurityElement.Escape(functionName))
        builder.Append("(")
        If _parameters IsNot Nothing Then
            For index As Integer = 0 To _parameters.ParameterList.Count - 1
                ' The flag is True only for the first entry.
                Dim parameterText As String = System.Security.SecurityElement.Escape(_parameters.ParameterList(index).ParameterDescription(index = 0))
                ' The highlight is decided by identity: the item that the Parameters indexer
                ' returns for the current index must be this same list entry. Indexes are not
                ' compared.
                If currentParameterIndex.HasValue AndAlso _parameters(currentParameterIndex.Value) Is _parameters.ParameterList(index) Then
                    builder.Append("<Bold>" + parameterText + "</Bold>")
                Else
                    builder.Append(parameterText)
                End If
            Next
        End If
        builder.Append(")")
        ' A return value whose ValueType is None adds no " : value" suffix.
        If returnValue IsNot Nothing AndAlso returnValue.ValueType <> RalvaRel.Navgate.Parsing.CALObject.ValueType.None Then
            builder.Append(" : " + System.Security.SecurityElement.Escape(returnValue.ToString()))
        End If
        ' Returns the rendered content, not the provider itself.
        Return New HtmlContentProvider(builder.ToString()).GetContent()
    End Function

#End Region

End Class
