' Declares shared events for a scan starting, stopping, finding a client and reporting progress.
' It also holds the client executable name, the Program Files path and one BackgroundWorker shared
' by the whole class.
Imports System.ComponentModel

Friend NotInheritable Class ClientScanner

    Public Shared Event ScanningStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event ScanningStopped(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event ClientFound(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event ProgressbarChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

    Friend Const Executable As String = "Microsoft.Dynamics.Nav.Client.exe"
    ''' <summary>
    ''' Resolved once when the class is first used, for the current process's bitness.
    ''' </summary>
    Private Shared ReadOnly NavClientPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
    Private Shared WithEvents worker As BackgroundWorker = New BackgroundWorker()

End Class
