' Writes a sequence of CAL objects to a text file, one after another. Each object is rendered into
' a fresh StringBuilder by AddObject (header, properties, variables, then procedures), and that
' text is written out followed by a line break.
#Region " Imports "

Imports System.IO
Imports System.Text

#End Region

#Region " CalFileWriter "

Partial Friend NotInheritable Class CalFileWriter
#Region " Private Members "

    Private mBuilder As New StringBuilder

#End Region

#Region " Methods "

    Public Sub CreateFile(objs As IEnumerable(Of CALObject.Obj), fileName As String)

        Me.mBuilder = New StringBuilder

        ' Passing False overwrites any existing file rather than appending, and the file is
        ' written as UTF-16.
        Using writer As StreamWriter = New StreamWriter(fileName, False, Encoding.Unicode)

        For Each obj As CALObject.Obj In objs
            Me.mBuilder = New StringBuilder
            Me.AddObject(obj)
            writer.WriteLine(Me.mBuilder.ToString)
            Me.mBuilder.Clear()
        Next

        End Using

    End Sub
    Private Sub AddObject(obj As CALObject.Obj)
        Me.AddObjectHeader(obj)
        Me.AddObjectProperties(obj)
        Me.AddVariables(obj.Variables)
        Me.AddProcedures(obj)
    End Sub

    Private Sub AddSection(section As CALObject.Elements.IElementContainer)

        ' A section with no elements adds nothing to the output.
        If section.Elements.Count > 0 Then
            Me.AddElements(section)
        End If

    End Sub

#End Region

End Class
#End Region
