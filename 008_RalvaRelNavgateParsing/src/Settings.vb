' Defines a table node with named field entries and global settings shared across the process. A
' TableNode owns a list of FieldEntry values and builds a Members lookup from them. Settings
' exposes shared defaults that any code can read or replace. Every assignment to SpecificationFile
' calls Specifications.Initialize again, so when it is set decides when specification data is
' loaded.
Partial Friend NotInheritable Class TableNode
    Public Property Name As String
    Public Property Fields As New System.Collections.ObjectModel.Collection(Of FieldEntry)

    Public Function Members() As RalvaRel.Navgate.Parsing.References.Members
        Dim result As New RalvaRel.Navgate.Parsing.References.Members
        For Each p In Fields
            ' Each field is keyed by its name converted with MemberNames.KeyForm, and its entity
            ' is built with this table's TableNo.
            result.AddEntity(MemberNames.Transform(p.Name, MemberNames.KeyForm), p.ToEntity(TableNo))
        Next
        ' The table's own entity is added under the fixed key "XZK" after all the field entries.
        result.AddEntity("XZK", ToEntity())
        Return result
    End Function
End Class

Friend NotInheritable Class FieldEntry
    Public Property Name As String
    Public Property Value As RalvaRel.Navgate.Parsing.CALObject.Value

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class

Friend NotInheritable Class NodeCache
    Private Shared Nodes As New System.Collections.Generic.Dictionary(Of Int32, TableNode)
    Private Shared Indexes As New System.Collections.Generic.Dictionary(Of String, Int32)

End Class

Public NotInheritable Class Settings
    Public Shared Property ErrorHandling As Boolean = True
    Public Shared Property Parsing As Boolean = True
    Public Shared Property UIDOffset As Int32 = 0
    Public Shared Property ApplicationDescription As String = "Application Object Architecture"


#Region "Modification"
    Public Shared Property DocumentTriggerTag As String = "<Snippet>"
    Public Shared Property ModificationTag As String = "<#LK#^#KxPNn?KnvKt#OP#>"
    Public Shared Property ModificationStartTag As String = "<#LK#^#KxPNn?Kn~r\r\nKt#OP#>"
    Public Shared Property ModificationEndTag As String = "<#p~Kn~r\r\nKt#OP#>"
#End Region

#Region "Dictionary"
    Public Shared Property LanguagesIds As New Collections.ObjectModel.Collection(Of Int32)
    ''' <summary>
    ''' This value is captured when Settings is first used, so it is the ID of whichever thread
    ''' touches Settings first.
    ''' </summary>
    Public Shared Property MainThreadId As Int32 = System.Threading.Thread.CurrentThread.ManagedThreadId
#End Region

    Public Shared Property SnippetFolder As String
    Public Shared Property ObjectCache As Int32 = 512
    Public Shared Property SpecificationFile As String
        Set(value As String)
            ' The backing field is set before Initialize runs, so anything that reads
            ' SpecificationFile during Initialize gets the new path.
            _SpecificationFile = value
            Specifications.Initialize()
        End Set
        Get
            Return _SpecificationFile
        End Get
    End Property
    Private Shared _SpecificationFile As String
    Public Shared Property ManualFileName As String
    Public Shared Property ParentObject As String
    Public Shared Property VersionNo As Double
End Class
