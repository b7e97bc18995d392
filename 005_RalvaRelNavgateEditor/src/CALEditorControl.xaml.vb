' A WPF user control that wraps an Actipro SyntaxEditor bound to a CALEditorDocument and connects
' it to the dock site, the property grid, navigation history and reference tracking. Text set
' through Code is shown in the editor, and its first line fills the document's initial object
' type, number and name. Parse results go back into the control through parse data: Objs is
' refreshed on user-interface updates, and the property grid is rebuilt through a 200 ms timer
' that restarts on each key, selection change and focus. Key bindings and the context menu are
' built once, on the first Loaded. DocumentTextChanging asks DocumentCanBeEdited before each edit,
' and CleanUp undoes the registrations when the editor closes.
Imports System.Runtime.CompilerServices
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports ActiproSoftware.Windows.Controls
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.EditActions
Imports System.ComponentModel
Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Text

Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Editor.Commands
Imports RalvaRel.Navgate.Editor.Classes
Imports RalvaRel.Navgate.Editor.Events
Imports RalvaRel.Navgate.Editor.Properties
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Editor.Dialogs
Imports System.Windows.Threading
Imports System.Windows
Imports RalvaRel.Navgate.Editor.AddElement
Imports System.Windows.Controls
Imports ActiproSoftware.Text.Searching

Public NotInheritable Class CALEditor
    Inherits UserControl
    Implements INotifyPropertyChanged


#Region "Variables"
    ''' <summary>
    ''' Because of the changed callback, a binding or SetValue on Code ends up in the Code property
    ''' setter. That setter calls SetValue again with the same value, which WPF does not report as a
    ''' change, so the two do not loop.
    ''' </summary>
    Public Shared ReadOnly CodeProperty As DependencyProperty = DependencyProperty.Register("Code", GetType(String), GetType(CALEditor), New FrameworkPropertyMetadata(AddressOf OnCodeChanged))
    Public Property DocumentWindow() As ActiproSoftware.Windows.Controls.Docking.DocumentWindow
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event GoToObjectPosition(sender As Object, e As GoToObjectPositionEventArgs)
    Public Event ParseOpenDocuments(sender As Object, e As EventArgs)
    Public Event OpenFindReferencesWindow(sender As Object, e As OpenFindReferencesEventArgs)
    Public Event OpenSearchControl(sender As Object, e As OpenSearchControlEventArgs)
    Public Event EscapeKeyDown(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Each command gets this control at construction, and the same instances serve both the key
    ''' bindings and the context menu items.
    ''' </summary>
    Private ReadOnly _commandGoToDefinition As CommandGoToDefinition = New CommandGoToDefinition(Me)
    Private ReadOnly _commandFindReferences As CommandFindReferences = New CommandFindReferences(Me)
    Private ReadOnly _commandComment As CommandComment = New CommandComment(Me)
    Private ReadOnly _commandCommentBlockAndEdit As CommandCommentBlockAndEdit = New CommandCommentBlockAndEdit(Me)
    Private ReadOnly _commandCommentWithTag As CommandCommentWithTag = New CommandCommentWithTag(Me)
    Private ReadOnly _commandGoToDocTrigger As CommandGoToDocTrigger = New CommandGoToDocTrigger(Me)
    Private ReadOnly _commandUncomment As CommandUncomment = New CommandUncomment(Me)
    Private ReadOnly _commandF5 As CommandF5 = New CommandF5(Me)
    ''' <summary>
    ''' The same command type is used twice; only the search mode differs, so Ctrl+F and Ctrl+H open
    ''' the same search control in different modes.
    ''' </summary>
    Private ReadOnly _commandOpenSearchControl As CommandOpenSearchControl = New CommandOpenSearchControl(Me, EditorSearchMode.Find)
    Private ReadOnly _commandOpenReplaceControl As CommandOpenSearchControl = New CommandOpenSearchControl(Me, EditorSearchMode.Replace)

    Private ReadOnly _commandInsertSnippet As CommandInsertSnippet = New CommandInsertSnippet(Me)
    Private ReadOnly _commandCollapse As CommandCollapse = New CommandCollapse(Me)
    Private ReadOnly _commandExpand As CommandExpand = New CommandExpand(Me)

    Private ReadOnly _commandEditProperty As CommandEditProperty = New CommandEditProperty(Me)
    Private ReadOnly _commandOpenAddContextMenu As CommandOpenAddContextMenu = New CommandOpenAddContextMenu(Me)
    Private ReadOnly _commandNext As CommandNext = New CommandNext(Me)
    Private ReadOnly _commandPrevious As CommandPrevious = New CommandPrevious(Me)
    Private ReadOnly _commandGoToLine As CommandGoToLine = New CommandGoToLine(Me)
    Private ReadOnly _commandPrint As CommandPrint = New CommandPrint(Me)
    ''' <summary>
    ''' True until the first GotFocus, which queues one parse request and then clears it.
    ''' </summary>
    Private _addParseRequest As Boolean = True
    ''' <summary>
    ''' Keeps Loaded from adding handlers, the context menu and the key bindings a second time.
    ''' </summary>
    Private _handlersAdded As Boolean
    ''' <summary>
    ''' Used as a debounce: every restart pushes the property grid refresh to 200 ms after the last
    ''' key press or selection change.
    ''' </summary>
    Private ReadOnly _updatePropertiesTimer As DispatcherTimer = New DispatcherTimer()
    ''' <summary>
    ''' Shared by all editors. Each instance registers its own handler in the constructor and must
    ''' remove it in CleanUp, because the descriptor keeps a reference to the handler and so to the
    ''' control.
    ''' </summary>
    Private Shared ReadOnly ZoomLevelDescriptor As DependencyPropertyDescriptor = DependencyPropertyDescriptor.FromProperty(ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor.ZoomLevelProperty, GetType(ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor))
    Public Property CALEditorDocument As CALEditorDocument
    ''' <summary>
    ''' When True, SetUpdatePropertiesTimer stops the timer without restarting it. GotFocus sets it
    ''' back to False.
    ''' </summary>
    Dim _UpdateFromProperties As Boolean
    ''' <summary>
    ''' Until this is True, DocumentTextChanging lets every change through without asking
    ''' DocumentCanBeEdited.
    ''' </summary>
    Dim _CodeLoaded As Boolean
    ''' <summary>
    ''' Edit state used by DocumentCanBeEdited: 0 is undecided, 1 is editable and 2 is read-only.
    ''' </summary>
    Dim _EditDocument As Integer

    Private Property UpdateFromProperties As Boolean
        Get
            Return Me._UpdateFromProperties
        End Get
        Set(ByVal value As Boolean)
            Me._UpdateFromProperties = value
        End Set
    End Property

    Public Property CodeLoaded As Boolean
        Get
            Return Me._CodeLoaded
        End Get
        Set(ByVal value As Boolean)
            Me._CodeLoaded = value
        End Set
    End Property
#End Region

#Region "Constructor"

    Sub New()
        InitializeComponent()

        ' The document gets a reference to the editor and the shared language before it is
        ' assigned to the editor.
        Me.CALEditorDocument = New CALEditorDocument(Me.CALSyntaxEditor, GlobalVariables.CALLanguage)

        Me.CALSyntaxEditor.Document = Me.CALEditorDocument
        ' Zoom animation is turned off while the saved zoom is applied, so a new editor opens at
        ' that level at once; the 150 ms animation is then restored for the user's own zooming.
        Me.CALSyntaxEditor.ZoomAnimationDuration = New Duration()
        Me.CALSyntaxEditor.ZoomLevel = GlobalVariables.ZoomLevel
        Me.CALSyntaxEditor.ZoomAnimationDuration = New Duration(TimeSpan.FromMilliseconds(150))
        ' The handler is added after the initial zoom is set, so applying the saved level does not
        ' write it back to GlobalVariables.
        ZoomLevelDescriptor.AddValueChanged(Me.CALSyntaxEditor, AddressOf ZoomLevelChanged)

    End Sub

    ''' <summary>
    ''' The user's own zoom (Ctrl+wheel) becomes the level that is saved and given to new editors.
    ''' </summary>
    Private Sub ZoomLevelChanged(sender As Object, e As EventArgs)
        GlobalVariables.ZoomLevel = Me.CALSyntaxEditor.ZoomLevel
    End Sub
