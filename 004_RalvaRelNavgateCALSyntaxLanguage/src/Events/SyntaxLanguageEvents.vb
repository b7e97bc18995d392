Namespace Events
''' <summary>
''' Events that can be fired from within the Actipro Syntax Editor and the Framework.
''' </summary>
Public NotInheritable Class SyntaxLanguageEvents

    Public Delegate Sub ToggleBreakpointEventHandler(sender As Object, e As ToggleBreakpointEventArgs)

    ''' <summary>
    ''' Used to toggle a breakpoint. 
    ''' </summary>
    ''' <remarks>
    ''' If there is a breakpoint on the line specified then it will be removed, if not then it will be added. 
    ''' </remarks>
    Public Shared Event ToggleBreakpoint As ToggleBreakpointEventHandler

    ''' <summary>
    ''' Trigger the ToggleBreakpoint event.
    ''' </summary>
    Public Shared Sub TriggerToggleBreakpoint(sender As Object, e As ToggleBreakpointEventArgs)
        RaiseEvent ToggleBreakpoint(sender, e)
    End Sub

End Class


''' <summary>
''' Arguments for the ToggleBreakpoint Event.
''' </summary>
Public NotInheritable Class ToggleBreakpointEventArgs
    Inherits EventArgs

    Private LineNumber As Integer
    Private AddB As Boolean

    Public Property LineNo() As Integer
        Get
            Return LineNumber
        End Get
        Set(ByVal value As Integer)
            LineNumber = value
        End Set
    End Property

    ''' <summary>
    ''' If true a breakpoint will be added if one is not already there.
    ''' </summary>
    Public Property Add() As Boolean
        Get
           Return AddB
        End Get
        Set(ByVal value As Boolean)
            AddB = value
        End Set
    End Property
    ''' <summary>
    ''' Line Number for breakpoint. 
    ''' </summary>
    Public Property DisplayLineNo() As Integer
        Get
            Return LineNo + 1
        End Get
        Set(ByVal value As Integer)
            LineNo = value - 1
        End Set
    End Property

End Class
End Namespace
