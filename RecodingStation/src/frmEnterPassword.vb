''' <summary>
''' Dialog that keeps the typed text as Password only when OK is clicked; Cancel closes it with
''' Password still Nothing.
''' </summary>
Public Class frmEnterPassword

    Private mPassword As String = Nothing

    Public ReadOnly Property Password() As String
        Get
            Return mPassword
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Copied before closing so the value stays readable after the form is gone.
        mPassword = txtPassword.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
