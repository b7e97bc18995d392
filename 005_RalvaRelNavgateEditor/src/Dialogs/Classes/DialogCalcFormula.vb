' An editable copy of a calc-formula property for the calc-formula dialog. The constructor copies
' the type, sign, table, field and filters, and it also looks up the table number by name.
' PropertyCalcFormula writes back everything except TableNo, which exists only for display and
' lookup. FiltersString gives the filters a text form for editing.
Imports RalvaRel.Navgate.Parsing

Namespace Dialogs.Classes


Public NotInheritable Class DialogCalcFormula

    Public Property CalcFormulaType As CALObject.CalcFormulaType
    Public Property ReverseSign As Boolean
    Public Property TableNo As Integer
    Public Property TableName As String
    Public Property FieldName As String
    Public Property Filters As DialogFilters
    Public Property FiltersString As String
        Get
            If Filters Is Nothing Then
                ' A missing filter set reads as an empty string rather than failing.
                Return ""
            Else
                Return Filters.ToString
            End If
        End Get
        Set(value As String)
            ' Parses into the existing filter object, which both constructors create, instead of
            ' replacing it.
            Filters.ParseText(value)
        End Set
    End Property

    Public Sub New()
        Filters = New DialogFilters
    End Sub


    Public Sub New(propertyCalcFormula As CALObject.Properties.PropertyCalcFormula)
        Filters = New DialogFilters
        CalcFormulaType = propertyCalcFormula.CalcFormulaType
        ReverseSign = propertyCalcFormula.ReverseSign
        ' The number is resolved from the table name at construction time only. Later edits to
        ' TableName do not update it.
        TableNo = References.ReferenceBox.GetObjectNo(CALObject.ObjectType.Table, propertyCalcFormula.TableName)
        TableName = propertyCalcFormula.TableName
        FieldName = propertyCalcFormula.FieldName
        Filters = New DialogFilters(propertyCalcFormula.Filters)


    End Sub

    Public Function PropertyCalcFormula(propertyCalcFormula2 As CALObject.Properties.PropertyCalcFormula) As CALObject.Properties.PropertyCalcFormula
        propertyCalcFormula2.CalcFormulaType = CalcFormulaType
        propertyCalcFormula2.ReverseSign = ReverseSign
        propertyCalcFormula2.TableName = TableName
        propertyCalcFormula2.FieldName = FieldName
        ' The filters are converted back to the object-model form, so text edits made through
        ' FiltersString end up in the property.
        propertyCalcFormula2.Filters = Filters.ObjectFilters
        Return propertyCalcFormula2
    End Function


End Class


End Namespace
