Imports System.Windows.Forms
Imports RalvaRel.Navgate.NavAddin90

''' <summary>
''' Does the NAV client's part for the add-in and no more: creates NavAddin, shows its control in a
''' form, prints each ControlAddIn event (index, data), answers the parser's info requests with the
''' object texts of a folder, and calls the add-in's members as the page's C/AL code would.
''' Usage: NavHost folder file... (opens each file; the folder's *.txt files answer the requests).
''' </summary>
Module Program

    ''' <summary>   One object of the folder: type id, number, name and its text.   </summary>
    Private Class FolderObject
        Public Property ObjectType As Integer
        Public Property ObjectNo As Integer
        Public Property Name As String
        Public Property Text As String
    End Class

    Private _addin As NavAddin
    Private _form As Form
    Private ReadOnly _objects As New List(Of FolderObject)

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: NavHost folder file...")
            Return 2
        End If
        Run(args(0), args.Skip(1))
        Return 0
    End Function

    ''' <summary>
    ''' Under Mono this stops at once: NavAddin holds a WPF dock site, and Mono has no WPF.
    ''' </summary>
    Private Sub Run(folder As String, files As IEnumerable(Of String))
        _addin = New NavAddin()
        AddHandler _addin.ControlAddIn, AddressOf ControlAddIn
        _addin.SpecificationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Specification.xml")
        _addin.SaveDocuments = True
        For Each file As String In IO.Directory.GetFiles(folder, "*.txt")
            _objects.Add(ReadObject(IO.File.ReadAllText(file, Text.Encoding.Default)))
        Next

        _form = New Form()
        _form.Text = "NavHost"
        _form.Width = 1200
        _form.Height = 800
        _form.Controls.Add(_addin.Control)
        AddHandler _form.Shown, Sub()
                                    ' The client hands over CRLF text; the sample files have LF line ends.
                                    For Each file As String In files
                                        _addin.AddObject(IO.File.ReadAllText(file, Text.Encoding.Default).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
                                    Next
                                    Console.WriteLine("{0} documents, active: {1}", _addin.NoOfDocuments(), _addin.DocumentTitle(_addin.ActiveDocumentNo))
                                End Sub
        AddHandler _form.FormClosing, Sub(sender, e)
                                          e.Cancel = Not _addin.CanClose()
                                          If Not e.Cancel Then _addin.ClearCache()
                                      End Sub
        Application.Run(_form)
    End Sub

    ''' <summary>
    ''' The header line "OBJECT type no name" gives the type (through the specification's object
    ''' types), the number and the name.
    ''' </summary>
    Private Function ReadObject(text As String) As FolderObject
        Dim words As String() = text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)(0).Split(" "c)
        Dim folderObject As New FolderObject()
        folderObject.ObjectType = RalvaRel.Navgate.Parsing.CALObject.ObjectType.GetByKey(words(1)).Id
        folderObject.ObjectNo = CInt(words(2))
        folderObject.Name = String.Join(" ", words.Skip(3))
        folderObject.Text = text
        Return folderObject
    End Function

    Private Sub ControlAddIn(index As Integer, data As String)
        Console.WriteLine("ControlAddIn {0} {1}", index, data)
        Select Case index
            Case 3
                Answer(0)
            Case 4
                For requestNo As Integer = 1 To _addin.NoOfRequests()
                    Answer(requestNo)
                Next
                _addin.ClearRequests()
            Case 6
                _addin.EditDocument = True
            Case 7
                _addin.DocumentSaved = True
            Case 10
                _form.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Request 0 is the one the parser waits for; 1 to NoOfRequests are the queued ones.
    ''' 1: number of a name, 2: name of a number, 3: text of a number, 4: number of a typed-in name.
    ''' </summary>
    Private Sub Answer(requestNo As Integer)
        Dim objectType As Integer = _addin.RequestObjectType(requestNo)
        Dim requestType As Integer = _addin.RequestType(requestNo)
        Dim found As FolderObject
        If requestType = 1 OrElse requestType = 4 Then
            found = _objects.FirstOrDefault(Function(o) o.ObjectType = objectType AndAlso String.Equals(o.Name, _addin.RequestObjectName(requestNo), StringComparison.OrdinalIgnoreCase))
        Else
            found = _objects.FirstOrDefault(Function(o) o.ObjectType = objectType AndAlso o.ObjectNo = _addin.RequestObjectNo(requestNo))
        End If
        Select Case requestType
            Case 1, 4
                _addin.SaveObjectNo(requestNo, If(found Is Nothing, 0, found.ObjectNo))
            Case 2
                _addin.SaveObjectName(requestNo, If(found Is Nothing, "", found.Name))
            Case 3
                _addin.SaveCALCode(requestNo, If(found Is Nothing, "", found.Text))
        End Select
    End Sub

End Module
