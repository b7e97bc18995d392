' Copies the captions of a PropertyCaption into editable DialogCaption rows. Captions() builds a
' new Captions object from the rows, skipping every row whose Caption() returns Nothing, which
' happens for an unrecognised language code.
Imports System.Collections.ObjectModel
Namespace Dialogs.Classes
    Public NotInheritable Class DialogCaptions
        Public Sub New(ByVal propertyCaption As Parsing.CALObject.Properties.PropertyCaption)
            CaptionItems = New ObservableCollection(Of DialogCaption)
            For Each caption In propertyCaption.Captions.Items
                CaptionItems.Add(New DialogCaption(caption))
            Next
        End Sub
        Public Function Captions() As Parsing.CALObject.Captions
            Dim result As New Parsing.CALObject.Captions
            For Each item In CaptionItems
                Dim newCaption As Parsing.CALObject.Caption = item.Caption
                ' An invalid row is dropped silently; no error is raised.
                If IsNothing(newCaption) = False Then
                    result.Items.Add(newCaption)
                End If
            Next
            Return result
        End Function
        Public Property CaptionItems As ObservableCollection(Of DialogCaption)
    End Class
End Namespace
