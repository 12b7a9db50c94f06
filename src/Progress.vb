''' <summary>
''' The figures the progress page shows. All are fractions 0..1, except Confidence, which is a
''' percentage.
''' </summary>
Friend NotInheritable Class AnalysisProgress
    Friend TotalProgress As Double
    Friend Confidence As Double
    Friend CalculatedSectors As Double
    Friend EvaluatedPairs As Double
    Friend ParityCalculations As Double
    Friend CalculatedDataSector As Double
    ''' <summary>
    ''' Rounds of the analysis run so far.
    ''' </summary>
    Friend RoundCounter As Long
End Class

Friend Module ProgressCancel
    ''' <summary>
    ''' Set by the progress dialog's Cancel button.
    ''' </summary>
    Friend Requested As Boolean = False
End Module

Friend Module Progress

    Friend WhatHasBeenDone As New AnalysisProgress

    Private ShowTimeLeft As Boolean = False
    Private ProgressStart As DateTime
    Private LastValue As Integer = -1

    ''' <summary>
    ''' Opens the progress dialog with a status text; Cancel is shown when canCancel, the time left
    ''' when showTime.
    ''' </summary>
    Friend Sub ShowTaskbarProgress(ByVal text As String, ByVal canCancel As Boolean, ByVal showTime As Boolean, ByVal owner As IWin32Window)
        CloseProgress()
        ProgressCancel.Requested = False
        ShowTimeLeft = showTime
        ProgressStart = Now
        LastValue = -1
        Dim dialog As New ProgressDialog
        dialog.lblStatus.Text = text
        dialog.btnCancel.Visible = canCancel
        dialog.lblTime.Text = String.Empty
        dialog.StartPosition = FormStartPosition.CenterScreen
        dialog.Show(owner)
        ProcessEvents()
    End Sub

    ''' <summary>
    ''' Moves the dialog's bar; messages are pumped each time the bar moves.
    ''' </summary>
    Friend Sub SetProgress(ByVal fraction As Double)
        Dim dialog As ProgressDialog = Raid.OpenProgressDialog
        If dialog Is Nothing Then Return
        Dim value As Integer = CInt(Math.Max(0, Math.Min(1, fraction)) * dialog.pgb.Maximum)
        If value = LastValue Then Return
        LastValue = value
        dialog.pgb.Value = value
        If ShowTimeLeft AndAlso fraction > 0 Then
            Dim left As TimeSpan = TimeSpan.FromSeconds(Now.Subtract(ProgressStart).TotalSeconds * (1 - fraction) / fraction)
            dialog.lblTime.Text = String.Format("noch {0:hh\:mm\:ss}", left)
        End If
        ProcessEvents()
    End Sub

    Friend Function IsProgressAborted() As Boolean
        Return ProgressCancel.Requested
    End Function

    Friend Sub CloseProgress()
        Dim dialog As ProgressDialog = Raid.OpenProgressDialog
        Raid.RegisterProgressDialog(Nothing)
        If dialog Is Nothing Then Return
        dialog.Close()
        dialog.Dispose()
    End Sub

    Friend Sub ProcessEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets the bar to fraction * Maximum.
    ''' </summary>
    Friend Sub SetProgressBar(ByVal bar As ProgressBar, ByVal fraction As Double)
        bar.Value = CInt(Math.Max(0, Math.Min(1, fraction)) * bar.Maximum)
    End Sub

End Module
