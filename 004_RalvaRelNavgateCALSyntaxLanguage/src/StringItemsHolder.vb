' Declares a private shared string collection and an initialized flag.
Imports System.Collections.ObjectModel

Friend NotInheritable Class StringItemsHolder

    Private Shared ReadOnly items As New Collection(Of String)
    Private Shared initialized As Boolean

End Class
