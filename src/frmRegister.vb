''' <summary>
''' Lets the user enter a registration key and, when it passes ValidateRegistration, saves it and
''' the splash checkbox choice to the shared module fields and the app registry key. On load it
''' shows the current key and disables the splash option if that key does not validate.
''' </summary>
Public Class frmRegister


    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click

        Try
            If ValidateRegistration(txtRegister.Text.Trim) Then
                g_strRegistrationKey = txtRegister.Text.Trim
                g_blnHideApp = chkSplash.Checked
                g_objAppRegistryKey.SetValue("HideApp", g_blnHideApp)
                g_objAppRegistryKey.SetValue("RegistrationKey", g_strRegistrationKey)
                MessageBox.Show("Thank you for registering.")
            Else
                MessageBox.Show("Invalid Key.")
            End If
            ' The form closes whether the key was accepted or rejected.
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Close()
    End Sub

    Private Sub frmRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        txtRegister.Text = g_strRegistrationKey
        If Not ValidateRegistration(g_strRegistrationKey) Then
            chkSplash.Enabled = False
        End If
    End Sub
End Class
