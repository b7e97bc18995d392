Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports ActiproSoftware.Windows.Controls.Docking
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Editor.Classes
Imports RalvaRel.Navgate.Editor.Commands
Imports RalvaRel.Navgate.Editor.Events
Imports RalvaRel.Navgate.Editor.Properties
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Events

''' <summary>
''' The dock site the add-in shows: one document window with a CALEditor per open object, the
''' property grid on the right, the error list and the result tool windows below. Documents are
''' counted from 0 here; the add-in counts them from 1.
''' </summary>
Public NotInheritable Class CALDockSite

#Region "Variables"

    ''' <summary>
    ''' Shared across all dock sites and incremented atomically in New, so the first site gets 1 and
    ''' each later site the next number, even if sites are made on different threads.
    ''' </summary>
    Private Shared _lastId As Integer
    ''' <summary>
    ''' The open editors in the order they were opened. An editor's index here is its document
    ''' number less one: CanClose reports IndexOf + 1, and AddSearchEntry and SwitchToTab take the
    ''' index directly.
    ''' </summary>
    Private ReadOnly _calEditorControls As New Collection(Of CALEditor)
    ''' <summary>
    ''' Where-used views keyed by the entry number the client gives.
    ''' </summary>
    Private ReadOnly _whereUsedViews As New Dictionary(Of Integer, ObjectManagerWhereUsedView)
    ''' <summary>
    ''' Stays Nothing until the first AddCheckGuidelinesComment creates it; ClearToolWindow checks
    ''' for Nothing before using it.
    ''' </summary>
    Private _checkGuidelinesView As ObjectManagerCheckGuidelinesView
    ''' <summary>
    ''' Stays Nothing until the first AddSearchEntry creates it.
    ''' </summary>
    Private _searchView As ObjectManagerSearchView
    ''' <summary>
    ''' Created by the first search request and reset to Nothing when the search window closes, so
    ''' the next request builds a new panel and a new window.
    ''' </summary>
    Private _searchPanel As SearchPanel
    Private _searchToolWindow As ToolWindow

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The parser's and the syntax language's events are forwarded through DockEvents once per
    ''' process, however many dock sites are made.
    ''' </summary>
    Shared Sub New()
        DockEvents.EnableHandlers()
    End Sub

    ''' <summary>
    ''' The site becomes GlobalVariables.CALDockSite and gets an empty property grid before any
    ''' document is opened, because the editors push their grid items through it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Id = System.Threading.Interlocked.Increment(_lastId)
        ' The error list keeps to this site's parse errors by this id, which the parse messages
        ' also carry.
        ErrorListControl.DockSiteId = Id
        ' GlobalVariables holds one site and one grid, so the site made last replaces those of any
        ' earlier site.
        GlobalVariables.CALDockSite = Me
        GlobalVariables.PropertyGridItems = New PropertyGridItems()
        ' Every RefreshErrors raised on GlobalVariables refills this site's error list from the
        ' shared GlobalVariables.ParseErrors.
        AddHandler GlobalVariables.RefreshErrors, AddressOf RefreshErrors

        InputBindings.Add(New KeyBinding(New CommandResetWindows(Me), Key.F5, ModifierKeys.Control Or ModifierKeys.Shift))
        InputBindings.Add(New KeyBinding(New CommandManual(), Key.F1, ModifierKeys.None))
        ' Key.D0 is the 0 on the main keyboard row; the 0 on the numeric pad is a different key
        ' and is not bound.
        InputBindings.Add(New KeyBinding(New CommandResetZoom(Me), Key.D0, ModifierKeys.Control))
        InputBindings.Add(New KeyBinding(New CommandSetErrorHandling(), Key.E, ModifierKeys.Control Or ModifierKeys.Alt))
    End Sub

    ''' <summary>
    ''' The saved pane sizes need the site's own size, so they are restored once it is laid out.
    ''' </summary>
    Private Sub CALDockSite_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalVariables.ProgressbarAllowed = True
        GlobalVariables.UserWindowsSettings.RestoreWindowsPositions()
        ' DockSiteLoaded is raised after the window positions are restored, so its handlers see
        ' the restored layout.
        DockEvents.TriggerDockSiteLoaded(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Unique per dock site in the process; editors, parse errors and the error list carry it as
    ''' DockSiteId.
    ''' </summary>
    Public ReadOnly Property Id As Integer

    ''' <summary>
    ''' The editor that last had the focus, or the document last opened or switched to.
    ''' </summary>
    Public Property ActiveCALEditor As CALEditor

    ''' <summary>
    ''' Returns the site's own list rather than a copy, so adding to it or removing from it changes
    ''' the site's documents.
    ''' </summary>
    Public ReadOnly Property CALEditorControls As Collection(Of CALEditor)
        Get
            Return _calEditorControls
        End Get
    End Property

    ''' <summary>
    ''' Each read returns a new wrapper over this site.
    ''' </summary>
    Public ReadOnly Property TabControl As Controls.TabControl
        Get
            Return New Controls.TabControl(Me)
        End Get
    End Property

    ''' <summary>
    ''' The caret line of the active editor, counted from 1.
    ''' </summary>
    Public ReadOnly Property ActiveLineNo As Integer
        Get
            ' Needs an active editor. ActiveCALEditor is Nothing before the first document opens
            ' and after the last one closes. The caret line counts from 0, so the first line reads
            ' as 1.
            Return ActiveCALEditor.CALSyntaxEditor.Caret.Position.Line + 1
        End Get
    End Property

    Public ReadOnly Property ActiveLineIdentity As Parsing.Identification.Identity
        Get
            ' Resolved again on every read, against the current snapshot at the caret offset; it
            ' needs an active editor, as ActiveLineNo does.
            Return GetIdentity.IdentityAt(ActiveCALEditor.CALEditorDocument.CurrentSnapshot, ActiveCALEditor.CALSyntaxEditor.Caret.Offset)
        End Get
    End Property

    Public ReadOnly Property ActiveProcedure As Parsing.CALObject.Procedure
        Get
            ' Recomputed on every read from the current snapshot and the caret offset of the
            ' active editor.
            Return GetProcedure.ProcedureAt(ActiveCALEditor.CALEditorDocument.CurrentSnapshot, ActiveCALEditor.CALSyntaxEditor.Caret.Offset)
        End Get
    End Property

#End Region

#Region "Documents"

    Public Function NoOfDocuments() As Integer
        Return _calEditorControls.Count
    End Function

    ''' <summary>
    ''' The editor is given its window, this site and its id before its code, as the title and the
    ''' parse errors need them. A position, when given, is gone to once the editor is shown.
    ''' </summary>
    Public Sub OpenDocument(calCode As String, position As Parsing.Navigate.Position)
        Dim editor As New CALEditor()
        Dim window As New DocumentWindow()
        window.Content = editor
        editor.DocumentWindow = window
        editor.CALDockSite = Me
        editor.DockSiteId = Id
        editor.Code = calCode
        editor.CodeLoaded = True
        ' Each editor's requests that reach beyond its own document, such as other objects, other
        ' documents and tool windows, are handled by the site.
        AddHandler editor.GoToObjectPosition, AddressOf EditorGoToObjectPosition
        AddHandler editor.ParseOpenDocuments, AddressOf EditorParseOpenDocuments
        AddHandler editor.OpenFindReferencesWindow, AddressOf EditorOpenFindReferencesWindow
        AddHandler editor.OpenSearchControl, AddressOf EditorOpenSearchControl
        AddHandler editor.EscapeKeyDown, AddressOf EditorEscapeKeyDown
        ' The handler removes itself the first time it runs, so the position is applied only on
        ' the first Loaded. A window that is loaded again, for example after it is re-docked,
        ' keeps its caret.
        If position IsNot Nothing Then
            Dim goToPosition As RoutedEventHandler = Nothing
            goToPosition = Sub()
                               RemoveHandler editor.Loaded, goToPosition
                               editor.GotoPosition(position.Line, position.Character, True)
                           End Sub
            AddHandler editor.Loaded, goToPosition
        End If

        ' The editor joins the list before it becomes active and before DocumentLoaded is raised,
        ' so handlers of that event find it as the last document, at index NoOfDocuments() - 1.
        _calEditorControls.Add(editor)
        DocumentContainer.Items.Add(window)
        window.Activate()
        ActiveCALEditor = editor
        DockEvents.TriggerDocumentLoaded(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Parses the object text into the references, so other documents resolve it at once.
    ''' </summary>
    Public Sub AddObject(calCode As String)
        ' The parser is not kept afterwards, and unlike in CALParseData its DocumentId and
        ' DockSiteId are not set, so no open document or error list is tied to this parse.
        Dim parser As New Parsing.Parsing.Parser()
        ' The text is encoded with the system's ANSI code page, as CALParseData encodes a
        ' document's text.
        parser.CALCode = System.Text.Encoding.Default.GetBytes(calCode)
        parser.Parse()
    End Sub

    ''' <summary>
    ''' The index counts from 0. An index out of range throws ArgumentOutOfRangeException before the
    ''' active editor changes.
    ''' </summary>
    Public Sub SwitchToTab(index As Integer)
        ActiveCALEditor = _calEditorControls(index)
        ActiveCALEditor.DocumentWindow.Activate()
    End Sub

    Public Function ActiveCode() As String
        Return ActiveCALEditor.Code
    End Function

    Public Sub SetNewCode(newCode As String)
        ActiveCALEditor.SetNewCode(newCode)
    End Sub

    ''' <summary>
    ''' Replaces the active document's text with newCode as one edit.
    ''' </summary>
    Public Sub ModifyCode(newCode As String)
        Dim documentUpdater As New DocumentUpdater(ActiveCALEditor.CALEditorDocument, newCode)
    End Sub

    Public Sub GoToPosition(line As Integer, character As Integer)
        ActiveCALEditor.GotoPosition(line, character, True)
    End Sub

    ''' <summary>
    ''' With saveDocuments, the client is asked to save each modified document (SaveDocument); a
    ''' document it saved is no longer modified. The site can close when no document is modified.
    ''' </summary>
    Public Function CanClose(saveDocuments As Boolean) As Boolean
        ' The loop stops at the first document that stays modified, so later documents are not
        ' offered for saving in that call. Example: with three documents where the second is
        ' modified and its save fails, the first passes, the call returns False at the second, and
        ' the third is never asked.
        For Each editor As CALEditor In _calEditorControls
            If saveDocuments AndAlso editor.DocumentModified Then
                Dim args As New SaveDocumentEventArgs()
                ' The client counts documents from 1, so the editor at list index 0 is document 1.
                args.DocumentNo = _calEditorControls.IndexOf(editor) + 1
                DockEvents.TriggerSaveDocument(Me, args)
                ' Succeeded is read as soon as the event returns, so a handler must save and set
                ' it before returning.
                If args.Succeeded Then editor.DocumentModified = False
            End If
            If editor.DocumentModified Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Keeps the pane sizes and zoom, then closes every document and releases its objects.
    ''' </summary>
    Public Sub FormClosing()
        ' Positions are saved before any window closes, while the layout is still complete.
        GlobalVariables.UserWindowsSettings.SaveWindowsPositions()
        ' ToList iterates over a copy, because CloseDocument removes each editor from
        ' _calEditorControls during the loop, and changing the collection while enumerating it
        ' would throw.
        For Each editor As CALEditor In _calEditorControls.ToList()
            CloseDocument(editor)
            ' If closing the window raises WindowClosed, that handler skips this editor, because
            ' the editor has already left the list.
            editor.DocumentWindow.Close()
        Next
    End Sub

    Private Sub DockSite_WindowClosed(sender As Object, e As DockingWindowEventArgs) Handles DockSite.WindowClosed
        Dim editor As CALEditor = TryCast(e.Window.Content, CALEditor)
        ' The Contains check makes clean-up happen once per editor; windows whose content is not a
        ' CALEditor, such as tool windows, give Nothing here and are ignored.
        If editor IsNot Nothing AndAlso _calEditorControls.Contains(editor) Then CloseDocument(editor)
    End Sub

    ''' <summary>
    ''' The editor leaves the list first, as its clean-up empties the grid when no document is left.
    ''' </summary>
    Private Sub CloseDocument(editor As CALEditor)
        _calEditorControls.Remove(editor)
        ' The editor opened last among the remaining ones becomes active, or Nothing when no
        ' document is left.
        If ActiveCALEditor Is editor Then ActiveCALEditor = _calEditorControls.LastOrDefault()
        editor.CleanUp()
    End Sub

    Private Function EditorOfObject(objectType As Integer, objectNo As Integer) As CALEditor
        ' Returns the first open editor whose document holds the object, or Nothing when the
        ' object is not open.
        Return _calEditorControls.FirstOrDefault(Function(editor) editor.CALEditorDocument.IsObject(objectType, objectNo))
    End Function

    ''' <summary>
    ''' Documents are known by the hash code of their CALEditorDocument. Nothing when it is closed.
    ''' </summary>
    Private Function ActivateDocument(documentId As Integer) As CALEditor
        ' This matches the hash code that CALParseData hands to the parser as DocumentId, so ids
        ' from parse messages find their editor here.
        Dim found As CALEditor = _calEditorControls.FirstOrDefault(Function(editor) editor.CALEditorDocument.GetHashCode() = documentId)
        If found IsNot Nothing Then found.DocumentWindow.Activate()
        Return found
    End Function

    Friend Sub GoToNavigationEntry(entry As NavigationEntry)
        Dim editor As CALEditor = ActivateDocument(entry.DocumentId)
        If editor IsNot Nothing Then
            ' The entry gives its position for the document's current snapshot, so the jump lands
            ' in the text as it is now.
            Dim position As ActiproSoftware.Text.TextPosition = entry.NewTextPosition(editor.CALEditorDocument.CurrentSnapshot)
            ' False here, unlike the error list and find-references jumps, so this jump is not
            ' saved to the navigation history.
            editor.GotoPosition(position.Line, position.Character, False)
        End If
    End Sub

#End Region

#Region "Editor events"

    ''' <summary>
    ''' A position in another object opens that object when the client hands its code over.
    ''' </summary>
    Private Sub EditorGoToObjectPosition(sender As Object, e As GoToObjectPositionEventArgs)
        Dim objectPosition As Parsing.Navigate.ObjectPosition = e.ObjectPosition
        Dim editor As CALEditor = CType(sender, CALEditor)
        ' The place being left is saved on the editor the request came from, before any jump.
        If e.SaveToHistory Then editor.SavePosition()
        ' A position with ObjectNo 0, or one in the sender's own object, stays in the sender's
        ' editor; otherwise the editor already showing that object is used, or Nothing when the
        ' object is not open.
        If objectPosition.ObjectNo <> 0 AndAlso Not editor.CALEditorDocument.IsObject(objectPosition.ObjectType, objectPosition.ObjectNo) Then
            editor = EditorOfObject(objectPosition.ObjectType, objectPosition.ObjectNo)
        End If

        If editor Is Nothing Then
            ' The client supplies the object's code. An empty or Nothing answer opens nothing;
            ' otherwise OpenDocument goes to the position once the new editor is loaded.
            Dim calCode As String = ParseEvents.GetCALCode(New InfoRequestEventArgs(InfoRequestType.CALCode, objectPosition.ObjectType, objectPosition.ObjectNo))
            If Not String.IsNullOrEmpty(calCode) Then OpenDocument(calCode, objectPosition.Position)
        Else
            editor.DocumentWindow.Activate()
            editor.GotoPosition(objectPosition.Position.Line, objectPosition.Position.Character, e.SaveToHistory)
        End If
    End Sub

    ''' <summary>
    ''' A changed document can change what the others refer to, so they are parsed again.
    ''' </summary>
    Private Sub EditorParseOpenDocuments(sender As Object, e As EventArgs)
        For Each editor As CALEditor In _calEditorControls
            If editor IsNot sender Then editor.CALEditorDocument.QueueParseRequest()
        Next
    End Sub

    Private Sub EditorOpenFindReferencesWindow(sender As Object, e As OpenFindReferencesEventArgs)
        ' References are gathered from every open document, in list order, into one list, and each
        ' request opens a new Find References window instead of reusing an earlier one.
        Dim whereUsedList As New Collection(Of FindReferenceItem)
        For Each editor As CALEditor In _calEditorControls
            editor.AddReferencesToWhereUsedList(e.Identity, whereUsedList)
        Next
        Dim view As New WhereUsedView(whereUsedList)
        AddHandler view.OnDoubleClick, AddressOf WhereUsedViewDoubleClick
        AddToolWindow("Find References", view)
    End Sub

    Private Sub EditorOpenSearchControl(sender As Object, e As OpenSearchControlEventArgs)
        ' The site has only one search window; later requests point the existing panel at the
        ' requesting editor and set its mode.
        If _searchPanel Is Nothing Then
            _searchPanel = New SearchPanel()
            _searchPanel.EditorSearchOptions = GlobalVariables.EditorSearchOptions
            AddHandler _searchPanel.CloseSearchToolWindow, AddressOf CloseSearchToolWindow
            _searchToolWindow = AddToolWindow("Find and Replace", _searchPanel)
        End If
        _searchPanel.MySyntaxEditor = e.CALEditor.CALSyntaxEditor
        _searchPanel.SearchMode = e.SearchMode
        _searchToolWindow.Activate()
    End Sub

    Private Sub CloseSearchToolWindow(sender As Object, e As EventArgs)
        ' The window is removed from the container as well as closed, and the panel is dropped, so
        ' the next EditorOpenSearchControl builds both again.
        _searchToolWindow.Close()
        BottomContainer.Items.Remove(_searchToolWindow)
        _searchPanel = Nothing
    End Sub

    Private Sub EditorEscapeKeyDown(sender As Object, e As EventArgs)
        Dim args As New EscapePressedEventArg()
        ' The id tells the client which dock site the Escape key came from.
        args.DockSiteId = Id
        DockEvents.TriggerEscapePressed(Me, args)
    End Sub

    Private Sub RefreshErrors(sender As Object, e As EventArgs)
        ErrorListControl.RefreshItemsSource(GlobalVariables.ParseErrors)
    End Sub

    Private Sub ErrorListControl_OnDoubleClick(sender As Object, e As ErrorMessageDoubleClickEventArgs) Handles ErrorListControl.OnDoubleClick
        ' DocumentId is nullable, and .Value needs it to be set; a closed document makes
        ' ActivateDocument return Nothing, and nothing happens.
        Dim editor As CALEditor = ActivateDocument(e.ErrorMessage.DocumentId.Value)
        If editor IsNot Nothing Then editor.GotoPosition(e.ErrorMessage.Position.Line, e.ErrorMessage.Position.Character, True)
    End Sub

    Private Sub WhereUsedViewDoubleClick(sender As Object, e As WhereUsedItemDoubleClickEventArgs)
        Dim editor As CALEditor = ActivateDocument(e.WhereUsedItem.DocumentId)
        If editor IsNot Nothing Then editor.GotoPosition(e.WhereUsedItem.DisplayLine - 1, e.WhereUsedItem.DisplayCharacter - 1, True)
    End Sub

    ''' <summary>
    ''' An entry whose document is not open is opened as go to definition opens an object, and
    ''' the entry takes the object's document.
    ''' </summary>
    Private Sub ObjectManagerEntryDoubleClick(sender As Object, e As ObjectManagerWindowEventArgs)
        Dim entry As IObjectManagerToolWindowEntry = e.ObjectManagerToolWindowEntry
        Dim editor As CALEditor = ActivateDocument(entry.DocumentId)
        ' There are three cases. Either the entry's document is open and is found by its id, or
        ' another open editor shows the same object and the entry moves onto that document, or the
        ' object is opened from the client's code at the entry's display position counted from 0.
        If editor Is Nothing Then
            editor = EditorOfObject(entry.ObjectType, entry.ObjectNo)
            If editor Is Nothing Then
                Dim calCode As String = ParseEvents.GetCALCode(New InfoRequestEventArgs(InfoRequestType.CALCode, entry.ObjectType, entry.ObjectNo))
                If String.IsNullOrEmpty(calCode) Then Return
                OpenDocument(calCode, New Parsing.Navigate.Position(entry.DisplayLine - 1, entry.DisplayCharacter - 1))
                ' OpenDocument has just made the new editor active, so ActiveCALEditor holds its
                ' document; the position itself is applied when that editor loads.
                entry.SetNewEditorDocument(ActiveCALEditor.CALEditorDocument)
                Return
            End If
            entry.SetNewEditorDocument(editor.CALEditorDocument)
            editor.DocumentWindow.Activate()
        End If
        Dim position As ActiproSoftware.Text.TextPosition = entry.NewTextPosition(editor.CALEditorDocument.CurrentSnapshot)
        editor.GotoPosition(position.Line, position.Character, True)
    End Sub

    ''' <summary>
    ''' Refreshes the modified marks through UpdateControls.
    ''' </summary>
    Public Sub UpdateModifiedChanged(sender As Object, e As EventArgs)
        UpdateControls()
    End Sub

    Public Sub UpdateControls()
        Dim args As New UpdateControlsEventArgs()
        ' With no active editor the three active-document flags keep their defaults, while
        ' AnyModified and DockSiteId are always set.
        If ActiveCALEditor IsNot Nothing Then
            args.ActiveModified = ActiveCALEditor.DocumentModified
            args.BookmarksPresent = ActiveCALEditor.CALEditorDocument.BookmarksPresent()
            args.DocumentEditable = ActiveCALEditor.EditDocument <> 2
        End If
        ' AnyModified covers every open document, not only the active one.
        args.AnyModified = _calEditorControls.Any(Function(editor) editor.DocumentModified)
        args.DockSiteId = Id
        DockEvents.TriggerUpdateControls(Me, args)
    End Sub

#End Region

#Region "Tool windows"

    ''' <summary>
    ''' Adds a tool window beside the error list and shows it.
    ''' </summary>
    Private Function AddToolWindow(title As String, content As Object) As ToolWindow
        Dim toolWindow As New ToolWindow()
        toolWindow.Title = title
        toolWindow.Content = content
        BottomContainer.Items.Add(toolWindow)
        toolWindow.Activate()
        Return toolWindow
    End Function

    Public Sub ClearToolWindow(objectType As Integer, objectNo As Integer)
        ' Removes the object's entries from each result window that exists; windows not yet made
        ' are skipped.
        If _checkGuidelinesView IsNot Nothing Then _checkGuidelinesView.RemoveComments(objectType, objectNo)
        If _searchView IsNot Nothing Then _searchView.RemoveComments(objectType, objectNo)
        For Each view As ObjectManagerWhereUsedView In _whereUsedViews.Values
            view.RemoveComments(objectType, objectNo)
        Next
    End Sub

    ''' <summary>
    ''' The comment is listed, and bookmarked in the object's document when it is open.
    ''' </summary>
    Public Sub AddCheckGuidelinesComment(objectType As Integer, objectNo As Integer, objectName As String, displayLine As Integer, displayCharacter As Integer, comment As String, type As String, commentNo As Integer, known As Boolean, critical As Boolean)
        If _checkGuidelinesView Is Nothing Then
            _checkGuidelinesView = New ObjectManagerCheckGuidelinesView()
            AddHandler _checkGuidelinesView.OnDoubleClick, AddressOf ObjectManagerEntryDoubleClick
            AddToolWindow("Check Guidelines", _checkGuidelinesView)
        End If
        Dim editor As CALEditor = EditorOfObject(objectType, objectNo)
        ' The ?. operator gives Nothing for the document when the object is not open. The entry
        ' still keeps the object type and number, so a double click on it can open the object
        ' later through ObjectManagerEntryDoubleClick.
        Dim entry As New ObjectManagerCheckGuidelinesEntry(Me, editor?.CALEditorDocument, objectName, displayLine, displayCharacter, comment, type, commentNo, known, critical) With {.ObjectType = objectType, .ObjectNo = objectNo}
        _checkGuidelinesView.AddEntry(entry)
        If editor IsNot Nothing Then editor.CALEditorDocument.AddBookmark(entry.DisplayLine - 1, entry.Comment)
    End Sub

    Public Sub AddWhereUsedWindow(whereUsedEntryNo As Integer, description As String)
        Dim view As New ObjectManagerWhereUsedView(whereUsedEntryNo)
        AddHandler view.OnDoubleClick, AddressOf ObjectManagerEntryDoubleClick
        ' A second window with the same number replaces the first in the dictionary, so later
        ' entries go to the newest view, while the older window stays on screen.
        _whereUsedViews(whereUsedEntryNo) = view
        AddToolWindow(description, view)
    End Sub

    Public Sub AddWhereUsedEntry(whereUsedEntryNo As Integer, objectType As Integer, objectNo As Integer, objectName As String, displayLine As Integer, displayCharacter As Integer, comment As String, type As String, name2 As String, temporary As Boolean, filled As Boolean, validated As Boolean)
        Dim editor As CALEditor = EditorOfObject(objectType, objectNo)
        Dim entry As New ObjectManagerWhereUsedEntry(Me, editor?.CALEditorDocument, objectType, objectNo, objectName, displayLine, displayCharacter, comment, type, name2, temporary, filled, validated)
        ' The view must already exist: without an earlier AddWhereUsedWindow for this number, the
        ' dictionary lookup throws KeyNotFoundException.
        _whereUsedViews(whereUsedEntryNo).AddEntry(entry)
        If editor IsNot Nothing Then editor.CALEditorDocument.AddBookmark(entry.DisplayLine - 1, entry.Comment)
    End Sub

    Public Sub AddSearchEntry(documentIndex As Integer, displayLine As Integer, displayCharacter As Integer)
        If _searchView Is Nothing Then
            _searchView = New ObjectManagerSearchView()
            AddHandler _searchView.OnDoubleClick, AddressOf ObjectManagerEntryDoubleClick
            AddToolWindow("Search Results", _searchView)
        End If
        ' documentIndex counts from 0 into the open editors. Unlike the other result entries, this
        ' one requires its document to be open.
        Dim document As CALSyntaxLanguage.Actipro.CALEditorDocument = _calEditorControls(documentIndex).CALEditorDocument
        Dim entry As New ObjectManagerSearchEntry(Me, document, displayLine, displayCharacter)
        _searchView.AddEntry(entry)
        document.AddBookmark(entry.DisplayLine - 1, entry.Comment)
    End Sub

#End Region

#Region "Breakpoints"

    Public Sub AddBreakpoint(objectType As Integer, objectNo As Integer, displayLine As Integer)
        Dim editor As CALEditor = EditorOfObject(objectType, objectNo)
        If editor IsNot Nothing Then editor.CALEditorDocument.IndicatorManager.Breakpoints.Add(editor.CALEditorDocument.CurrentSnapshot.Lines(displayLine - 1).SnapshotRange)
    End Sub

    Public Sub RemoveBreakpoints(objectType As Integer, objectNo As Integer)
        For Each editor As CALEditor In _calEditorControls
            ' Clears every editor that shows the object, not only the first one.
            If editor.CALEditorDocument.IsObject(objectType, objectNo) Then editor.CALEditorDocument.ClearBreakpoints()
        Next
    End Sub

    Public Sub RemoveAllBreakpoints()
        For Each editor As CALEditor In _calEditorControls
            editor.CALEditorDocument.ClearBreakpoints()
        Next
    End Sub

#End Region

#Region "Settings"

    Public Sub SetZoomLevel(level As Double)
        GlobalVariables.ZoomLevel = level
        For Each editor As CALEditor In _calEditorControls
            editor.CALSyntaxEditor.ZoomLevel = level
        Next
    End Sub

    Public Sub AddLanguage(languageId As Integer)
        ' Each language id is added only once, so repeating the call changes nothing.
        If Not Settings.LanguagesIds.Contains(languageId) Then Settings.LanguagesIds.Add(languageId)
    End Sub

    ''' <summary>
    ''' These shared properties read and write Settings directly, so a value holds for every dock
    ''' site in the process.
    ''' </summary>
    Public Shared Property DocumentTriggerTag As String
        Get
            Return Settings.DocumentTriggerTag
        End Get
        Set(value As String)
            Settings.DocumentTriggerTag = value
        End Set
    End Property

    Public Shared Property ModificationTag As String
        Get
            Return Settings.ModificationTag
        End Get
        Set(value As String)
            Settings.ModificationTag = value
        End Set
    End Property

    Public Shared Property ModificationStartTag As String
        Get
            Return Settings.ModificationStartTag
        End Get
        Set(value As String)
            Settings.ModificationStartTag = value
        End Set
    End Property

    Public Shared Property ModificationEndTag As String
        Get
            Return Settings.ModificationEndTag
        End Get
        Set(value As String)
            Settings.ModificationEndTag = value
        End Set
    End Property

    Public Shared Property SnippetFolder As String
        Get
            Return Settings.SnippetFolder
        End Get
        Set(value As String)
            Settings.SnippetFolder = value
        End Set
    End Property

    Public Shared Property SpecificationFile As String
        Get
            Return Settings.SpecificationFile
        End Get
        Set(value As String)
            Settings.SpecificationFile = value
        End Set
    End Property

    ''' <summary>
    ''' The manual that F1 opens.
    ''' </summary>
    Public Shared Property ManualFromCALFile As String
        Get
            Return Settings.ManualFileName
        End Get
        Set(value As String)
            Settings.ManualFileName = value
        End Set
    End Property

    ''' <summary>
    ''' The pane sizes and zoom as XML, which the client keeps between sessions.
    ''' </summary>
    Public Shared Property WindowsSettingsText As String
        Get
            Return GlobalVariables.UserWindowsSettings.GetSettings()
        End Get
        Set(value As String)
            GlobalVariables.UserWindowsSettings.SetSettings(value)
        End Set
    End Property

    ''' <summary>
    ''' The progress bar calls are shared and do not depend on any dock site.
    ''' </summary>
    Public Shared Sub OpenProgressbar(title As String)
        Dialogs.Classes.Progressbar.Open(title)
    End Sub

    Public Shared Sub UpdateProgressbar(statusText As String, percentage As Integer)
        Dialogs.Classes.Progressbar.Update(statusText, percentage)
    End Sub

    Public Shared Sub CloseProgressbar()
        Dialogs.Classes.Progressbar.Close()
    End Sub

#End Region

End Class
