' Obj holds one C/AL object: its header fields (type, number, name, date, time, modified flag,
' version list), its sections, variables and procedures, and the source ranges found while
' parsing. For the property grid, header property ids are answered from the typed fields, while
' every other property lives in the Properties collection and is looked up by id. GetCal renders
' the object back to text through ObjToCALCode. Parse reports procedures with repeated ids or
' names, then hands variable checks to Procedure.ValidateVariables. For relations, the object
' reports TableNo as both the related and the filter table.
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Parsing.Errors
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Conversion

Namespace CALObject
Public NotInheritable Class Obj
    Implements IVariableContainer
    Implements ISectionContainer
    Implements IPropertyContainer
    Implements IRelationProvider

    Public Property ObjectSetId As Integer
    Public Property ObjectType As Integer
    Public Property ObjectNo As Integer
    Public Property Name As String
    Public Property Modified As Boolean
    ''' <summary>
    ''' This initial date marks the date as unset: while ObjectDate still equals it,
    ''' GetPropertyByPropertyType returns empty text for the Date property.
    ''' </summary>
    Public Property ObjectDate As Date = #1/1/1753#
    Public Property ObjectTime As Date
    Public Property VersionList As String
    Friend Property VersionNo As Decimal = 6
    Friend Property TableNo As Integer
    Friend Property HeaderRange As New Range
    Friend Property BodyRange As New Range
    Friend Property CodeRange As New Range
    Friend Property EndRange As Range
    Friend Property Range As New Range Implements IPropertyContainer.Range
    Friend Property Location As Location
    Public Property Documentation As String
    Public Property DocumentationRange As New Range
    Friend Property Sections As New Collection(Of ISection) Implements ISectionContainer.Sections
    Public Property Variables As New Collection(Of Variable) Implements IVariableContainer.Variables
    Public Property Procedures As New Collection(Of Procedure)

    Public ReadOnly Property ObjectTypeName As String
        Get
            Return CALObject.ObjectType.GetById(ObjectType).Name
        End Get
    End Property

#Region "ISectionContainer Members"

    ''' <summary>
    ''' Linear scan that returns the first variable whose Id matches, or Nothing when none does. If
    ''' ids repeat, the earliest one in collection order wins.
    ''' </summary>
    Public Function GetVariableById(variableId As Integer) As Variable

        For Each candidate In Variables

            If candidate.Id = variableId Then
                Return candidate

            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first section with a matching SectionId and ignores any later duplicates, or
    ''' returns Nothing if there is none. CType throws InvalidCastException if that section is not a
    ''' SectionBase.
    ''' </summary>
    Public Function GetSectionBySectionType(sectionId As Integer) As SectionBase Implements ISectionContainer.GetSectionBySectionType
        For Each section In From s In Sections Where s.SectionId = sectionId
            Return CType(section, SectionBase)
        Next
        Return Nothing
    End Function

    Friend Property Properties As New Collection(Of IProperty) Implements IPropertyContainer.Properties
    ''' <summary>
    ''' Header ids are built fresh on each call from the typed fields, so for those ids the
    ''' Properties collection is never consulted. All other ids fall through to a first-match scan
    ''' of Properties.
    ''' </summary>
    Friend Function GetPropertyByPropertyType(propertyId As Integer) As IProperty Implements IPropertyContainer.GetPropertyByPropertyType
        Select Case propertyId
            Case PropertyType.ObjectType
                Return PropertyType.CreateNew(Me, PropertyType.ObjectType, CALObject.ObjectType.GetById(ObjectType).Name)
            Case PropertyType.ObjectNo
                Return PropertyType.CreateNew(Me, PropertyType.ObjectNo, ObjectNo.ToString())
            Case PropertyType.Name
                Return PropertyType.CreateNew(Me, PropertyType.Name, Name)
            Case PropertyType.Date
                ' An unset date gives "". Any other date gives ObjectDate.ToString(), which is
                ' formatted by the current culture.
                If ObjectDate <> #1/1/1753# Then
                    Return PropertyType.CreateNew(Me, PropertyType.Date, ObjectDate.ToString())
                Else
                    Return PropertyType.CreateNew(Me, PropertyType.Date, "")
                End If
            Case PropertyType.Time
                Return PropertyType.CreateNew(Me, PropertyType.Time, ObjectTime.ToString())
            Case PropertyType.Modified
                Return PropertyType.CreateNew(Me, PropertyType.Modified, Modified.ToString())
            Case PropertyType.VersionList
                Return PropertyType.CreateNew(Me, PropertyType.VersionList, VersionList)
        End Select
        ' Properties has a setter and can be replaced with Nothing, so the scan is guarded and
        ' then returns Nothing.
        If Not IsNothing(Properties) Then
            For Each headProperty In Properties
                If headProperty.PropertyId = propertyId Then
                    Return headProperty
                End If
            Next
        End If
        Return Nothing
    End Function

