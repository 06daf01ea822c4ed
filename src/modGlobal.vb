''' <summary>
''' Shares the registry key, trial date, registration key and hide flag across the app, and accepts
''' a key only when its hyphen-separated numeric parts sum to 100.
''' </summary>
Module modGlobal

    Public g_objAppRegistryKey As Microsoft.Win32.RegistryKey
    Public g_objTrialDate As Date

    Public g_strRegistrationKey As String
    Public g_blnHideApp As Boolean

    Public Function ValidateRegistration(ByVal Registration As String) As Boolean
        Try
            Dim strParts() As String = Registration.Trim.Split(New Char() {"-"c})
            Dim strPart As String
            Dim intSum As Integer
            For Each strPart In strParts
                Try
                    ' Parts that Int16 cannot parse are skipped, so 60-x-40 sums to 100 and
                    ' passes.
                    intSum += Convert.ToInt16(strPart)
                Catch ex As Exception

                End Try
            Next

            If intSum = 100 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

        End Try

    End Function

End Module
