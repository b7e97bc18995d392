Imports RalvaRel.Navgate.Parsing.Identification

Namespace Parsing


    Public NotInheritable Class Indentation

        ''' <summary>
        ''' Whether increase, decrease or to be ignored
        ''' </summary>
        ''' <remarks></remarks>
        Public Property IndentType() As IndentType

        Public Property Identity() As Identity

        ''' <summary>
        ''' If indent type is end then only start offset will be set. <see cref="EndOffset"/> can be used instead.
        ''' If indent type is with then start and end offset set. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Property WithScope() As WithScope

        ''' <summary>
        ''' If instance is temporary then it will be ignored when trying to identification an object 
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Temporary() As Boolean

        Public Overrides Function ToString() As String
            Return String.Format(ParseFunctions.FormatString, IndentType, Identity.Entity.Name)
        End Function

    End Class

End Namespace
