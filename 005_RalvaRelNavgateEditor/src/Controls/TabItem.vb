Namespace Controls
    ''' <summary>
    ''' One open document as the add-in sees it: the CALEditor and its document window.
    ''' </summary>
    Public NotInheritable Class TabItem

        Public Sub New(calEditor2 As CALEditor)
            ActiveEditorControl = calEditor2
        End Sub

        ''' <summary>
        ''' Set by the add-in; kept for all documents.
        ''' </summary>
        Public Shared Property ActiveCode As String

        Public ReadOnly Property ActiveEditorControl As CALEditor

        Public ReadOnly Property ObjectType As Integer
            Get
                Return ActiveEditorControl.ObjectType
            End Get
        End Property

        Public ReadOnly Property ObjectNo As Integer
            Get
                Return ActiveEditorControl.ObjectNo
            End Get
        End Property

        Public ReadOnly Property Header As Object
            Get
                Return ActiveEditorControl.DocumentWindow.Title
            End Get
        End Property

        Public Property Modified As Boolean
            Get
                Return ActiveEditorControl.DocumentModified
            End Get
            Set(value As Boolean)
                ActiveEditorControl.DocumentModified = value
            End Set
        End Property

    End Class
End Namespace
