Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Implementation
Imports ActiproSoftware.Text.Parsing
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.CALObject


''' <summary>
''' Returns a cal procedure object if the offset is inside a cal procedure. If it is not then it returns nothing
''' </summary>
Partial Public NotInheritable Class GetProcedure

    ''' <summary>
    ''' Check to see if the offset is inside a procedure. If so then return the procedure object
    ''' </summary>
    ''' <param name="offset">The offset we want to find a procedure for</param>
    ''' <returns>A procedure object containing the cal code for the procedure (Sub or Function) otherwise nothing. </returns>
    Public Shared Function ProcedureAt(snapshot As ITextSnapshot, offset As Integer) As Procedure
        If Parsing.Settings.ErrorHandling Then
            Return ProcedureAtSafe(snapshot, offset)
        End If

        Return ProcedureAtCore(snapshot, offset)
    End Function


    ''' <summary>
    ''' Lets assume that out parsing will only throw up non-framework errors.
    ''' We still don't want them to break things. 
    ''' </summary>
    Private Shared Function ProcedureAtSafe(snapshot As ITextSnapshot, offset As Integer) As Procedure
        Try
            Return ProcedureAtCore(snapshot, offset)
        Catch ex As Exception
            ErrorDisplay.Display(ex)
        End Try
        Return Nothing
    End Function

    Private Shared Function ProcedureAtCore(snapshot As ITextSnapshot, offset As Integer) As Procedure

        Dim ParseInfo = EditorFunctions.GetParseData(snapshot)

        If Not ParseInfo Is Nothing Then
            Dim ParsedOffset As Integer = ParseInfo.OldOffset(snapshot, offset)
            If ParseInfo.Parser.ObjectTree Is Nothing Then
                Return Nothing
            End If

            Dim CurrentObject As IObjectNode = ParseInfo.Parser.ObjectTree.FindDescendantNode(ParsedOffset)
            If Not CurrentObject Is Nothing Then
                Return ProcedureOfNode(CurrentObject)
            End If
        End If

        Return Nothing

    End Function

    Private Shared Function ProcedureOfNode(ByVal node As IObjectNode) As Procedure
        Dim procedureNode As ObjectNodeProcedure = TryCast(node, ObjectNodeProcedure)
        If procedureNode Is Nothing Then
            Return Nothing
        End If
        Return procedureNode.Procedure
    End Function

End Class
