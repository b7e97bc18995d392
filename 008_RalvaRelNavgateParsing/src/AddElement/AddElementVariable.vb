' Creates a new variable in a variable container and slots it into the container's variable list.
' Execute builds the variable and gives it an integer value. Unless it is an exit value, it also
' gets a free id and an unused name. Execute then inserts it after the first same-type variable
' whose range holds Offset, or before the first variable of a higher type, or at the end. Header
' picks a caption by variable type, and Path reads the variable Execute created, so it needs
' Execute first. Option Compare Text makes the string equality in NameExists ignore case.
Option Compare Text

Namespace AddElement
Public NotInheritable Class AddElementVariable
    Inherits AddElementBase

    Sub New(ByVal variableContainer2 As CALObject.Variables.IVariableContainer, ByVal variableType2 As CALObject.Variables.VariableType)
        VariableContainer = variableContainer2
        VariableType = variableType2
    End Sub

    Private Property VariableContainer As CALObject.Variables.IVariableContainer

    Private Property VariableType As CALObject.Variables.VariableType

    Public Overrides ReadOnly Property Header As String
        Get
            Select Case VariableType
                Case CALObject.Variables.VariableType.Parameter : Return "o`^M^RZKZM"
                Case CALObject.Variables.VariableType.ExitValue : Return "z`GVK" & ChrW(31) & "i^SJZ"
                Case CALObject.Variables.VariableType.GlobalVariable : Return "`xSP]^S" & ChrW(31) & "i^MV^]SZ"
                Case CALObject.Variables.VariableType.LocalVariable : Return "`sP\^S" & ChrW(31) & "i^MV^]SZ"
                ' Variable types without a caption of their own give Nothing as the header.
                Case Else : Return vbNullString
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Set by each Execute call and read by Path, which therefore only works after Execute has run.
    ''' </summary>
    Private Property CreatedVariable As CALObject.Variables.Variable

    Public Overrides Function Execute() As Object
        Dim added As Boolean = False
        CreatedVariable = New CALObject.Variables.Variable()
        CreatedVariable.Parent = VariableContainer
        CreatedVariable.VariableType = VariableType
        ' Exit values get no id or name from here; only the other types draw on NewId and NewName.
        If VariableType <> CALObject.Variables.VariableType.ExitValue Then
            CreatedVariable.Id = NewId(VariableContainer)
            CreatedVariable.Name = NewName(VariableContainer, String.Format("qZHD" & ChrW(15) & "B", VariableType.ToString()))
        End If
        CreatedVariable.Value = New CALObject.Value(CALObject.ValueType.Integer)

        ' First pass: the new variable goes right after the first same-type variable whose range
        ' contains Offset. The For bound is fixed at the original count, and added stops any later
        ' match from inserting a second copy.
        For i As Integer = 0 To VariableContainer.Variables.Count - 1
            If Not added Then
                If VariableContainer.Variables(i).VariableType = CreatedVariable.VariableType _
                    AndAlso VariableContainer.Variables(i).Range.OffsetInRange(Offset) Then
                    VariableContainer.Variables.Insert(i + 1, CreatedVariable)
                    added = True
                End If
            End If
        Next

        If Not added Then
            ' The loop runs one past the last index so that reaching Count appends. Example: with
            ' existing types whose enum values are 1 and 3 and a new type of value 2, it is
            ' inserted at index 1. With an empty list it is added at once.
            For i As Integer = 0 To VariableContainer.Variables.Count
                If i = VariableContainer.Variables.Count Then
                    VariableContainer.Variables.Add(CreatedVariable)
                Else
                    Dim varType As CALObject.Variables.VariableType = VariableContainer.Variables(i).VariableType
                    If varType > CreatedVariable.VariableType Then
                        VariableContainer.Variables.Insert(i, CreatedVariable)
                        Exit For
                    End If
                End If
            Next
        End If
        ' Callers get the container back, not the new variable.
        Return VariableContainer
    End Function

    ''' <summary>
    ''' Tries counters 1, 2, 3 and so on, and returns the first candidate name no variable in the
    ''' container already has. Counter 1 is the header itself.
    ''' </summary>
    Public Shared Function NewName(ByVal variableContainer As CALObject.Variables.IVariableContainer, ByVal header2 As String) As String
        Dim newCounter As Integer = 1
        Do While NameExists(variableContainer, NewName(header2, newCounter))
            newCounter += 1
        Loop
        Return NewName(header2, newCounter)
    End Function

    Private Shared Function NewName(ByVal header As String, ByVal counter As Integer) As String
        ' The first candidate is the bare header, so a counter only appears once that name is
        ' taken.
        If counter = 1 Then Return header

        Dim name As String = String.Format("D" & ChrW(15) & "BD" & ChrW(14) & "B", header, counter)
        ' A name that the format gives without the counter is the header and the counter, as
        ' AddElementProcedure names, so that each counter gives another name.
        Return If(name.EndsWith(CStr(counter)), name, header & CStr(counter))
    End Function

    Private Shared Function NameExists(ByVal variableContainer As CALObject.Variables.IVariableContainer, ByVal name As String) As Boolean
        For Each child As CALObject.Variables.Variable In variableContainer.Variables
            If child.Name = name Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the lowest id, starting from Settings.UIDOffset or 1000 if that is lower, that no
    ''' variable in the container uses. Example: offset 0 with ids 1000 and 1001 taken gives 1002.
    ''' Each candidate rescans the whole list.
    ''' </summary>
    Public Shared Function NewId(ByVal variableContainer As CALObject.Variables.IVariableContainer) As Integer
        Dim found As Boolean = False
        Dim retval As Integer = Settings.UIDOffset
        If retval < 1000 Then retval = 1000

        Do Until found
            Dim isFree As Boolean = True
            For Each child As CALObject.Variables.Variable In variableContainer.Variables
                If child.Id = retval Then
                    isFree = False
                End If
            Next
            If isFree Then
                found = True
            Else
                retval += 1
            End If
        Loop
        Return retval
    End Function

    Public Overrides ReadOnly Property Path As String
        Get
            ' Depends on CreatedVariable, which is Nothing until Execute runs.
            Return Navigate.GetPath.VariablePath(CreatedVariable)
        End Get
    End Property
End Class
End Namespace
