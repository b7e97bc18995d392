' Lets event handlers answer whether a document should be edited.
Namespace Events

    Public Class EditDocumentEventArgs
        Inherits EventArgs

        Public Property EditDocument As Boolean
            Get
                Return _editDocument
            End Get
            Set(value As Boolean)
                _editDocument = value
                ' Records that a handler answered, so the raiser can tell an explicit False from
                ' no answer.
                Me.EditDocumentSet = True
            End Set
        End Property
        Private _editDocument As Boolean

        Public Property EditDocumentSet As Boolean

    End Class

End Namespace
