Namespace Compiler
  Partial Public NotInheritable Class CompileUnit

#Region "   Build Procedure"
    ''' <summary>
    ''' Prepares the procedure scope before the procedure is tokenized: in an object with a table,
    ''' the record of that table is a local under the key MZ\ unless the procedure declares one.
    ''' </summary>
    Private Sub AddTableRecordLocal()
      Dim tableNo As Integer = ActiveParseObject.TableNo
      Dim key As String = StaticInitializer.awo("MZ\")
      If tableNo = 0 OrElse Locals.KeyedInstances.ContainsKey(key) Then Return
      Dim record As New BasicEntity With {.Name = key, .TableNo = tableNo, .EntityType = References.Entities.EntityType.LocalVariable, .ReturnValue = New CALObject.Value(CALObject.ObjectType.Table, tableNo)}
      Locals.KeyedInstances.Add(key, New Identification.Instance With {.Name = key, .Entity = record})
    End Sub
#End Region

    ''' <summary>
    ''' Holds the tokens for IdentityEnumerator, so they are set before its field initializers run.
    ''' </summary>
    Private MustInherit Class IdentitySource

      Private ReadOnly mTokens As IEnumerable(Of Tokens.IToken)

      Protected Sub New(tokens2 As IEnumerable(Of Tokens.IToken))
        mTokens = tokens2
      End Sub

      Protected ReadOnly Property Tokens As IEnumerable(Of Tokens.IToken)
        Get
          Return mTokens
        End Get
      End Property

    End Class

    ''' <summary>
    ''' Enumerates the identities of a sequence of tokens.
    ''' </summary>
    Partial Private NotInheritable Class IdentityEnumerator
      Inherits IdentitySource

      Public Sub New(tokens2 As IEnumerable(Of Tokens.IToken))
        MyBase.New(tokens2)
      End Sub

      Public ReadOnly Property Current As Identification.Identity Implements IEnumerator(Of Identification.Identity).Current
        Get
          Return _tokens.Current.Identity
        End Get
      End Property

      Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
        Get
          Return Current
        End Get
      End Property

      Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If Not _tokens.MoveNext Then Return False
        _current += 1
        Return True
      End Function

      Public Sub Reset() Implements IEnumerator.Reset
        _tokens.Reset()
        _current = -1
      End Sub

      Public Sub Dispose() Implements IDisposable.Dispose
        _tokens.Dispose()
      End Sub

      Public Function GetEnumerator() As IEnumerator(Of Identification.Identity) Implements IEnumerable(Of Identification.Identity).GetEnumerator
        Return Me
      End Function

      Private Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me
      End Function

    End Class

  End Class
End Namespace
