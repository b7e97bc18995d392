' Content control whose contents skip inherited values and resources, going straight to the theme.
Imports System.Windows

Public NotInheritable Class NoInheritanceContentControl
    Inherits System.Windows.Controls.ContentControl

    Public Sub New()

        Me.InheritanceBehavior = InheritanceBehavior.SkipToThemeNow

    End Sub

End Class
