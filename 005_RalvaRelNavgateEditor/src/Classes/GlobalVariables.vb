' Shared application state lives here so any part of the editor reaches it without passing
' references: the back and forward history commands, the main dock site, search options, window
' settings and zoom level. The CAL language object is built on the first read of CALLanguage and
' reused after that.
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Editor.Commands

Namespace Classes
    Public NotInheritable Class GlobalVariables

#Region "Variables"

        Friend Shared Property CommandGoBack As CommandGoBack = New CommandGoBack
        Friend Shared Property CommandGoForward As CommandGoForward = New CommandGoForward
        Public Shared CALDockSite As CALDockSite

#End Region

#Region "Properties"

        Public Shared ReadOnly Property CALLanguage As CAL
            Get
                If IsNothing(_calLanguage) Then
                    _calLanguage = New CAL
                End If
                Return _calLanguage
            End Get
        End Property

        Public Shared Event RefreshErrors(sender As Object, e As EventArgs)

        Public Shared Property EditorSearchOptions As New ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation.EditorSearchOptions

        Friend Shared UserWindowsSettings As New WindowsSettings

        Friend Shared Property ProgressbarAllowed As Boolean

        ''' <summary>
        ''' Starts at 1; WindowsSettings saves it and restores it under the ZoomLevel key.
        ''' </summary>
        Public Shared ZoomLevel As Double = 1

#End Region

#Region "Variables"

        Private Shared _calLanguage As CAL

#End Region

    End Class

End Namespace