#End Region

#Region "Set Text"

    ''' <summary>
    ''' The window title adds an asterisk while the document is modified. It is called when Objs
    ''' changes, when IsModified changes and after Code is set, and it needs DocumentWindow to be
    ''' assigned by then.
    ''' </summary>
    Private Sub UpdateTitle()
        Me.DocumentWindow.Description = Me.CALEditorDocument.DocumentDescription()
        If Me.CALSyntaxEditor.Document.IsModified Then
            Me.DocumentWindow.Title = Me.CALEditorDocument.DocumentDescription() & ".txt*"
        Else
            Me.DocumentWindow.Title = Me.CALEditorDocument.DocumentDescription() & ".txt"
        End If
    End Sub
#End Region

    Dim _CALDockSite As CALDockSite
    Public Property CALDockSite As CALDockSite
        Get
            Return _CALDockSite
        End Get
        Set(ByVal value As CALDockSite)
            _CALDockSite = value
        End Set
    End Property

    Private _dockSiteId As Integer

    Public Property DockSiteId As Integer
        Get
            Return _dockSiteId
        End Get
        Set(ByVal value As Integer)
            ' The document gets the id before the control stores it, so both always hold the same
            ' value.
            Me.CALEditorDocument.DockSiteId = value
            _dockSiteId = value
        End Set
    End Property

    Private _objs As Collection(Of Parsing.CALObject.Obj)

    Public Property Objs As Collection(Of Obj)
        Get
            Return Me._objs
        End Get
        Private Set(ByVal value As Collection(Of Obj))
            Me._objs = value
            UpdateTitle()
        End Set
    End Property

#Region "Add Element"

#Region "Handlers"

    ''' <summary>
    ''' The "Add Element" submenu is rebuilt each time the menu opens, from the items the
    ''' add-element command returns for the current state. Only items whose exact type is MenuItem
    ''' and whose Tag is "AddElement" are filled. When the command returns Nothing or an empty
    ''' collection, the submenu is left empty.
    ''' </summary>
    Private Sub CALEditorControl_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles Me.ContextMenuOpening
        Dim addElements As Collection(Of AddElementBase) = Me._commandOpenAddContextMenu.GetAddElementItems()

        For Each obj As Object In Me.ContextMenu.Items
            If obj.GetType() Is GetType(MenuItem) Then
                Dim control As MenuItem = CType(obj, MenuItem)
                If control.Tag IsNot Nothing AndAlso control.Tag.ToString() = "AddElement" Then
                    control.Items.Clear()

                    If addElements IsNot Nothing AndAlso addElements.Count > 0 Then
                        For Each element As AddElementBase In addElements
                            control.Items.Add(New AddElementMenuItem(Me, element))
                        Next
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#End Region

#Region "SetFocus"

    ''' <summary>
    ''' The first focus queues a parse of this document. Each focus then makes this editor the dock
    ''' site's active editor, allows property grid refreshes again and has the dock site refresh its
    ''' modified state.
    ''' </summary>
    Private Sub CALEditor_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        If Me._addParseRequest Then
            Me.CALSyntaxEditor.Document.QueueParseRequest()
            Me._addParseRequest = False
        End If

        Me.CALDockSite.ActiveCALEditor = Me

        Me.UpdateFromProperties = False
        Me.CALEditorDocument.SetUpdatePropertiesTimer()

        Me.CALDockSite.UpdateModifiedChanged(Me, Nothing)
    End Sub
