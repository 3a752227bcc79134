Imports System.Text.RegularExpressions

''' <summary>
''' A new account: the vendor's service gives a number for the password, which is then saved as
''' Dialog1 saves it with "remember" on.
''' </summary>
Public Class Dialog2
    ''' <summary>
    ''' Trimming is written back into TextBox1, so the stored password and the one sent to the
    ''' service are the trimmed text. An empty or whitespace-only box fails the pattern below.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim number As String = ""
        TextBox1.Text = Trim(TextBox1.Text)
        ' The pattern allows only 1 to 15 ASCII letters, digits or underscores. Anything else
        ' stops here before any request is sent.
        If Not Regex.Match(TextBox1.Text, "^[a-zA-Z0-9_]{1,15}$").Success Then
            MsgBox("Вы указали недопустимые символы в пароле", MsgBoxStyle.Critical)
            Exit Sub
        End If
        Try
            Dim wc As New System.Net.WebClient
            ' Any exception, whether network, HTTP or encoding, is swallowed and leaves number as
            ' "". The IsNumeric test below then reports that as a failed registration.
            number = wc.DownloadString("http://cp.softphone-vendor.example/sphone.aspx?p=2&l=" & EncryptStr(TextBox1.Text))
            wc.Dispose()
        Catch ex As System.Exception
        End Try
        ' Nothing is saved unless the reply parses as a number. An empty reply or an error page
        ' ends the sign-up here.
        If Not IsNumeric(number) Then
            MsgBox("Не удалось зарегистрировать счет", MsgBoxStyle.Critical)
            Exit Sub
        End If
        UserName = number
        DisplayName = number
        Password = TextBox1.Text
        ' Each SetKeyString rewrites the whole INI file, so these three lines write it three
        ' times.
        SetKeyString("SYSTEM", "SIP", number)
        SetKeyString("SYSTEM", "Password", EncryptStr(Password))
        SetKeyString("SYSTEM", "Checked", True)
        MsgBox("Ваш SIP-номер: " & number, MsgBoxStyle.Information)
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
