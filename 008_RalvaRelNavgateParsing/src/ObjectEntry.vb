' Holds the record kept for one object, identified by an object type and number that are fixed at
' construction. GetPublicMembers and GetKeys return whatever member and key collections the entry
' holds at the moment they are called.
Imports RalvaRel.Navgate.Parsing.CALObject
Imports System.Collections.Concurrent

Friend NotInheritable Class ObjectEntry
    Private ReadOnly _objectType As Integer
    Private ReadOnly _objectNo As Integer
    Private _objectName As String
    Private _entity As ObjectEntity
    Private _publicMembers As RalvaRel.Navgate.Parsing.References.Members
    Private _keys As RalvaRel.Navgate.Parsing.References.KeyCollection
    Private _isLoaded As Boolean
    Private _isEmpty As Boolean
    Private _number As Integer
    Private _caption As RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyCaption
    Private _nameRequested As Boolean
    Private _flag4 As Boolean
    ''' <summary>
    ''' Only the type and number are set here. Every other field keeps its default (Nothing, False
    ''' or 0) until something assigns it.
    ''' </summary>
    Public Sub New(objectType2 As Integer, objectNo2 As Integer)

        Me._objectType = objectType2
        Me._objectNo = objectNo2


    End Sub


    ''' <summary>
    ''' Returns Nothing while _publicMembers is unassigned.
    ''' </summary>
    Public Function GetPublicMembers() As RalvaRel.Navgate.Parsing.References.Members

        Return Me._publicMembers

    End Function

    Public Function GetKeys() As RalvaRel.Navgate.Parsing.References.KeyCollection

        Return Me._keys

    End Function


End Class
