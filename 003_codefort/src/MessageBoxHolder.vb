''' <summary>
''' Keeps one shared MsgBoxResult field for all instances; the constructor does nothing.
''' </summary>
Public NotInheritable Class MessageBoxHolder
    Private Shared msgResult As MsgBoxResult

    Public Sub New()
    End Sub
End Class