#End Region

#Region "Ctor events"
    ''' <summary>
    ''' SavePosition runs on every Loaded, so each re-hosting adds the current caret position to the
    ''' navigation history.
    ''' </summary>
    Private Sub CALEditor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded comes again each time the control is floated, docked or re-hosted; handlers and
        ' bindings are added only the first time.
        If Not _handlersAdded Then
            AddHandler Me.CALEditorDocument.SetUpdatePropertiesTimerEvent, AddressOf Me.SetUpdatePropertiesTimer
            AddHandler Me.CALEditorDocument.SetUpdateFromPropertiesEvent, AddressOf Me.SetUpdateFromProperties
            AddHandler Me.CALEditorDocument.IsModifiedChanged, AddressOf IsModifiedChanged
            Me.ContextMenu = Me.CALContextMenu()

            SetInputBindings()
        End If

        SavePosition()

        _updatePropertiesTimer.Interval = TimeSpan.FromMilliseconds(200)

        ' The Tick handler is added only once. A second handler would run UpdateProperties twice
        ' on each tick.
        If Not _handlersAdded Then AddHandler _updatePropertiesTimer.Tick, AddressOf UpdatePropertiesEvent
        _handlersAdded = True
    End Sub

    ''' <summary>
    ''' Raised by the document. While the flag is set, caret and key events do not restart the
    ''' timer, so the property grid is not rebuilt.
    ''' </summary>
    Private Sub SetUpdateFromProperties(sender As Object, e As EventArgs)
        Me.UpdateFromProperties = True
    End Sub

#End Region

#Region "OnParseDataChanged"
    ''' <summary>
    ''' After new parse data arrives, its errors are sent to the global error list and a property
    ''' refresh is requested. If the ReferenceManager is waiting for an answer, pending info
    ''' requests are processed, the flag is cleared and the document is parsed again. Otherwise the
    ''' progress bar is closed.
    ''' </summary>
    Private Sub OnEditorDocumentParseDataChanged(sender As Object, e As RoutedEventArgs)
        Dim parseData As CALParseData = TryCast(Me.CALSyntaxEditor.Document.ParseData, CALParseData)

        If Not IsNothing(Me.CALEditorDocument) AndAlso parseData IsNot Nothing Then
            GlobalVariables.AddErrors(parseData.Errors, Me.CALEditorDocument)
            Me.CALEditorDocument.SetUpdatePropertiesTimer()
            If ReferenceManager.WaitForAnswer Then
                Parsing.Events.ParseEvents.ProcessInfoRequests()
                ReferenceManager.WaitForAnswer = False
                Me.CALEditorDocument.ForceParse()
            Else
                Dialogs.Classes.Progressbar.Close()
            End If
        End If

        ' Runs even when there is no CAL parse data, so the reference box trim and the dock event
        ' happen after every parse-data change.
        ReferenceBox.PreventMemoryOverflow()
        DockEvents.TriggerParseDataChanged(Me, Nothing)
    End Sub
#End Region

