Namespace AddElement
Public NotInheritable Class AddElementElement
    Inherits AddElementBase

    Sub New(ByVal section2 As CALObject.Sections.ISection)
        Section = section2
    End Sub

    Private Property Section As CALObject.Sections.ISection

    Public Overrides ReadOnly Property Header As String
        Get
            Throw New NotImplementedException("[P5]")
        End Get
    End Property

    Public Overrides Function Execute() As Object
        Throw New NotImplementedException("[P5]")
    End Function

    Public Overrides ReadOnly Property Path As String
        Get
            Throw New NotImplementedException("[P5]")
        End Get
    End Property

    ''' <summary>
    ''' The first id from Settings.UIDOffset (at least 1000) that no element of the section uses.
    ''' </summary>
    Public Function NewId() As Integer
        Dim found As Boolean = False
        Dim retval As Integer = Settings.UIDOffset
        If retval < 1000 Then retval = 1000

        Do Until found
            Dim isFree As Boolean = True
            For Each child As CALObject.Elements.IElement In Section.Elements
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

End Class
End Namespace
