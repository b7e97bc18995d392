' Holds the starting state of the nested identity enumerator, which walks tokens and yields
' identities.
Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.Compiler.Tokens


Namespace Compiler
  Partial Public NotInheritable Class CompileUnit

    Partial Private NotInheritable Class IdentityEnumerator
      Implements IDisposable, IEnumerator, IEnumerator(Of Identification.Identity), IEnumerable, IEnumerable(Of Identification.Identity)

      ''' <summary>
      ''' A position of -1 places the enumerator before the first item.
      ''' </summary>
      Private _current As Integer = -1
      ''' <summary>
      ''' As a field initializer, it takes the enumerator over Tokens when the instance is built.
      ''' </summary>
      Private ReadOnly _tokens As IEnumerator(Of IToken) = Tokens.GetEnumerator

    End Class

  End Class

End Namespace
