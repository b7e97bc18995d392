Imports RalvaRel.Navgate.Parsing.CALObject.Elements

Partial Friend NotInheritable Class XMLportElement

    Inherits ElementBase

    Private _caption As String
    Private _description As String
    Private _tableId As Integer
    Private _tableName As String
    Private _isTemporary As Boolean
    ''' <summary>
    ''' -1 marks the related table number as not yet worked out, since 0 already means no table.
    ''' </summary>
    Private _relatedTableNo As Integer

    Friend Property TableName As String
        Get
            Return _tableName
        End Get
        Set(ByVal value As String)
            _tableName = value
        End Set
    End Property

    Public Sub New(ByVal parent2 As IElementContainer)
        MyBase.New(parent2)
        _relatedTableNo = -1
    End Sub

    ''' <summary>
    ''' Worked out once and cached: own table 0 with a base result of 18 stores 18, and later calls
    ''' return 18 without asking again.
    ''' </summary>
    Public Overrides Function RelatedTableNo() As Integer
        If _relatedTableNo = -1 Then
            _relatedTableNo = ResolveTableNo(MyBase.RelatedTableNo())
        End If
        Return _relatedTableNo
    End Function

End Class
