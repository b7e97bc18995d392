' Event data carrying the Identity whose references should be found.
Imports RalvaRel.Navgate.Parsing.Identification


Namespace Events
    Public Class OpenFindReferencesEventArgs
        Inherits EventArgs
        Public Property Identity As Identity
    End Class
End Namespace
