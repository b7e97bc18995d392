Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Editor.Commands

Namespace Commands
    ''' <summary>
    ''' Runs an IAddElement, then refreshes the owning object and moves the editor to the returned
    ''' path.
    ''' </summary>
    Friend NotInheritable Class CommandAddElement
        Implements System.Windows.Input.ICommand

#Region "Constructor"

        Public Sub New(calEditor2 As CALEditor, addElement2 As Parsing.AddElement.IAddElement)
            _calEditor = calEditor2
            Me.AddElement = addElement2
        End Sub

#End Region

#Region "Variables"

        ReadOnly _calEditor As CALEditor
        Private _AddElement As RalvaRel.Navgate.Parsing.AddElement.IAddElement

#End Region

#Region "Properties"

        Private Property AddElement As RalvaRel.Navgate.Parsing.AddElement.IAddElement
            Get
                Return _AddElement
            End Get
            Set(value As RalvaRel.Navgate.Parsing.AddElement.IAddElement)
                _AddElement = value
            End Set
        End Property

#End Region

#Region "interface ICommand methods"

        ''' <summary>Determines whether this command can execute in its current state.</summary>
        ''' <param name="parameter">Data used by the command; if the command does not require data to be passed, this object can be set to NULL</param>
        ''' <returns>True if the command can be executed; otherwise, false.</returns>
        Public Function CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' Always enabled; CanExecuteChanged is never raised.
            Return True
        End Function

        ''' <summary>Fires when changes occur that affect whether or not the command should execute.</summary>
        Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

        ''' <summary>Executes the command with the specified parameter.</summary>
        ''' <param name="parameter">Data used by the command; if the command does not require data to be passed, this object can be set to NULL</param>
        Public Sub Execute(parameter As Object) Implements System.Windows.Input.ICommand.Execute
            ' With ErrorHandling on, any exception is swallowed with a beep. Otherwise it reaches
            ' the caller.
            If Parsing.Settings.ErrorHandling Then
                SafeExecute()
            Else
                UnsafeExecute()
            End If

        End Sub

        Private Sub SafeExecute()
            Try
                UnsafeExecute()
            Catch ex As Exception
                Beep()
            End Try
        End Sub

        Private Sub UnsafeExecute()
            Dim result As Object
            Dim path As String
            Dim obj As Parsing.CALObject.Obj
            Dim snapshotAhead As CALSyntaxLanguage.DocumentUpdater

            result = Me.AddElement.Execute
            path = Me.AddElement.Path

            obj = GetObj(result)

            ' If the result cannot be traced to an Obj, nothing is refreshed and the caret stays
            ' where it is.
            If Not obj Is Nothing Then
                ' Requires GlobalVariables.PropertyGridItems to be set, since its snapshot is read
                ' here.
                snapshotAhead = New CALSyntaxLanguage.DocumentUpdater(_calEditor.CALEditorDocument.CurrentSnapshot, Classes.GlobalVariables.PropertyGridItems.Snapshot)
                snapshotAhead.RefreshProperty(obj, False)

                ' The position is saved before GotoPosition moves the caret.
                _calEditor.SavePosition()
                _calEditor.GotoPosition(path, True)
            End If

        End Sub

        ''' <summary>
        ''' Walks up the Parent links from a section, element, property or procedure until it
        ''' reaches an Obj. A procedure follows ParentProperty first and uses its own Obj only when
        ''' that is Nothing. Any other type yields Nothing.
        ''' </summary>
        Private Shared Function GetObj(obj As Object) As Parsing.CALObject.Obj
            Dim section As Parsing.CALObject.Sections.ISection
            Dim element As Parsing.CALObject.Elements.IElement
            Dim property2 As Parsing.CALObject.Properties.IProperty
            Dim procedure As Parsing.CALObject.Procedure

            ' obj must not be Nothing, since GetType is called on it. This is an exact type match,
            ' so a subclass of Obj falls through to the casts below.
            If obj.GetType = GetType(Parsing.CALObject.Obj) Then
                Return CType(obj, Parsing.CALObject.Obj)
            End If
            section = TryCast(obj, Parsing.CALObject.Sections.ISection)
            If Not section Is Nothing Then
                Return GetObj(section.Parent)
            End If
            element = TryCast(obj, Parsing.CALObject.Elements.IElement)
            If Not element Is Nothing Then
                Return GetObj(element.Parent)
            End If
            property2 = TryCast(obj, Parsing.CALObject.Properties.IProperty)
            If Not property2 Is Nothing Then
                Return GetObj(property2.Parent)
            End If
            procedure = TryCast(obj, Parsing.CALObject.Procedure)
            If Not procedure Is Nothing Then
                If Not procedure.ParentProperty Is Nothing Then
                    Return GetObj(procedure.ParentProperty)
                ElseIf Not procedure.Obj Is Nothing Then
                    Return procedure.Obj
                End If
            End If
            Return Nothing

        End Function

#End Region

    End Class

End Namespace
