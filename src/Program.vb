''' <summary>
''' Start of the program: the trace listener, the splash window and the main window.
''' </summary>
Friend Module Program

    <STAThread()>
    Friend Sub Main()
        InstallTraceListener()
        Application.EnableVisualStyles()
        My.Forms.SplashWnd.Show()
        ProcessEvents()
        Application.Run(My.Forms.MainWnd)
    End Sub

    ''' <summary>
    ''' Replaces the default listener, which would show a dialog for a failed assertion.
    ''' </summary>
    Friend Sub InstallTraceListener()
        Trace.Listeners.Clear()
        Trace.Listeners.Add(New RaidTraceListener)
    End Sub

    ''' <summary>
    ''' Writes Trace output to the log and turns every failed Trace.Assert into a RaidException.
    ''' </summary>
    Friend NotInheritable Class RaidTraceListener
        Inherits TraceListener

        Public Overrides Sub Write(ByVal message As String)
            Log.Write("{0}", message)
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            Log.Write("{0}", message)
        End Sub

        Public Overrides Sub Fail(ByVal message As String, ByVal detailMessage As String)
            Log.Write("Assertion failed: {0} {1}", message, detailMessage)
            Throw New RaidException(message)
        End Sub
    End Class

End Module

Friend Class RaidException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
