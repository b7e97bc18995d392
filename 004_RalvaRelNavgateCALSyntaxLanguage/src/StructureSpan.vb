Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Analysis.Implementation

''' <summary>
''' One highlighted token span of a structure match, with the style it is drawn in.
''' </summary>
Friend NotInheritable Class StructureSpan
    Inherits StructureMatchResult

    Public ReadOnly Property StyleType As String

    Public Sub New(ByVal range As TextSnapshotRange, ByVal styleType As String)
        MyBase.New(range)
        Me.StyleType = styleType
    End Sub

End Class
