' Wraps a C/AL text in an editor document bound to a syntax editor and language, with two-space
' indentation and tabs turned into spaces. The parsed objects are held in Objs. Type, number and
' name come from the first parsed object, or from the Initial values while Objs is Nothing or
' empty. ForceParse assigns fresh CALParseData built from this document. Bookmark and breakpoint
' helpers work on the base indicator manager. CleanUp marks the document closed and drops Objs and
' the editor, so later identity queries see only the Initial values.
#Region "Namespaces"

Imports System.Collections.ObjectModel

Imports System.Windows.Controls
Imports ActiproSoftware.Text.Tagging.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining
Imports ActiproSoftware.Windows

#End Region

Namespace Actipro

Public NotInheritable Class CALEditorDocument
    Inherits ActiproSoftware.Text.Implementation.EditorDocument

#Region " Variables"

    Private Property Editor As ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor
    Property ParsedTill As Integer

    ''' <summary>
    ''' Objects parsed from the text. When this is Nothing or empty, the identity queries fall back
    ''' to the Initial values.
    ''' </summary>
    Property Objs As Collection(Of RalvaRel.Navgate.Parsing.CALObject.Obj)
    Property ParseOpenDocuments As Boolean

    Property DockSiteId As Integer
    ''' <summary>
    ''' Read by ObjectType, IsObject and DocumentDescription whenever there is no parsed object to
    ''' take the type from.
    ''' </summary>
    Property InitialObjectType As Integer
    Property InitialObjectNo As Integer
    Property InitialObjectName As String

    Property CloseWithoutSaving As Boolean

#End Region

#Region " Events "

    Public Event SetUpdatePropertiesTimerEvent(sender As Object, e As EventArgs)
    Public Event SetUpdateFromPropertiesEvent(sender As Object, e As EventArgs)

#End Region

#Region " Properties "

    Property Closed As Boolean

#End Region

