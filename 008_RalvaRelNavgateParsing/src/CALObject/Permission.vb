Imports System.Text
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject
''' <summary>   One entry of a permissions property: the table data and the rights on it.   </summary>
Public NotInheritable Class Permission

#Region "Properties"

    Public Property ObjectNo As Integer
    Public Property Read As Boolean
    Public Property Insert As Boolean
    Public Property Modify As Boolean
    Public Property Delete As Boolean
    Public Property Range As New Range

#End Region

#Region "Methods"

    ''' <summary>   Writes the entry as PropertyPermissions.ParseText reads it.   </summary>
    Friend Sub RebuildText(sb As StringBuilder)
        sb.Append(PermissionType.TableData.ToString())
        sb.Append(" "c)
        sb.Append(ObjectNo)
        sb.Append("="c)
        If Read Then sb.Append("M")
        If Insert Then sb.Append("V")
        If Modify Then sb.Append("R")
        If Delete Then sb.Append("[")
    End Sub

#End Region

End Class
End Namespace
