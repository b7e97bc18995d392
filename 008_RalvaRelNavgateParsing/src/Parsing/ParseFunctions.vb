Imports System.Runtime.CompilerServices
Imports System.Text
Imports RalvaRel.Navgate.Parsing.Conversion

Namespace Parsing
''' <summary>
''' Helpers for reading and writing C/AL text, and the characters of its filter and namespace
''' syntax.
''' </summary>
Public Module ParseFunctions

#Region "Filter and namespace syntax"

    Friend Const Is_Equals As String = "="
    Friend Const Is_Bracketstring As String = "=CONST("
    Friend Const Is_FilterStart As String = "=FILTER("
    Friend Const Is_FieldStart As String = "=FIELD("
    Friend Const Is_ValueFilterStart As String = "FILTER("
    Friend Const Is_UpperLimitStart As String = "UPPERLIMIT("
    Friend Const Is_Close As String = ")"
    Friend Const Is_Literal As String = "'"
    Friend Const Is_Leading As String = """"
    Friend Const Is_FilterType As String = "FILTER"
    Friend Const Is_Or As String = "|"
    Friend Const Is_And As String = "&"
    Friend Const Is_LessThan As String = "<"
    Friend Const Is_GreaterThan As String = ">"
    Friend Const BS_Filter As String = """"
    Friend Const BS_DoubleFilter As String = """"""
    Friend Const FIELD_Keyword As String = "FIELD"
    Friend Const FILTER_Keyword As String = "FILTER"
    Friend Const UPPERLIMIT_Keyword As String = "UPPERLIMIT"
    Friend Const Is_NamespaceSeparator As String = ";"

#End Region

    ''' <summary>   Format of the debug text of scopes, indentations and entities.   </summary>
    Friend Const FormatString As String = "{0} {1}"

    ''' <summary>   Appends text and returns the number of characters appended.   </summary>
    <Extension>
    Public Function AppendSb(sb As StringBuilder, text As String) As Integer
        sb.Append(text)
        Return Len(text)
    End Function

    ''' <summary>   Quotes text when it holds any of the given characters.   </summary>
    <Extension>
    Public Function Escape(text As String, ParamArray characters As String()) As String
        For Each character As String In characters
            If InStr(text, character, CompareMethod.Binary) > 0 Then
                Return """" & text & """"
            End If
        Next
        Return text
    End Function

    ''' <summary>   Quotes a name that is not a plain identifier.   </summary>
    Public Function EscapeName(name As String) As String
        If String.IsNullOrEmpty(name) Then Return name
        For Each character As Char In name
            If Not (Char.IsLetterOrDigit(character) OrElse character = "_"c) Then
                Return """" & name & """"
            End If
        Next
        Return name
    End Function

    ''' <summary>   Escapes text for display as HTML.   </summary>
    <Extension>
    Public Function HtmlEscape(text As String) As String
        Return System.Net.WebUtility.HtmlEncode(text)
    End Function

    ''' <summary>
    ''' Writes the lines of a procedure body, indented by startPos. A blank line keeps the indentation
    ''' too, so that Obj.GetCal's collapse of two line breaks into one leaves it.
    ''' </summary>
    Friend Sub WriteCode(codeBuilder As CodeBuilder, code As String, startPos As Integer)
        If String.IsNullOrEmpty(code) Then Return
        Dim lines As String() = Split(Replace(code, vbCrLf, vbLf), vbLf)
        ' The last line break ends the body: the empty text after it is no line.
        Dim lastLine As Integer = If(Right(code, 1) = vbLf, lines.Length - 2, lines.Length - 1)
        For index As Integer = 0 To lastLine
            codeBuilder.Code.AppendLine(Space(startPos + 2) & lines(index))
        Next
    End Sub

End Module
End Namespace