#End Region

    Public Overrides Function ToString() As String
        ' Uses the numeric ObjectType rather than its name. For example, type 5, number 50000 and
        ' name "Test" give "5 50000 Test".
        Return String.Format("{0} {1} {2}", Me.ObjectType, ObjectNo, Name)
    End Function

    Friend Function GetCal() As String Implements IPropertyContainer.GetCal
        Dim converter As New ObjToCALCode With {.CodeBuilder = New CodeBuilder()}
        converter.AddObject(Me)
        ' Collapses each doubled CRLF into one to drop blank lines. Replace works in one
        ' non-overlapping pass, so three consecutive CRLFs end up as two.
        Return Replace(converter.CodeBuilder.ToString(), vbCrLf & vbCrLf, vbCrLf)
    End Function

    Friend ReadOnly Property PropertyContainerDefinition(mainType As Boolean) As PropertyContainerDefinition Implements IPropertyContainer.PropertyContainerDefinition
        Get

            ' When mainType is True the shared primary definition is returned; otherwise the
            ' definition comes from this object's type entry.
            If mainType Then
                Return Specifications.PrimaryContainer
            End If
            Return CALObject.ObjectType.GetById(Me.ObjectType).PropertyContainerDefinition
        End Get
    End Property

    Friend Function ValidPropertyGridValue(propertyId As Integer, propertyValue As Object) As Boolean Implements IPropertyContainer.ValidPropertyGridValue
        ' Ids outside the container definition are rejected before any lookup. When the lookup
        ' yields Nothing, a property is created with CreateNew just to run the validation.
        If PropertyFunctions.PropertyInContainerDefinition(Me, propertyId) = False Then
            Return False
        End If

        Dim headProperty As IProperty = GetPropertyByPropertyType(propertyId)
        If IsNothing(headProperty) Then
            headProperty = PropertyType.CreateNew(Me, propertyId)
        End If
        Return headProperty.ValidPropertyGridValue(propertyValue)

    End Function

    ''' <summary>
    ''' Invalid input for a header id is dropped silently: an unknown type key, a non-numeric
    ''' ObjectNo, or a Date or Time that is not a date all leave the field unchanged.
    ''' </summary>
    Friend Sub SetPropertyGridValue(propertyId As Integer, propertyValue As Object) Implements IPropertyContainer.SetPropertyGridValue

        Select Case propertyId
            Case PropertyType.ObjectType
                If Not IsNothing(CALObject.ObjectType.GetByKey(propertyValue.ToString())) Then
                    ObjectType = CALObject.ObjectType.GetByKey(propertyValue.ToString()).Id
                End If
            Case PropertyType.ObjectNo
                If IsNumeric(propertyValue) Then
                    ObjectNo = CInt(propertyValue)
                End If
            Case PropertyType.Name
                Name = propertyValue.ToString()
            Case PropertyType.Date
                If IsDate(propertyValue) Then
                    ObjectDate = CDate(propertyValue)
                End If
            Case PropertyType.Time
                If IsDate(propertyValue) Then
                    ObjectTime = CDate(propertyValue)
                End If
            Case PropertyType.Modified
                ' Boolean.TryParse writes False when parsing fails, so a value like "yes" sets
                ' Modified to False instead of leaving it as it was.
                Boolean.TryParse(propertyValue.ToString(), Modified)
            Case PropertyType.VersionList
                VersionList = propertyValue.ToString()
            ' A non-header id updates the stored property in place, or inserts a new one through
            ' PropertyFunctions.InsertProperty when none exists yet.
            Case Else
                Dim headProperty As IProperty = GetPropertyByPropertyType(propertyId)
                If IsNothing(headProperty) Then
                    PropertyFunctions.InsertProperty(Me, propertyId, propertyValue)

                Else
                    headProperty.PropertyGridValue = propertyValue
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reads only the Properties collection, so header ids return "" unless they are also stored
    ''' there. A match whose Text is Nothing is skipped and the scan goes on; if nothing is found
    ''' the result is "".
    ''' </summary>
    Public Function GetPropertyValue(propertyId As Integer) As Object

        If Not IsNothing(Properties) Then
            For Each headProperty In Properties

                If headProperty.PropertyId = propertyId Then
                    If Not IsNothing(headProperty.Text) Then
                        Return headProperty.Text
                    End If

                End If
            Next
        End If
        Return ""
    End Function

#Region "IRelationProvider Members"

    Friend Function RelatedTableNo() As Integer Implements IRelationProvider.RelatedTableNo
        Return TableNo
    End Function

    Friend Function FilterTableNo() As Integer Implements IRelationProvider.FilterTableNo
        Return TableNo
    End Function

#End Region

    Friend Function DefaultValue(propertyId As Integer) As Object Implements IPropertyContainer.DefaultValue
        Return CALObject.Properties.PropertyContainerDefinition.ResolveDefaultValue(Me, propertyId)

    End Function

    Friend Function CanResetProperty(propertyId As Integer) As Boolean Implements IPropertyContainer.CanResetProperty
        Return CALObject.Properties.PropertyContainerDefinition.IsPropertyVisibleFor(Me, propertyId)

    End Function

    ''' <summary>
    ''' Every id is reported as visible, whatever it is.
    ''' </summary>
    Friend Function PropertyVisible(propertyId As Integer) As Boolean Implements IPropertyContainer.PropertyVisible

        Return True
    End Function

    Public ReadOnly Property PropertyPrefix As String Implements IPropertyContainer.PropertyPrefix
        Get
            ' The type name from ObjectType.GetById is passed as the format argument.
            Return String.Format("p]UZ\KD" & ChrW(15) & "B", CALObject.ObjectType.GetById(ObjectType).Name)
        End Get
    End Property

    Friend Sub Parse(codeParser As Parser)

        ' Walks the procedures from last to first and compares each non-event procedure with a
        ' nonzero Id against every earlier procedure. Messages always attach to the later
        ' procedure. If the procedures at indexes 0, 1 and 2 all have Id 5, index 2 gets two
        ' messages and index 1 gets one.
        For i As Integer = Procedures.Count - 1 To 0 Step -1
            If Not Procedures(i).IsEvent AndAlso Procedures(i).Id <> 0 Then

                For j As Integer = i - 1 To 0 Step -1

                    If Procedures(j).Id = Procedures(i).Id Then
                        codeParser.CodeMessages.Add(Procedures(i).ProcedureNameRange, String.Format("", Procedures(i).Id), codeParser.ActiveParseObject.Obj, New MissingProcedureError(Procedures(i)))
                    End If

                    ' The name check is independent of the Id check, so one procedure can receive
                    ' both messages. The comparison ignores case and also counts earlier event
                    ' procedures.
                    If String.Compare(Procedures(j).Name, Procedures(i).Name, True) = 0 Then
                        codeParser.CodeMessages.Add(Procedures(i).ProcedureNameRange, String.Format("", Procedures(i).Name), codeParser.ActiveParseObject.Obj, New InvalidProcedureNameError(Procedures(i)))
                    End If
                Next
            End If
        Next

        ' Runs once, after all duplicate checks, and covers the variables of the whole object.
        Procedure.ValidateVariables(codeParser, Me)

    End Sub

End Class
End Namespace
