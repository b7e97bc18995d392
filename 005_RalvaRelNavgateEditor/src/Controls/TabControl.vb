Imports System.Collections.ObjectModel

Namespace Controls
    ''' <summary>
    ''' The documents of a dock site as the add-in walks them, counted from 0:
    ''' DocumentGroup(index).TabItem.
    ''' </summary>
    Public NotInheritable Class TabControl

        Private ReadOnly _dockSite As CALDockSite

        Public Sub New(dockSite2 As CALDockSite)
            _dockSite = dockSite2
        End Sub

        Public ReadOnly Property DocumentGroup As Collection(Of CALEditor)
            Get
                Return _dockSite.CALEditorControls
            End Get
        End Property

        Public Function ActiveIndex() As Integer
            Return DocumentGroup.IndexOf(_dockSite.ActiveCALEditor)
        End Function

    End Class
End Namespace