#Region "Set Code - Property"

    Public Property Code() As String
        Get
            ' Text is always returned with CR LF line ends, whatever the editor uses internally.
            Return Me.CALSyntaxEditor.Document.CurrentSnapshot.GetText(LineTerminator.CarriageReturnNewline)
        End Get
        Set(value As String)
            ' The first line of the new text names the object. It must end with a carriage return
            ' and, from its eighth character on, hold a type key, a space, a number, a space and
            ' the name. For a remainder "Xxx 18 Some Name", values(0) is "Xxx", values(1) is "18",
            ' and the name starts at 3 + 2 + 3 = 8, giving "Some Name" with its inner spaces kept.
            Me.CALSyntaxEditor.Text = value

            Dim temp As String = Mid(value, 1, InStr(value, vbCr) - 1)
            temp = Mid(temp, 8)
            Dim values() As String = Split(temp, " ")

            ' Specifications are initialized before ObjectType.GetByKey looks up the type key.
            Parsing.Specifications.Initialize()

            Me.CALEditorDocument.InitialObjectType = Parsing.CALObject.ObjectType.GetByKey(values(0)).Id
            ' If the number field is not an integer, TryParse writes 0 into InitialObjectNo.
            Integer.TryParse(values(1), Me.CALEditorDocument.InitialObjectNo)
            Me.CALEditorDocument.InitialObjectName = Mid(temp, Len(values(0)) + Len(values(1)) + 3)

            UpdateTitle()

            Me.SetValue(CALEditor.CodeProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Code"))
        End Set
    End Property

    Public Function TrimmedCode() As String
        Return SpaceFiller.Remove(Me.Code)
    End Function

#Region "Set Code - Dependency"

    Private Shared Sub OnCodeChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim editor As CALEditor = CType(source, CALEditor)
        editor.Code = CType(e.NewValue, String)
    End Sub

#End Region


#End Region

#Region "Handlers"

#Region "DocumentTextChanged"
    ''' <summary>
    ''' Only marks the document. Editor_UserInterfaceUpdate later raises ParseOpenDocuments once and
    ''' clears the mark, so a burst of edits leads to a single request.
    ''' </summary>
    Private Sub Editor_DocumentTextChanged(sender As Object, e As EditorSnapshotChangedEventArgs) Handles CALSyntaxEditor.DocumentTextChanged
        If Me.CALEditorDocument IsNot Nothing Then
            Me.CALEditorDocument.ParseOpenDocuments = True
        End If
    End Sub
#End Region

    Private Sub Editor_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles CALSyntaxEditor.PreviewKeyDown
        ' Tab and Shift+Tab indent or outdent the selection through Tabber, except with Ctrl held
        ' or while an IntelliPrompt session is open, so completion lists still get Tab. The key
        ' counts as handled only when Tabber returns True.
        If e.Key = Key.Tab AndAlso (Keyboard.Modifiers And ModifierKeys.Control) <> ModifierKeys.Control AndAlso Me.CALSyntaxEditor.IntelliPrompt.Sessions.Count = 0 Then
            If (Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift Then
                e.Handled = Tabber.RemoveTab(Me.CALSyntaxEditor.ActiveView.Selection.SnapshotRange)
            Else
                e.Handled = Tabber.InsertTab(Me.CALSyntaxEditor.ActiveView.Selection.SnapshotRange)
            End If
        End If

        ' Escape is passed on to listeners but not marked handled, so the editor still processes
        ' it.
        If e.Key = Key.Escape Then
            RaiseEvent EscapeKeyDown(sender, e)
        End If
    End Sub

    Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs) Handles CALSyntaxEditor.KeyDown
        If e.Key = Key.Tab Then
            ' Prevent an actual tab in the WPF element tree navigation
            e.Handled = True
        End If

        ' Each key press restarts the 200 ms timer, so the property grid is rebuilt only after
        ' typing pauses.
        SetUpdatePropertiesTimer(sender, e)


    End Sub

#End Region

#Region "Methodes"

    Public Sub AddReferencesToWhereUsedList(identification As Identity, ByRef whereUsedList As Collection(Of FindReferenceItem))
        ShowFindReferences.AddReferencesToWhereUsedList(Me.CALSyntaxEditor.Document.CurrentSnapshot, identification, whereUsedList)
    End Sub

    ''' <summary>
    ''' Placing the caret at the selection start also collapses the selection there. The line is
    ''' scrolled to the middle of the view before focus returns to the editor.
    ''' </summary>
    Public Sub GotoPosition(ByVal line As Integer, ByVal character As Integer, saveToHistory As Boolean)
        Dim position As New TextPosition(line, character)

        Me.CALSyntaxEditor.ActiveView.Selection.StartPosition = position

        Me.CALSyntaxEditor.ActiveView.Scroller.ScrollLineToVisibleMiddle()
        Me.CALSyntaxEditor.Focus()

        If saveToHistory Then
            SavePosition()
        End If
    End Sub

    ''' <summary>
    ''' The current text is parsed again with a fresh Parser, using the system default ANSI
    ''' encoding, and the path is resolved against the first parsed object only. When the path
    ''' resolves to no position, the caret does not move.
    ''' </summary>
    Public Sub GotoPosition(ByVal path As String, saveToHistory As Boolean)
        Dim parser As New Parsing.Parsing.Parser()
        parser.CALCode = System.Text.Encoding.Default.GetBytes(Me.CALSyntaxEditor.Document.CurrentSnapshot.GetText(LineTerminator.CarriageReturnNewline))
        parser.Parse()
        Dim position As Navgate.Parsing.Navigate.Position = Parsing.Navigate.GetPosition.Position(parser.Objs(0), path)
        If position IsNot Nothing Then
            GotoPosition(position.Line, position.Character, saveToHistory)
        End If
    End Sub

    ''' <summary>
    ''' History entries are keyed by the document's hash code and hold the current snapshot, so a
    ''' position can be matched to the text it was taken from.
    ''' </summary>
    Public Sub SavePosition()
        Dim position As TextPosition = Me.CALSyntaxEditor.Caret.Position
        NavigationHistory.AddEntry(Me.CALEditorDocument.GetHashCode(), Me.CALEditorDocument.CurrentSnapshot, position)
    End Sub

    ''' <summary>
    ''' Objs is replaced only when the parse data carries a parser, so a missing parse keeps the
    ''' previous objects and title.
    ''' </summary>
    Private Sub Editor_UserInterfaceUpdate(sender As Object, e As RoutedEventArgs) Handles CALSyntaxEditor.UserInterfaceUpdate
        Dim parseData As CALParseData = TryCast(Me.CALSyntaxEditor.Document.ParseData, CALParseData)

        If Not IsNothing(parseData) AndAlso Not IsNothing(parseData.Parser) Then Me.Objs = parseData.Parser.Objs

        If Me.CALEditorDocument.ParseOpenDocuments Then
            RaiseEvent ParseOpenDocuments(Me, Nothing)
            Me.CALEditorDocument.ParseOpenDocuments = False
        End If

    End Sub

    ''' <summary>
    ''' Gesture strings are display text only. The keys themselves come from SetInputBindings. "Add
    ''' Element" has no command; its "AddElement" tag is what the ContextMenuOpening handler uses to
    ''' find it and fill its submenu.
    ''' </summary>
    Private Function CALContextMenu() As ContextMenu
        Dim menu As New ContextMenu()
        menu.Items.Add(CALMenuItem("_Undo", "Ctrl+Z", EditorCommands.Undo))
        menu.Items.Add(CALMenuItem("_Redo", "Ctrl+Y", EditorCommands.Redo))
        menu.Items.Add(New Separator())
        menu.Items.Add(CALMenuItem("Cu_t", "Ctrl+X", EditorCommands.CutToClipboard))
        menu.Items.Add(CALMenuItem("_Copy", "Ctrl+C", EditorCommands.CopyToClipboard))
        menu.Items.Add(CALMenuItem("_Paste", "Ctrl+V", EditorCommands.PasteFromClipboard))
        menu.Items.Add(CALMenuItem("_Delete", "", EditorCommands.Delete))
        menu.Items.Add(New Separator())
        menu.Items.Add(CALMenuItem("Select _All", "Ctrl+A", EditorCommands.SelectAll))
        menu.Items.Add(CALMenuItem("Find", "Ctrl+F", Me._commandOpenSearchControl))
        menu.Items.Add(CALMenuItem("Replace", "Ctrl+H", Me._commandOpenReplaceControl))

        menu.Items.Add(CALMenuItem("Print", "Ctrl+P", Me._commandPrint))

        menu.Items.Add(New Separator())

        menu.Items.Add(CALMenuItem("Add Element", "Ctrl+N", Nothing, "AddElement"))
        menu.Items.Add(CALMenuItem("Edit Property", "F2", Me._commandEditProperty))

        menu.Items.Add(New Separator())
        Dim comments As MenuItem = CALMenuItem("Commenting", "", Nothing)
        comments.Items.Add(CALMenuItem("Go To Documentation Trigger", "Ctrl+Shift+D", Me._commandGoToDocTrigger))
        comments.Items.Add(CALMenuItem("Comment", "Ctrl+K", Me._commandComment))
        comments.Items.Add(CALMenuItem("Comment Block and Edit", "Ctrl+E", Me._commandCommentBlockAndEdit))
        comments.Items.Add(CALMenuItem("Comment with Tag", "Ctrl+D", Me._commandCommentWithTag))
        comments.Items.Add(CALMenuItem("Uncomment", "Ctrl+Shift+K", Me._commandUncomment))
        menu.Items.Add(comments)

        menu.Items.Add(New Separator())
        menu.Items.Add(CALMenuItem("Collapse All", "Ctrl+-", Me._commandCollapse))
        menu.Items.Add(CALMenuItem("Expand All", "Ctrl+=", Me._commandExpand))
        menu.Items.Add(New Separator())
        menu.Items.Add(CALMenuItem("Go To Line...", "Ctrl+G", Me._commandGoToLine))

        menu.Items.Add(CALMenuItem("Go To Definition", "F12", Me._commandGoToDefinition))
        menu.Items.Add(CALMenuItem("Find References", "Alt+F2", Me._commandFindReferences))
        menu.Items.Add(CALMenuItem("Back", "Ctrl+,", GlobalVariables.CommandGoBack))
        menu.Items.Add(CALMenuItem("Forward", "Ctrl+.", GlobalVariables.CommandGoForward))

        menu.Items.Add(New Separator())

        menu.Items.Add(CALMenuItem("Previous Bookmark", "Shift+F3", Me._commandPrevious))
        menu.Items.Add(CALMenuItem("Next Bookmark", "F3", Me._commandNext))

        menu.Items.Add(New Separator())

        ' The command receives the dock site that is set when the menu is built, which happens on
        ' the first Loaded.
        menu.Items.Add(CALMenuItem("Reset Window Positions", "Ctrl+Shift+F5", New CommandResetWindows(Me.CALDockSite)))

        menu.Items.Add(CALMenuItem("Help", "F1", New CommandManual()))

        Return menu
    End Function

    Private Shared Function CALMenuItem(ByVal header As String, ByVal gesture As String, ByVal command As ICommand) As MenuItem
        Return CALMenuItem(header, gesture, command, Nothing)
    End Function

    ''' <summary>
    ''' An item with a Nothing command, such as the "Commenting" parent, serves only as a submenu
    ''' header.
    ''' </summary>
    Private Shared Function CALMenuItem(ByVal header As String, ByVal gesture As String, ByVal command As ICommand, ByVal tag As String) As MenuItem
        Dim menuItem As New MenuItem()
        menuItem.Header = header
        menuItem.Command = command
        menuItem.InputGestureText = gesture
        menuItem.Tag = tag
        Return menuItem
    End Function

    ''' <summary>
    ''' These helpers wrap their arguments in event args and raise the event with this control as
    ''' sender, so hosts handle navigation, reference lists and search outside the control.
    ''' </summary>
    Public Sub RaiseEventGoToObjectPosition(objectPosition As Navgate.Parsing.Navigate.ObjectPosition, saveToHistory As Boolean)
        Dim args As New GoToObjectPositionEventArgs()
        args.ObjectPosition = objectPosition
        args.SaveToHistory = saveToHistory
        RaiseEvent GoToObjectPosition(Me, args)
    End Sub

    Public Sub RaiseEventOpenFindReferences(identification As Identity)
        Dim args As New OpenFindReferencesEventArgs()
        args.Identity = identification

        RaiseEvent OpenFindReferencesWindow(Me, args)
    End Sub

    Public Sub RaiseEventOpenSearchControl(editor As CALEditor, searchMode As EditorSearchMode)
        Dim args As New OpenSearchControlEventArgs()
        args.CALEditor = editor
        args.SearchMode = searchMode

        RaiseEvent OpenSearchControl(Me, args)
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' The editor's incremental search bindings are removed first, so they do not compete with this
    ''' control's key bindings. F12 with or without Ctrl goes to the definition. F2 edits a property
    ''' and Alt+F2 finds references. F3 goes to the next bookmark, Shift+F3 to the previous one, and
    ''' Ctrl+F3 inserts a snippet.
    ''' </summary>
    Private Sub SetInputBindings()
        RemoveWrongBindings()

        Me.InputBindings.Add(New KeyBinding(Me._commandGoToDefinition, Key.F12, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandGoToDefinition, Key.F12, ModifierKeys.None))
        Me.InputBindings.Add(New KeyBinding(Me._commandFindReferences, Key.F2, ModifierKeys.Alt))
        Me.InputBindings.Add(New KeyBinding(Me._commandGoToLine, Key.G, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(GlobalVariables.CommandGoBack, Key.OemComma, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(GlobalVariables.CommandGoForward, Key.OemPeriod, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandComment, Key.K, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandCommentBlockAndEdit, Key.E, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandCommentWithTag, Key.D, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandGoToDocTrigger, Key.D, ModifierKeys.Control Or ModifierKeys.Shift))
        Me.InputBindings.Add(New KeyBinding(Me._commandUncomment, Key.K, ModifierKeys.Control Or ModifierKeys.Shift))
        Me.InputBindings.Add(New KeyBinding(Me._commandOpenAddContextMenu, Key.N, ModifierKeys.Control))

        Me.InputBindings.Add(New KeyBinding(Me._commandEditProperty, Key.F2, ModifierKeys.None))

        Me.InputBindings.Add(New KeyBinding(Me._commandOpenSearchControl, Key.F, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandOpenReplaceControl, Key.H, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandInsertSnippet, Key.F3, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandExpand, Key.OemPlus, ModifierKeys.Control))
        Me.InputBindings.Add(New KeyBinding(Me._commandCollapse, Key.OemMinus, ModifierKeys.Control))

        Me.InputBindings.Add(New KeyBinding(Me._commandPrevious, Key.F3, ModifierKeys.Shift))
        Me.InputBindings.Add(New KeyBinding(Me._commandNext, Key.F3, ModifierKeys.None))
        Me.InputBindings.Add(New KeyBinding(Me._commandPrint, Key.P, ModifierKeys.Control))

        Me.InputBindings.Add(New KeyBinding(Me._commandF5, Key.F5, ModifierKeys.None))


    End Sub
#End Region

#Region "Update Properties"
    Private Sub Editor_ViewSelectionChanged(sender As Object, e As EditorViewSelectionEventArgs) Handles CALSyntaxEditor.ViewSelectionChanged
        SetUpdatePropertiesTimer(sender, e)
    End Sub

    ''' <summary>
    ''' Stop then Start resets the countdown, so only the last request in a burst reaches
    ''' UpdateProperties. While UpdateFromProperties is set, the timer stays stopped.
    ''' </summary>
    Private Sub SetUpdatePropertiesTimer(sender As Object, e As EventArgs)

        _updatePropertiesTimer.Stop()
        If Not UpdateFromProperties Then
            _updatePropertiesTimer.Start()
        End If

    End Sub

    Private Sub UpdatePropertiesEvent(sender As Object, e As EventArgs)
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' The timer is stopped first, because a DispatcherTimer keeps ticking until stopped and each
    ''' refresh should run once. Only the selected window updates the grid, with the property
    ''' containers the parser finds between the selection's start and end offsets, placed in a new
    ''' PropertyGridItems.
    ''' </summary>
    Public Sub UpdateProperties()
        _updatePropertiesTimer.Stop()

        If Me.DocumentWindow.IsSelected Then
            Dim parseData As CALParseData = TryCast(Me.CALSyntaxEditor.Document.ParseData, CALParseData)
            If Not IsNothing(parseData) AndAlso Not IsNothing(parseData.Parser) Then
                Dim propertyContainers As Collection(Of IPropertyContainer) = parseData.Parser.ActivePropertyContainers(Me.CALSyntaxEditor.ActiveView.Selection.StartOffset, Me.CALSyntaxEditor.ActiveView.Selection.EndOffset)
                Dim items As New PropertyGridItems()
                items.SetPropertyContainers(Me, propertyContainers)
                GlobalVariables.PropertyGridItems = items
            End If
        End If

    End Sub

    Private Sub IsModifiedChanged(sender As Object, e As EventArgs)
        UpdateTitle()
    End Sub

#End Region

#Region "Document can be edited"

    ''' <summary>
    ''' Cancelling here stops the change before it reaches the document. Changes made before
    ''' CodeLoaded is set are never checked.
    ''' </summary>
    Private Sub SyntaxEditor_DocumentTextChanging(sender As Object, e As EditorSnapshotChangingEventArgs) Handles CALSyntaxEditor.DocumentTextChanging
        If Me.CodeLoaded Then
            If Not DocumentCanBeEdited() Then
                e.Cancel = True
            End If
        End If
    End Sub


    Public Property EditDocument As Integer
        Get
            Return Me._EditDocument
        End Get
        Set(ByVal value As Integer)
            Me._EditDocument = value
        End Set
    End Property


    ''' <summary>
    ''' In state 0, the first check asks listeners through TriggerEditDocument. If no listener sets
    ''' EditDocumentSet, or one answers True, the state becomes 1. If one sets it and answers False,
    ''' the state becomes 2 and the document and window turn read-only. Either way the dock site
    ''' refreshes its controls. Later calls skip this step, so listeners are asked only once, and
    ''' only state 2 blocks edits.
    ''' </summary>
    Public Function DocumentCanBeEdited() As Boolean
        Select Case Me.EditDocument
            Case 0 ' Not Definded
                Dim args As New EditDocumentEventArgs()
                DockEvents.TriggerEditDocument(Me, args)

                If Not args.EditDocumentSet Or args.EditDocument Then ' The event listener did not return , so continue and set editing
                    Me.EditDocument = 1
                ElseIf Me.EditDocument = 0 Then
                    Me.CALSyntaxEditor.Document.IsReadOnly = True
                    Me.EditDocument = 2
                    Me.DocumentWindow.IsReadOnly = True
                End If

                Me.CALDockSite.UpdateControls()

                Exit Select
        End Select


        Return Not (Me.EditDocument = 2)
    End Function

    ''' <summary>
    ''' The read-only flags and state 1 are set before Code is assigned, so the assignment is not
    ''' cancelled by DocumentTextChanging. ParsedTill is reset to 0 and the caret returns to its old
    ''' line and column without a history entry.
    ''' </summary>
    Public Sub SetNewCode(newCode As String)
        Dim position As TextPosition = Me.CALSyntaxEditor.ActiveView.Selection.StartPosition
        Me.CALSyntaxEditor.Document.IsReadOnly = False
        Me.DocumentWindow.IsReadOnly = False
        Me.EditDocument = 1
        Me.Code = newCode
        Me.CALEditorDocument.ParsedTill = 0
        Me.CALEditorControl.GotoPosition(position.Line, position.Character, False)


        Me.CALDockSite.UpdateControls()
    End Sub

#End Region

    Public Function Selection() As TextSnapshotRange
        Return Me.CALSyntaxEditor.ActiveView.Selection.SnapshotRange
    End Function

    Public Sub Print()
        Me.CALSyntaxEditor.ShowPrintDialog()
    End Sub

#Region "Document"

    ''' <summary>
    ''' Each read creates a new TabItem around this control.
    ''' </summary>
    Public ReadOnly Property TabItem As Controls.TabItem
        Get
            Return New Controls.TabItem(Me)
        End Get
    End Property

    Public ReadOnly Property ObjectType As Integer
        Get
            Return Me.CALEditorDocument.ObjectType()
        End Get
    End Property

    Public ReadOnly Property ObjectNo As Integer
        Get
            Return Me.CALEditorDocument.ObjectNo()
        End Get
    End Property

    Public Property DocumentModified As Boolean
        Get
            Return Me.CALSyntaxEditor.Document.IsModified
        End Get
        Set(value As Boolean)
            Me.CALSyntaxEditor.Document.IsModified = value
        End Set
    End Property

    Public Sub Undo()
        ' Runs the editor's built-in Undo command against CALSyntaxEditor, the same command the
        ' context menu uses.
        EditorCommands.Undo.Execute(Nothing, Me.CALSyntaxEditor)
    End Sub

    Public Sub GoToNextBookMark()
        Me._commandNext.Execute(Nothing)
    End Sub

    Public Sub GoToPreviousBookMark()
        Me._commandPrevious.Execute(Nothing)
    End Sub

#End Region

#Region "Keybindings"

    Private Sub RemoveWrongBindings()

        ' The loop runs backwards, so RemoveAt does not shift bindings that have not been checked
        ' yet. Only commands whose exact type is EditActionCommand, wrapping the exact incremental
        ' search action types, are removed.
        For i As Integer = Me.CALSyntaxEditor.CommandBindings.Count - 1 To 0 Step -1
            If Me.CALSyntaxEditor.CommandBindings(i).Command.[GetType]() Is GetType(EditActionCommand) Then
                Dim command As EditActionCommand = CType(Me.CALSyntaxEditor.CommandBindings(i).Command, EditActionCommand)
                If command.Action.[GetType]() Is GetType(IncrementalSearchAction) Then
                    Me.CALSyntaxEditor.CommandBindings.RemoveAt(i)
                End If
                If command.Action.[GetType]() Is GetType(ReverseIncrementalSearchAction) Then
                    Me.CALSyntaxEditor.CommandBindings.RemoveAt(i)
                End If
            End If
        Next
    End Sub

#End Region

#Region "Smart Paste"

    ''' <summary>
    ''' Only pastes are changed, not drag-drop. The paste completion uses the snapshot held by the
    ''' global property grid items, which the last UpdateProperties of any editor set.
    ''' </summary>
    Private Shared Sub CALSyntaxEditor_PasteDragDrop(sender As Object, e As PasteDragDropEventArgs) Handles CALSyntaxEditor.PasteDragDrop
        If e.Action = PasteDragDropAction.Paste Then
            Dim calPasteComplete As New CALPasteComplete(e, GlobalVariables.PropertyGridItems.Snapshot)
            calPasteComplete.Execute()
        End If
    End Sub

#End Region

#Region "Clean up"


    ''' <summary>
    ''' The document is marked closed first. Its objects are then removed from the ReferenceManager,
    ''' Objs is cleared (which updates the title once more), and errors and history entries are
    ''' dropped. When the dock site has no documents left, the property grid and active editor are
    ''' reset.
    ''' </summary>
    Public Sub CleanUp()
        Me.CALEditorDocument.Closed = True

        If Me.Objs IsNot Nothing Then
            For Each calObject As Obj In Me.Objs
                ReferenceManager.RemoveObject(calObject)
            Next
        End If

        Me.Objs = Nothing
        GlobalVariables.RemoveErrors(Me.CALEditorDocument)
        NavigationHistory.RemoveEntries(Me.CALEditorDocument)

        If Me.CALDockSite.NoOfDocuments() = 0 Then
            GlobalVariables.PropertyGridItems = New PropertyGridItems()
            Me.CALDockSite.ActiveCALEditor = Nothing
        End If

        System.Windows.Data.BindingOperations.ClearBinding(NavigableSymbolSelector, ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives.NavigableSymbolSelector.SyntaxEditorProperty)

        Me.InputBindings.Clear()
        ' The handler is removed from the shared descriptor, which would otherwise keep this
        ' control alive after it closes.
        ZoomLevelDescriptor.RemoveValueChanged(Me.CALSyntaxEditor, AddressOf ZoomLevelChanged)
        Me.CALEditorDocument.CleanUp()

        ' Forces a full garbage collection right away, so the resources of the closed editor are
        ' freed without waiting.
        GC.Collect()
    End Sub

#End Region

End Class
