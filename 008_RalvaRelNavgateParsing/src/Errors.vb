''' <summary>
''' Three correctable errors, each holding the element or procedure it concerns and returning it as
''' its property container. AutoCorrect repairs that item in place using the AddElement helpers. An
''' element gets a new Id from its parent section, a missing procedure gets a new Id from its owning
''' object, and a badly named procedure gets a new name built from its current name. Both procedure
''' fixes first look up the owning object and change nothing if none is found.
''' </summary>
Friend NotInheritable Class ElementCorrectableError
    Inherits CorrectableErrorBase

    Private _element As CALObject.Elements.IElement

    Private Property Element() As CALObject.Elements.IElement
        Get
            Return Me._element
        End Get
        Set(ByVal value As CALObject.Elements.IElement)
            Me._element = value
        End Set
    End Property

    Public Sub New(ByVal element2 As CALObject.Elements.IElement)
        Me.Element = element2
    End Sub

    Public Overrides ReadOnly Property CanAutoCorrect() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub AutoCorrect()
        ' The parent must be a section: CType throws if it is some other type, and the new Id
        ' comes from an element adder for that section.
        Me.Element.Id = New AddElement.AddElementElement(CType(Me.Element.Parent, CALObject.Sections.ISection)).NewId()
    End Sub

    Public Overrides Function PropertyContainer() As CALObject.Properties.IPropertyContainer
        Return Me.Element
    End Function
End Class

Friend NotInheritable Class MissingProcedureError
    Inherits CorrectableErrorBase

    Private _procedure As CALObject.Procedure

    Private Property Procedure() As CALObject.Procedure
        Get
            Return Me._procedure
        End Get
        Set(ByVal value As CALObject.Procedure)
            Me._procedure = value
        End Set
    End Property

    Public Sub New(ByVal procedure2 As CALObject.Procedure)
        Me.Procedure = procedure2
    End Sub

    Public Overrides ReadOnly Property CanAutoCorrect() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub AutoCorrect()
        Dim obj As CALObject.Obj = Navigate.GetObj.FromProcedure(Me.Procedure)
        ' Without an owning object the Id stays unchanged.
        If obj Is Nothing = False Then Me.Procedure.Id = New AddElement.AddElementProcedure(obj).NewId()
    End Sub

    Public Overrides Function PropertyContainer() As CALObject.Properties.IPropertyContainer
        Return Me.Procedure
    End Function
End Class

Friend NotInheritable Class InvalidProcedureNameError
    Inherits CorrectableErrorBase

    Private _procedure As CALObject.Procedure

    Private Property Procedure() As CALObject.Procedure
        Get
            Return Me._procedure
        End Get
        Set(ByVal value As CALObject.Procedure)
            Me._procedure = value
        End Set
    End Property

    Public Sub New(ByVal procedure2 As CALObject.Procedure)
        Me.Procedure = procedure2
    End Sub

    Public Overrides ReadOnly Property CanAutoCorrect() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub AutoCorrect()
        Dim obj As CALObject.Obj = Navigate.GetObj.FromProcedure(Me.Procedure)
        Dim name As String = Me.Procedure.Name

        ' Trailing digits are stripped before a new name is asked for, e.g. Post12 becomes Post1
        ' and then Post.
        Do While Char.IsDigit(CChar(Right(name, 1)))
            name = Mid(name, 1, Len(name) - 1)
        Loop

        If obj Is Nothing = False Then
            ' The stripped base name goes to NewName together with the owning object.
            Me.Procedure.Name = AddElement.AddElementProcedure.NewName(obj, name)
        End If
    End Sub

    Public Overrides Function PropertyContainer() As CALObject.Properties.IPropertyContainer
        Return Me.Procedure
    End Function
End Class
