''' <summary>
''' Answers the program's dialogs while a test drives the window: message boxes get the given
''' answer (their texts are kept), file dialogs are accepted with the file name set beforehand, and
''' the progress dialog's Cancel is pressed when CancelProgress is set.
''' </summary>
Friend NotInheritable Class Dialogs
    Implements IDisposable

    Friend ReadOnly Messages As New List(Of String)
    Friend Answer As DialogResult = DialogResult.OK
    Friend CancelProgress As Boolean = False
    Friend OnTick As Action = Nothing
    Private WithEvents Ticker As New Timer With {.Interval = 50}

    Public Sub New()
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim kind As String = form.GetType().Name
            If kind = "MessageBoxForm" Then
                Messages.Add(CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)))
                form.DialogResult = Answer
            ElseIf kind = "DialogForm" AndAlso form.AcceptButton IsNot Nothing Then
                form.AcceptButton.PerformClick()
            ElseIf CancelProgress AndAlso TypeOf form Is ProgressDialog Then
                CType(form, ProgressDialog).btnCancel.PerformClick()
            End If
        Next
        If OnTick IsNot Nothing Then OnTick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Stop()
        Ticker.Dispose()
    End Sub
End Class