#Region " Set Update Properties Timer "

    ''' <summary>
    ''' Raises the event with Nothing as EventArgs, so handlers must not read e.
    ''' </summary>
    Sub SetUpdatePropertiesTimer()
        RaiseEvent SetUpdatePropertiesTimerEvent(Me, Nothing)
    End Sub

#End Region

#Region " Set Update From Properties "

    Sub SetUpdateFromProperties()
        RaiseEvent SetUpdateFromPropertiesEvent(Me, Nothing)
    End Sub

#End Region

#Region " New "

    Sub New(ByVal newEditor As ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor, ByVal newLanguage As ActiproSoftware.Text.ISyntaxLanguage)
        Me.Editor = newEditor

        MyBase.Language = newLanguage

        ' Indentation is two columns, and with the conversion on a Tab press inserts spaces.
        MyBase.TabSize = 2
        MyBase.AutoConvertTabsToSpaces = True
    End Sub

    Public Overrides Function ToString() As String
        ' Falls back to the base text when nothing has been parsed yet.
        Return If(Me.Objs Is Nothing, MyBase.ToString, Me.Objs.ToString)
    End Function

#End Region

#Region " ContainsObj "

    ''' <summary>
    ''' Checks only the parsed objects and ignores the Initial values, so it gives False before a
    ''' parse. IsObject differs here.
    ''' </summary>
    Function ContainsObj(objectType As Integer, objectNo As Integer) As Boolean
        If Me.Objs Is Nothing Then
            Return False
        End If
        For Each Obj In Me.Objs
            If Obj.ObjectType = objectType And Obj.ObjectNo = objectNo Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region

    Public Sub ForceParse()
        Me.ParseData = New CALParseData(Me)
    End Sub

#Region " IsObject "

    Public Function IsObject(ByVal objectType As Integer, ByVal objectNo As Integer) As Boolean
        If Me.Objs IsNot Nothing AndAlso Me.Objs.Count > 0 Then
            For Each CurrentObj In Me.Objs
                If CurrentObj.ObjectType = objectType AndAlso CurrentObj.ObjectNo = objectNo Then
                    Return True
                End If
            Next
        Else
            ' With no parsed objects, the document is matched by the values it was opened with. A
            ' filled list that lacks the pair gives False even when these values match.
            If Me.InitialObjectType = objectType AndAlso Me.InitialObjectNo = objectNo Then
                Return True
            End If
        End If

        Return False
    End Function

#End Region

#Region " DocumentDescription "

    Public Function DocumentDescription() As String
        Dim s = RalvaRel.Navgate.Parsing.CALObject.ObjectType.GetById(Me.ObjectType).Name
        ' The number comes first, then the type name. A type named Table with number 18 and name
        ' Cust gives 18 Table 'Cust'.
        Return String.Format("{1} {0} '{2}'", s, Me.ObjectNo, Me.ObjectName)
    End Function

#End Region

#Region " ObjectType "

    Public Function ObjectType() As Integer
        If Me.Objs IsNot Nothing Then
            If Me.Objs.Count > 0 Then
                ' Only the first parsed object counts, so a text holding several objects is
                ' identified by the first of them.
                Dim Obj = Me.Objs(0)
                Return Obj.ObjectType
            Else
                Return Me.InitialObjectType
            End If
        End If

        Return Me.InitialObjectType
    End Function

    Public Function ObjectNo() As Integer
        If Me.Objs IsNot Nothing Then
            If Me.Objs.Count > 0 Then
                Dim Obj = Me.Objs(0)
                Return Obj.ObjectNo
            Else
                Return Me.InitialObjectNo
            End If
        End If

        Return Me.InitialObjectNo
    End Function

    Private Function ObjectName() As String
        If Me.Objs IsNot Nothing Then
            If Me.Objs.Count > 0 Then
                Dim Obj = Me.Objs(0)
                Return Obj.Name
            Else
                Return Me.InitialObjectName
            End If
        End If

        Return Me.InitialObjectName
    End Function

#End Region

#Region " Add Bookmark "

    Public Sub AddBookmark(ByVal line As Integer, ByVal comment As String)
        ' Negative line numbers are ignored.
        If line >= 0 Then
            ' Without a comment a plain bookmark is added. With one, the tag shows the comment as
            ' plain text through its content provider.
            If String.IsNullOrEmpty(comment) Then
                Dim bookmarkManager = Me.IndicatorManager.Bookmarks
                bookmarkManager.Add(Me.CurrentSnapshot.Lines(line))
            Else
                'Create a tag to add
                Dim indicatorTag As New BookmarkIndicatorTag()
                Dim contentProvider As New ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.PlainTextContentProvider(comment)
                indicatorTag.ContentProvider = contentProvider

                Dim bookmarkManager = Me.IndicatorManager.Bookmarks
                Dim Snapshot = Me.CurrentSnapshot
                bookmarkManager.Add(Snapshot.Lines(line), indicatorTag)
            End If
        End If
    End Sub

#End Region

#Region " ClearBreakpoints "

    Public Sub ClearBreakpoints()
        Me.IndicatorManager.Breakpoints.Clear()
    End Sub

#End Region

#Region " BookmarksPresent "

    Public Function BookmarksPresent() As Boolean
        Dim bookmarkIndicators = Me.IndicatorManager.Bookmarks

        ' The search runs forward from the first line, so a bookmark on any line makes the result
        ' True.
        Dim findLine = Me.CurrentSnapshot.Lines(0)
        Dim bookmark = bookmarkIndicators.FindNext(findLine, New TagSearchOptions(Of BookmarkIndicatorTag))

        Return bookmark IsNot Nothing
    End Function

#End Region

#Region " ClearUp "

    Public Sub CleanUp()
        ' From here on, ObjectType, ObjectNo and ObjectName return the Initial values, and
        ' IsObject compares only those.
        Me.Closed = True
        Me.Objs = Nothing
        Me.Editor = Nothing
    End Sub

#End Region

End Class

End Namespace
