''' <summary>
''' A dialog that registers itself with Raid when it loads, after taking the executable's icon. Its
''' cancel button sets the shared ProgressCancel.Requested flag and disables itself, so the request
''' is made only once.
''' </summary>
Friend Class ProgressDialog
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ProgressCancel.Requested = True
        btnCancel.Enabled = False
    End Sub

    Private Sub frmCanceling_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        Catch ex As Exception
            ' If the icon fails, the error is logged and loading continues, so registration still
            ' runs.
            Log.Write(ex)
        End Try
        Raid.RegisterProgressDialog(Me)
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim my_Params As CreateParams = MyBase.CreateParams
            my_Params.ClassStyle = 520
            Return my_Params
        End Get
    End Property
End Class
