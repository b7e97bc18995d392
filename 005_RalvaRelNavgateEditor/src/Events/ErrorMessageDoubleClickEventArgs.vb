' Event data carrying the CALParseError behind a double-clicked error message.
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro

Namespace Events
    Public Class ErrorMessageDoubleClickEventArgs
        Inherits EventArgs
        Public Property ErrorMessage As CALParseError
    End Class
End Namespace
