Option Compare Text

Imports Microsoft.Dynamics.Framework.UI.Extensibility
Imports Microsoft.Dynamics.Framework.UI.Extensibility.WinForms
Imports System.Windows.Threading
Imports RalvaRel.Navgate.Editor
Imports RalvaRel.Navgate.Editor.Controls
Imports RalvaRel.Navgate.Editor.Events
Imports RalvaRel.Navgate.CALSyntaxLanguage.Events
Imports RalvaRel.Navgate.Parsing.References.SymbolMenu
Imports RalvaRel.Navgate.Parsing.Events
Imports RalvaRel.Navgate.Parsing.SyntaxTree
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.References.Entities


<ControlAddInExport("RalvaRel.Navgate.NavAddin")>
Public NotInheritable Class NavAddin
    Inherits StringControlAddInBase

    Implements IStringControlAddInDefinition

    Private _dockSite As CALDockSite 'DockSite on the control
    Private Shared ReadOnly _infoRequests As InfoRequests = New InfoRequests()
    Private Shared _processingRequests As Boolean
    Private _saveDocuments As Boolean

    Public EditDocumentEventArgs As EditDocumentEventArgs
    Public SaveDocumentEventArgs As SaveDocumentEventArgs
    Private _mainThreadRequest As InfoRequest
    Private _clearCacheTimer As DispatcherTimer
    Private _dockSiteId As Integer

    Public Sub New()
        ClearCacheTimer = New DispatcherTimer()
    End Sub

    ''' <summary>
    ''' The client asks for the control once: the dock site in a Windows Forms host. The handlers
    ''' are attached first, so the site's first events reach the page. Documents parse on the
    ''' ambient dispatcher's worker thread, so the parser's info requests are queued (event 4).
    ''' </summary>
    Protected Overrides Function CreateControl() As System.Windows.Forms.Control
        Parsing.Settings.MainThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId
        If ActiproSoftware.Text.Parsing.AmbientParseRequestDispatcherProvider.Dispatcher Is Nothing Then
            ActiproSoftware.Text.Parsing.AmbientParseRequestDispatcherProvider.Dispatcher = New ActiproSoftware.Text.Parsing.Implementation.ThreadedParseRequestDispatcher()
        End If
        ClearCacheTimer.Interval = TimeSpan.FromMinutes(1)
        AddHandler ClearCacheTimer.Tick, AddressOf ClearCacheFromTimer
        AddHandler DockEvents.InfoRequest, AddressOf InfoRequestHandler
        AddHandler DockEvents.ProcessInfoRequests, AddressOf ProcessInfoRequestsHandler
        AddHandler DockEvents.EditDocument, AddressOf EditDocumentHandler
        AddHandler DockEvents.SaveDocument, AddressOf SaveDocumentHandler
        AddHandler DockEvents.ToggleBreakpoint, AddressOf ToggleBreakpoint
        AddHandler DockEvents.BubbleKeyStroke, AddressOf BubbleKeyStroke
        AddHandler DockEvents.EscapePressed, AddressOf EscapePressed
        AddHandler DockEvents.UpdateControls, AddressOf UpdateControls
        AddHandler DockEvents.DocumentLoaded, AddressOf FocusChanges
        AddHandler DockEvents.DockSiteLoaded, AddressOf ClearCache

        _dockSite = New CALDockSite()
        DockSiteId = _dockSite.Id
        AddHandler _dockSite.Loaded, AddressOf OnLoadCompleted

        Dim host As New System.Windows.Forms.Integration.ElementHost()
        host.Dock = System.Windows.Forms.DockStyle.Fill
        host.Child = _dockSite
        Return host
    End Function

    <ApplicationVisible()>
    Public Property SaveDocuments() As Boolean
        Get
            SaveDocuments = _saveDocuments
        End Get
        Set
            _saveDocuments = Value
        End Set
    End Property

    ''' <summary>
    ''' The saved infoRequest that is calling the main Thread
    ''' </summary>
    Public Property MainThreadRequest() As InfoRequest
        Get
            MainThreadRequest = _mainThreadRequest
        End Get
        Set
            _mainThreadRequest = Value
        End Set
    End Property

    ''' <summary>
    ''' Timer used to clear cache
    ''' </summary>
    Public Property ClearCacheTimer() As DispatcherTimer
        Get
            ClearCacheTimer = _clearCacheTimer
        End Get
        Set
            _clearCacheTimer = Value
        End Set
    End Property

    Public Property DockSiteId() As Integer
        Get
            DockSiteId = _dockSiteId
        End Get
        Set
            _dockSiteId = Value
        End Set
    End Property

    ''' <returns>number of opened tabs on the dockSite</returns>
    <ApplicationVisible()>
    Public Function NoOfDocuments() As Integer
        NoOfDocuments = _dockSite.TabControl.DocumentGroup.Count
    End Function

    ''' <returns>Returns the type of the active document</returns>
    <ApplicationVisible()>
    Public ReadOnly Property ActiveObjectType() As Integer
        Get
            ActiveObjectType = _dockSite.ActiveCALEditor.ObjectType
        End Get
    End Property

    ''' <summary>
    ''' Returns the objectTyo of a tabitem
    ''' </summary>
    ''' <param name="documentNo">Document/tabitem No</param>
    <ApplicationVisible()>
    Public Function ObjectType(ByVal documentNo As Integer) As Integer
        ObjectType = _dockSite.TabControl.DocumentGroup(documentNo - 1).TabItem.ObjectType
    End Function

    <ApplicationVisible()>
    Public ReadOnly Property ActiveObjectNo() As Integer
        Get
            ActiveObjectNo = _dockSite.ActiveCALEditor.ObjectNo
        End Get
    End Property

    ''' <summary>
    ''' Returns the objectNo of a tabitem
    ''' </summary>
    ''' <param name="documentNo">Document/tabitem No</param>
    <ApplicationVisible()>
    Public Function ObjectNo(ByVal documentNo As Integer) As Integer
        ObjectNo = _dockSite.TabControl.DocumentGroup(documentNo - 1).TabItem.ObjectNo
    End Function

    ''' <summary>
    ''' Returns the EditDocumentFlag for activeDocument
    ''' </summary>
    <ApplicationVisible()>
    Public Property EditDocument() As Boolean
        Get
            EditDocument = _dockSite.ActiveCALEditor.EditDocument <> 2
        End Get
        Set
            If EditDocumentEventArgs IsNot Nothing Then EditDocumentEventArgs.EditDocument = Value
        End Set
    End Property

    ''' <summary>
    ''' Set if a document was saved (to avoid showing a messageBox in C/AL)
    ''' </summary>
    <ApplicationVisible()>
    Public Property DocumentSaved() As Boolean
        Get
            DocumentSaved = SaveDocumentEventArgs.Succeeded
        End Get
        Set
            SaveDocumentEventArgs.Succeeded = Value
        End Set
    End Property

    ''' <summary>
    ''' Handles a request for information from an addin thread
    ''' </summary>
    Private Sub InfoRequestHandler(ByVal sender As Object, ByVal e As InfoRequestEventArgs)
        Try
            Select Case e.InfoRequestType
                Case InfoRequestType.ObjectNo
                    ProcessInfoRequest(e, New InfoRequest(InfoRequestType.ObjectNo, e.ObjectType, e.ObjectName))
                Case InfoRequestType.ObjectName
                    ProcessInfoRequest(e, New InfoRequest(InfoRequestType.ObjectName, e.ObjectType, e.ObjectNo))
                Case InfoRequestType.CALCode
                    ProcessInfoRequest(e, New InfoRequest(InfoRequestType.CALCode, e.ObjectType, e.ObjectNo))
                Case InfoRequestType.ObjectNoOfInputName
                    ProcessInfoRequest(e, New InfoRequest(InfoRequestType.ObjectNoOfInputName, e.ObjectType, e.ObjectName))
            End Select
            ResetClearCacheTimer()
        Catch ex As Exception
        End Try
    End Sub

    <ApplicationVisible()>
    Public Sub SaveObjectNo(ByVal infoRequestNo As Integer, ByVal objectNo As Integer)
        _infoRequests.SaveInfo(infoRequestNo, MainThreadRequest, objectNo)
    End Sub

    <ApplicationVisible()>
    Public Sub SaveObjectName(ByVal infoRequestNo As Integer, ByVal objectName As String)
        _infoRequests.SaveInfo(infoRequestNo, MainThreadRequest, objectName)
    End Sub

    ''' <param name="calCode2">CAL Code</param>
    <ApplicationVisible()>
    Public Sub SaveCALCode(ByVal infoRequestNo As Integer, ByVal calCode2 As String)
        _infoRequests.SaveInfo(infoRequestNo, MainThreadRequest, calCode2)
    End Sub

    ''' <param name="calCode">Actual CAL code to be shown on the active Page in the addin</param>
    <ApplicationVisible()>
    Public Sub AddObject(ByVal calCode As String)
        _dockSite.OpenDocument(calCode, Nothing)
        _dockSite.AddObject(calCode)
    End Sub

    <ApplicationVisible()>
    Public Function NoOfRequests() As Integer
        NoOfRequests = _infoRequests.OpenRequests.Count
    End Function

    ''' <param name="index">0 specifies the MainThreadRequest (calling to Events.Addin). 1-OpenRequests.Count() gets an entry from the collection of open requests</param>
    <ApplicationVisible()>
    Public Function RequestType(ByVal index As Integer) As Integer
        If index <> 0 Then Return _infoRequests.OpenRequests(index - 1).RequestType
        RequestType = MainThreadRequest.RequestType
    End Function

    ''' <param name="index">0 specifies the MainThreadRequest (calling to Events.Addin). 1-OpenRequests.Count() gets an entry from the collection of open requests</param>
    <ApplicationVisible()>
    Public Function RequestObjectType(ByVal index As Integer) As Integer
        If index <> 0 Then Return _infoRequests.OpenRequests(index - 1).ObjectType
        RequestObjectType = MainThreadRequest.ObjectType
    End Function

    ''' <param name="index">0 specifies the MainThreadRequest (calling to Events.Addin). 1-OpenRequests.Count() gets an entry from the collection of open requests</param>
    <ApplicationVisible()>
    Public Function RequestObjectNo(ByVal index As Integer) As Integer
        If index <> 0 Then Return _infoRequests.OpenRequests(index - 1).ObjectNo
        RequestObjectNo = MainThreadRequest.ObjectNo
    End Function

    ''' <param name="index">0 specifies the MainThreadRequest (calling to Events.Addin). 1-OpenRequests.Count() gets an entry from the collection of open requests</param>
    <ApplicationVisible()>
    Public Function RequestObjectName(ByVal index As Integer) As String
        If index <> 0 Then Return _infoRequests.OpenRequests(index - 1).ObjectName
        RequestObjectName = MainThreadRequest.ObjectName
    End Function

    <ApplicationVisible()>
    Public Sub ClearRequests()
        _infoRequests.OpenRequests.Clear()
    End Sub

    ''' <param name="index">1-OpenRequests.Count() gets an entry from the collection of open requests</param>
    <ApplicationVisible()>
    Public Function RequestDescription(ByVal index As Integer) As String
        RequestDescription = _infoRequests.OpenRequests(index - 1).ProgressbarString()
    End Function

    ''' <returns>The CAL code in the active editor control to the Navision Client (to avoid updating the client for modifications more than once)</returns>
    <ApplicationVisible()>
    Public Function ActiveCode() As String
        ActiveCode = _dockSite.ActiveCode()
    End Function

    ''' <returns>The active linenumber in the active control</returns>
    <ApplicationVisible()>
    Public Function ActiveLineNo() As Integer
        ActiveLineNo = _dockSite.ActiveLineNo
    End Function

    <ApplicationVisible()>
    Public Function DocumentTitle(ByVal documentNo As Integer) As String
        DocumentTitle = Replace(_dockSite.TabControl.DocumentGroup(documentNo - 1).TabItem.Header.ToString(), ChrW(17) & "KGK" & ChrW(21), ChrW(17) & "KGK")
    End Function

    <ApplicationVisible()>
    Public Function Code(ByVal documentNo As Integer) As String
        Code = _dockSite.TabControl.DocumentGroup(documentNo - 1).TabItem.ActiveEditorControl.Code
    End Function

    <ApplicationVisible()>
    Public Property ActiveModified() As Boolean
        Get
            ActiveModified = _dockSite.ActiveCALEditor.DocumentModified
        End Get
        Set
            _dockSite.ActiveCALEditor.DocumentModified = Value
        End Set
    End Property

    ''' <summary>
    ''' ActiveDocumentNo starts of = 1 to be the same as in NAV
    ''' </summary>
    ''' <value>Set focus to a certain tabItem</value>
    <ApplicationVisible()>
    Public Property ActiveDocumentNo() As Integer
        Get
            ActiveDocumentNo = _dockSite.TabControl.ActiveIndex() + 1
        End Get
        Set
            _dockSite.SwitchToTab(Value - 1)
        End Set
    End Property

    ''' <value>Set the modification flag for the tabItem. If the flag is not set, the tabItem no regards is closed without marking as saved</value>
    <ApplicationVisible()>
    Default Public Property Modified(ByVal documentNo As Integer) As Boolean
        Get
            Modified = _dockSite.TabControl.DocumentGroup(documentNo - 1).TabItem.Modified
        End Get
        Set
            _dockSite.TabControl.DocumentGroup(documentNo - 1).TabItem.Modified = Value
        End Set
    End Property

    ''' <summary>
    ''' Not used by Nav. Used in debug situations
    ''' </summary>
    <ApplicationVisible()>
    Public Sub Undo()
        _dockSite.ActiveCALEditor.Undo()
    End Sub

    <ApplicationVisible()>
    Public Function CanClose() As Boolean
        CanClose = _dockSite.CanClose(SaveDocuments)
    End Function

    <ApplicationVisible()>
    Public Sub ClearToolWindow(ByVal objectType As Integer, ByVal objectNo As Integer)
        _dockSite.ClearToolWindow(objectType, objectNo)
    End Sub

    <ApplicationVisible()>
    Public Sub AddCheckGuidelinesComment(ByVal objectType As Integer, ByVal objectNo As Integer, ByVal objectName As String, ByVal displayLine As Integer, ByVal displayCharacter As Integer, ByVal comment As String, ByVal type As String, ByVal commentNo As Integer, ByVal known As Boolean, ByVal critical As Boolean)
        _dockSite.AddCheckGuidelinesComment(objectType, objectNo, objectName, displayLine, displayCharacter, comment, type, commentNo, known, critical)
    End Sub

    ''' <param name="whereUsedEntryNo">WhereUsed Id</param>
    ''' <param name="description">Description for the other root objectStrings</param>
    <ApplicationVisible()>
    Public Sub AddWhereUsedWindow(ByVal whereUsedEntryNo As Integer, ByVal description As String)
        _dockSite.AddWhereUsedWindow(whereUsedEntryNo, description)
    End Sub

    <ApplicationVisible()>
    Public Sub AddWhereUsedEntry(ByVal whereUsedEntryNo As Integer, ByVal objectType As Integer, ByVal objectNo As Integer, ByVal objectName As String, ByVal displayLine As Integer, ByVal displayCharacter As Integer, ByVal comment As String, ByVal type As String, ByVal name2 As String, ByVal temporary As Boolean, ByVal filled As Boolean, ByVal validated As Boolean)
        _dockSite.AddWhereUsedEntry(whereUsedEntryNo, objectType, objectNo, objectName, displayLine, displayCharacter, comment, type, name2, temporary, filled, validated)
    End Sub

    ''' <param name="documentNo">TabItem/Document No</param>
    <ApplicationVisible()>
    Public Sub AddSearchEntry(ByVal documentNo As Integer, ByVal displayLine As Integer, ByVal displayCharacter As Integer)
        _dockSite.AddSearchEntry(documentNo - 1, displayLine, displayCharacter)
    End Sub

    <ApplicationVisible()>
    Public Sub AddBreakpoint(ByVal objectType As Integer, ByVal objectNo As Integer, ByVal displayLine As Integer)
        _dockSite.AddBreakpoint(objectType, objectNo, displayLine)
    End Sub

    <ApplicationVisible()>
    Public Sub RemoveBreakpoints(ByVal objectType As Integer, ByVal objectNo As Integer)
        _dockSite.RemoveBreakpoints(objectType, objectNo)
    End Sub

    <ApplicationVisible()>
    Public Sub RemoveAllBreakpoints()
        _dockSite.RemoveAllBreakpoints()
    End Sub

    <ApplicationVisible()>
    Public Sub GotoPosition(ByVal displayLine As Integer, ByVal displayCharacter As Integer)
        _dockSite.GoToPosition(displayLine - 1, displayCharacter - 1)
    End Sub


    <ApplicationVisible()>
    Public Property UIDOffset() As Integer
        Get
            UIDOffset = Parsing.Settings.UIDOffset
        End Get
        Set
            Parsing.Settings.UIDOffset = Value
        End Set
    End Property

    ''' <summary>
    ''' Triggers parsing for the addin
    ''' </summary>
    <ApplicationVisible()>
    Public Property DocumentTriggerTag() As String
        Get
            DocumentTriggerTag = CALDockSite.DocumentTriggerTag
        End Get
        Set
            CALDockSite.DocumentTriggerTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Triggers modification marking for the addin
    ''' </summary>
    <ApplicationVisible()>
    Public Property ModificationTag() As String
        Get
            ModificationTag = CALDockSite.ModificationTag
        End Get
        Set
            CALDockSite.ModificationTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts the modification section
    ''' </summary>
    <ApplicationVisible()>
    Public Property ModificationStartTag() As String
        Get
            ModificationStartTag = CALDockSite.ModificationStartTag
        End Get
        Set
            CALDockSite.ModificationStartTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Ends the modification section
    ''' </summary>
    <ApplicationVisible()>
    Public Property ModificationEndTag() As String
        Get
            ModificationEndTag = CALDockSite.ModificationEndTag
        End Get
        Set
            CALDockSite.ModificationEndTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Folder with snippet files
    ''' </summary>
    <ApplicationVisible()>
    Public Property SnippetFolder() As String
        Get
            SnippetFolder = CALDockSite.SnippetFolder
        End Get
        Set
            CALDockSite.SnippetFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' File with specifications
    ''' </summary>
    <ApplicationVisible()>
    Public Property SpecificationFile() As String
        Get
            SpecificationFile = CALDockSite.SpecificationFile
        End Get
        Set
            CALDockSite.SpecificationFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the initial code for a new document
    ''' </summary>
    <ApplicationVisible()>
    Public Sub SetNewCode(ByVal newCode As String)
        _dockSite.SetNewCode(newCode)
    End Sub

    ''' <summary>
    ''' Modifies the CODE, both for a new Page and in an exinsting one
    ''' </summary>
    <ApplicationVisible()>
    Public Sub ModifyCode(ByVal newCode As String)
        _dockSite.ModifyCode(newCode)
    End Sub

    <ApplicationVisible()>
    Public Sub AddLanguage(ByVal languageId As Integer)
        _dockSite.AddLanguage(languageId)
    End Sub

    Private Sub EditDocumentHandler(ByVal sender As Object, ByVal e As EditDocumentEventArgs)
        EditDocumentEventArgs = e
        RaiseControlAddInEvent(AddInEventType.EditDocument, "")
    End Sub

    ''' <summary>
    ''' The page saves document e.DocumentNo and answers through DocumentSaved
    ''' </summary>
    Private Sub SaveDocumentHandler(ByVal sender As Object, ByVal e As SaveDocumentEventArgs)
        SaveDocumentEventArgs = e
        RaiseControlAddInEvent(AddInEventType.SaveDocument, CStr(e.DocumentNo))
    End Sub

    ''' <summary>
    ''' Handles the InfoRequests from the addin threads. The main thread should not wait for these results
    ''' </summary>
    Public Sub ProcessInfoRequestsHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ResetClearCacheTimer()
            If Not _processingRequests Then
                _processingRequests = True
                ' Cleared however the event ends, so later requests are still processed.
                Try
                    RaiseControlAddInEvent(AddInEventType.ProcessInfoRequests, "")
                Finally
                    _processingRequests = False
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When the focus is changed to another Page
    ''' </summary>
    Private Sub FocusChanges(ByVal sender As Object, ByVal e As EventArgs)
        RaiseControlAddInEvent(AddInEventType.DocumentLoaded, "")
    End Sub

    ''' <summary>
    ''' Escape key was pressed and that bubbled up from the ObjectDesigner up to the Addin and to the main thread
    ''' </summary>
    Private Sub EscapePressed(ByVal sender As Object, ByVal e As EscapePressedEventArg)
        If e.DockSiteId <> _dockSite.Id Then Exit Sub
        RaiseControlAddInEvent(AddInEventType.Close, "")
    End Sub

    ''' <summary>
    ''' The editor's state changed: active document modified, any modified, bookmarks present,
    ''' editable, each 1 or 0 ("1-1-0-1")
    ''' </summary>
    Private Sub UpdateControls(ByVal sender As Object, ByVal e As UpdateControlsEventArgs)
        If e.DockSiteId <> _dockSite.Id Then Exit Sub
        RaiseControlAddInEvent(AddInEventType.UpdateControls, String.Format("{0}-{1}-{2}-{3}", IIf(e.ActiveModified, 1, 0), IIf(e.AnyModified, 1, 0), IIf(e.BookmarksPresent, 1, 0), IIf(e.DocumentEditable, 1, 0)))
    End Sub


    ''' <summary>
    ''' Public so that clearing of the cache can be triggered by the main thread
    ''' </summary>
    <ApplicationVisible()>
    Public Sub ClearCache()
        _infoRequests.SavedInfo.Clear()
        _infoRequests.OpenRequests.Clear()
        _dockSite.FormClosing()
    End Sub

    ''' <summary>
    ''' Goto next bookmark from the EditorControl
    ''' </summary>
    <ApplicationVisible()>
    Public Sub NextBookmark()
        _dockSite.ActiveCALEditor.GoToNextBookMark()
    End Sub

    ''' <summary>
    ''' Goto previous bookmark from the active EditorControl
    ''' </summary>
    <ApplicationVisible()>
    Public Sub PreviousBookmark()
        _dockSite.ActiveCALEditor.GoToPreviousBookMark()
    End Sub

    ''' <summary>
    ''' Start printing procedure
    ''' </summary>
    <ApplicationVisible()>
    Public Sub Print()
        _dockSite.ActiveCALEditor.Print()
    End Sub

    ''' <summary>
    ''' OpenProgressbar
    ''' </summary>
    <ApplicationVisible()>
    Public Sub OpenProgressbar(ByVal title As String)
        CALDockSite.OpenProgressbar(title)
    End Sub

    ''' <summary>
    ''' Updates the progressbar
    ''' </summary>
    <ApplicationVisible()>
    Public Sub UpdateProgressbar(ByVal statusText As String, ByVal percentage As Integer)
        CALDockSite.UpdateProgressbar(statusText, percentage)
    End Sub

    ''' <summary>
    ''' Closes the progressbar
    ''' </summary>
    <ApplicationVisible()>
    Public Sub CloseProgressbar()
        CALDockSite.CloseProgressbar()
    End Sub

    <ApplicationVisible()>
    Public Property ManualFileName() As String
        Get
            ManualFileName = CALDockSite.ManualFromCALFile
        End Get
        Set
            CALDockSite.ManualFromCALFile = Value
        End Set
    End Property

    <ApplicationVisible()>
    Public Property WindowsSettings() As String
        Get
            WindowsSettings = CALDockSite.WindowsSettingsText
        End Get
        Set
            CALDockSite.WindowsSettingsText = Value
        End Set
    End Property

    <ApplicationVisible()>
    Public Sub OnAfterGetRecord()
        CALDockSite.CloseProgressbar()
        _dockSite.Cursor = Nothing
        _dockSite.ActiveCALEditor.Cursor = Nothing
    End Sub

    <ApplicationVisible()>
    Public Sub WaitCursor()
        _dockSite.Cursor = System.Windows.Input.Cursors.Wait
        _dockSite.ActiveCALEditor.Cursor = System.Windows.Input.Cursors.Wait
    End Sub

    <ApplicationVisible()>
    Public Sub DefaultCursor()
        _dockSite.Cursor = Nothing
        _dockSite.ActiveCALEditor.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' When a breakpoint is changed
    ''' </summary>
    Private Sub ToggleBreakpoint(ByVal sender As Object, ByVal e As ToggleBreakpointEventArgs)
        If e.Add Then
            RaiseControlAddInEvent(AddInEventType.ToggleBreakpoint, String.Format("", e.DisplayLineNo))
        Else
            RaiseControlAddInEvent(AddInEventType.ToggleBreakpoint, String.Format("", e.DisplayLineNo))
        End If
    End Sub

    ''' <summary>
    ''' Information requested from a new thread. The thread gets the infoRequestNo back with a synchronous call and will be holding until an event back is received (the answer is saved in _infoRequests and ReadWriteLocks are used for the thread to start up again)
    ''' </summary>
    ''' <param name="e">The controls return an infoRequestID back to the caller, for the calling thread to be held on a readWritelock</param>
    Public Sub ProcessInfoRequest(ByVal e As InfoRequestEventArgs, ByVal infoRequest As InfoRequest)
        If Not _infoRequests.GetInfo(infoRequest) Then ' first time request
            If e.MainThread Then
                ProcessMainThreadRequest(infoRequest)
                e.Info = MainThreadRequest.Info
            Else
                _infoRequests.AddRequest(infoRequest)
                e.DelayedAnswer = True
            End If
        Else
            e.Info = _infoRequests.ExistingInfo
        End If
    End Sub

    ''' <summary>
    ''' Raises the control addin event. Identifying as a call from the main thread
    ''' </summary>
    ''' <remarks>Only one request is processed at a time. that is why a mainThreadRequest is needed</remarks>
    Public Sub ProcessMainThreadRequest(ByVal infoRequest As InfoRequest)
        MainThreadRequest = infoRequest
        RaiseControlAddInEvent(AddInEventType.ProcessInfoRequest, "")
    End Sub

    ''' <summary>
    ''' Updates the identity of the activeLine
    ''' </summary>
    <ApplicationVisible()>
    Public Sub GetIdentity(ByRef objectType As Integer, ByRef objectNo As Integer, ByRef type As Integer, ByRef id As Integer, ByRef parentType As Integer, ByRef parentId As Integer)
        Dim variable As EntityVariable
        Dim setIDForSymbol As Boolean
        Dim setParent As Boolean
        Dim currIdentity As Identity
        Dim procedure As Procedure
        type = -1

        currIdentity = _dockSite.ActiveLineIdentity

        If currIdentity Is Nothing Then
            Beep()
            Exit Sub
        End If

        If currIdentity.Entity Is Nothing Then
            Beep()
            Exit Sub
        End If

        objectType = currIdentity.Entity.ObjectType
        objectNo = currIdentity.Entity.ObjectNo

        Select Case currIdentity.Entity.EntityType
            Case EntityType.[Object]
                type = 0
            Case EntityType.Field
                type = 5
                id = currIdentity.Entity.ID
            Case EntityType.GlobalVariable
                type = 7
                setIDForSymbol = True
            Case EntityType.LocalVariable
                type = 8
                setIDForSymbol = True
                setParent = True
            Case EntityType.Parameter
                type = 9
                setIDForSymbol = True
                setParent = True
            Case EntityType.GlobalProcedure, EntityType.LocalProcedure
                type = 10
                setParent = True
                id = -1
            Case EntityType.SystemFunction
                If currIdentity.Instance IsNot Nothing Then
                    objectType = currIdentity.Instance.Entity.ReturnValue.ValueType
                    objectNo = currIdentity.Instance.Entity.ReturnValue.ObjectNo
                End If
                Select Case currIdentity.Entity.Name
                    Case "vqlzmk", "mjq", ""
                        type = 1
                        id = 1
                    Case "rp{vyf", ""
                        type = 1
                        id = 2
                    Case "{zszkz", ""
                        type = 1
                        id = 3
                    Case ""
                        type = 1
                        id = 4
                    Case "xzk"
                        type = 1
                        id = 5
                    Case "yvq{", "yvq{yvmlk", "yvq{s~lk", "yvq{lzk", "vlzrokf", "qzgk"
                        type = 1
                        id = 6
                    Case "km~qlyzmyvzs{l"
                        type = 1
                        id = 7
                    Case "vqvk"
                        type = 1
                        id = 7
                End Select
        End Select

        If setParent Then
            procedure = _dockSite.ActiveProcedure
            If procedure Is Nothing Then
                type = -1
                Exit Sub
            End If

            If procedure.ParentProperty IsNot Nothing Then
                Select Case Parsing.CALObject.Properties.PropertyType.GetById(procedure.ParentProperty.PropertyId).Name
                    Case "pQvQLZMK"
                        parentType = 1
                        parentId = 1
                    Case "pQrP[VYF"
                        parentType = 1
                        parentId = 2
                    Case "pQ{ZSZKZ"
                        parentType = 1
                        parentId = 3
                    Case "pQmZQ^RZ"
                        parentType = 1
                        parentId = 4
                End Select
            ElseIf procedure.Local Then
                parentType = 5
                parentId = procedure.ID
            Else
                parentType = 6
                parentId = procedure.ID
            End If
        End If

        If setIDForSymbol Then
            variable = DirectCast(currIdentity.Entity, EntityVariable)
            id = variable.Variable.Id
        End If

        If type = -1 Then Beep()
    End Sub

    <ApplicationVisible()>
    Public Property ObjectCache() As Integer
        Get
            ObjectCache = Parsing.Settings.ObjectCache
        End Get
        Set
            Parsing.Settings.ObjectCache = Value
        End Set
    End Property

    <ApplicationVisible()>
    Public Property ErrorHandling() As Boolean
        Get
            ErrorHandling = Parsing.Settings.ErrorHandling
        End Get
        Set
            Parsing.Settings.ErrorHandling = Value
        End Set
    End Property

    Private Sub ClearCache(ByVal sender As Object, ByVal e As EventArgs)
        RaiseControlAddInEvent(AddInEventType.AddinReady, "")
        TabItem.ActiveCode = "q~i" & ChrW(31) & "|SVZQK"
    End Sub

    Private Sub OnLoadCompleted(ByVal sender As Object, ByVal e As EventArgs)
        ResetClearCacheTimer()
    End Sub

    ''' <summary>
    ''' Resets the timer for clearing the cache
    ''' </summary>
    Public Sub ResetClearCacheTimer()
        ClearCacheTimer.Stop()
        ClearCacheTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer and clears the cached requests
    ''' </summary>
    Private Sub ClearCacheFromTimer(ByVal sender As Object, ByVal e As EventArgs)
        ClearCacheTimer.Stop()
        _infoRequests.SavedInfo.Clear()
        _infoRequests.OpenRequests.Clear()
        GC.Collect()
    End Sub

    Private Sub BubbleKeyStroke(ByVal sender As Object, ByVal e As BubbleKeyStrokeEventArgs)
        RaiseControlAddInEvent(AddInEventType.BubbleKeyStroke, e.ToString())
    End Sub

End Class
