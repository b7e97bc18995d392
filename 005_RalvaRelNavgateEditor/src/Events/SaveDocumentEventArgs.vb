' Save event data whose SucceededSet tells whether any handler assigned Succeeded.
Namespace Events
    Public Class SaveDocumentEventArgs
        Inherits EventArgs
        Public Property DocumentNo As Integer
        Public Property Succeeded As Boolean
            Set(value As Boolean)
                _succeeded = value
                Me.SucceededSet = True
            End Set
            Get
                Return _succeeded
            End Get
        End Property
        Dim _succeeded As Boolean
        Public Property SucceededSet As Boolean
    End Class
End Namespace
