' Dialog for sending one SMS through an HTTP request. The sender, recipient and text are checked
' first, then the request is sent and the reply is shown. Two radio buttons pick the mode:
' RadioButton1 is Latin text up to 160 characters, and RadioButton2 is Unicode text up to 70
' characters sent as hex. The sender is saved with SetKeyString and read back with GetKeyStr on
' load. CheckBox1 decides whether the text survives closing.
Option Explicit On
Imports System.Net
Public Class SMSDialog

    ''' <summary>
    ''' Cancel path. It saves the sender like a send does, and clears the text unless CheckBox1
    ''' keeps it.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        SetKeyString("SYSTEM", "SMSSender", Trim(NumA.Text))
        If CheckBox1.Checked = False Then TextBox1.Text = ""
        RESULTAT.Text = "" : NumB.Text = "" : Me.DialogResult = DialogResult.Cancel
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Inputs are locked and trimmed while sending. Every exit, including each validation
        ' failure, jumps to label 1, which unlocks them again.
        Label1.Enabled = False : NumA.Enabled = False : Label2.Enabled = False : NumB.Enabled = False : RadioButton1.Enabled = False : RadioButton2.Enabled = False : TextBox1.Enabled = False : Button1.Enabled = False : NumA.Text = Trim(NumA.Text) : NumB.Text = Trim(NumB.Text) : TextBox1.Text = Trim(TextBox1.Text)
        If Trim(NumA.Text) = "" Then MsgBox("Укажите номер отправителя", MsgBoxStyle.Critical) : GoTo 1
        If Trim(NumB.Text) = "" Then MsgBox("Укажите номер получателя", MsgBoxStyle.Critical) : GoTo 1
        If Trim(TextBox1.Text) = "" Then MsgBox("Пустой текст сообщения", MsgBoxStyle.Critical) : GoTo 1
        ' This length check runs before the regex below. A 16-digit recipient passes the regex but
        ' is stopped here, so the accepted range is 9 to 15 digits.
        If Len(Trim(NumB.Text)) < 9 Or Len(Trim(NumB.Text)) > 15 Then MsgBox("Недопустимая длина номера", MsgBoxStyle.Critical) : GoTo 1
        If Not System.Text.RegularExpressions.Regex.Match(Trim(NumA.Text), "^[a-zA-Z0-9_.]{1,15}$").Success Then MsgBox("Вы указали недопустимый номер отправителя", MsgBoxStyle.Critical) : GoTo 1
        If Not System.Text.RegularExpressions.Regex.Match(Trim(NumB.Text), "^[0-9]{9,16}$").Success Then MsgBox("Вы указали недопустимый номер получателя", MsgBoxStyle.Critical) : GoTo 1
        If RadioButton1.Checked = True Then
            ' Latin mode allows only ASCII letters, digits, space and the listed punctuation, from
            ' 1 to 160 characters.
            If Not System.Text.RegularExpressions.Regex.Match(Trim(TextBox1.Text), "^[a-zA-Z0-9!:(),.?';\-/ ]{1,160}$").Success Then MsgBox("Недопустимые символы в тексте сообщения", MsgBoxStyle.Critical) : GoTo 1
        ElseIf RadioButton2.Checked = True Then
            If Trim(TextBox1.Text).Length > 70 Then MsgBox("Недопустимые символы в тексте сообщения", MsgBoxStyle.Critical) : GoTo 1
        End If
        Dim res As String = ""
        Dim WReq As New WebClient
        Try
            If RadioButton1.Checked = True Then
                ' UserName, Password, the sender, the recipient and the flag "no" are joined with
                ' "=" and passed through EncryptStr. The text is appended as typed.
                res = WReq.DownloadString("https://sms.voip-provider.example/sphone.aspx?p=3&l=" + EncryptStr(UserName + "=" + Password + "=" + NumA.Text + "=" + NumB.Text + "=no") + "&t=" + TextBox1.Text)
            ElseIf RadioButton2.Checked = True Then
                ' Unicode mode sends the flag "yes" and the text as hex from ConvertToUTF16.
                res = WReq.DownloadString("https://sms.voip-provider.example/sphone.aspx?p=3&l=" + EncryptStr(UserName + "=" + Password + "=" + NumA.Text + "=" + NumB.Text + "=yes") + "&t=" + ConvertToUTF16(TextBox1.Text))
            End If
        Catch ex As Exception
        End Try
        ' Only the exact reply "SUCCESS 200" counts as sent. A failed request leaves res empty,
        ' because the exception is caught, and this shows the internet error. Any other reply is a
        ' send error.
        Select Case res
            Case "SUCCESS 200"
                RESULTAT.Text = "Сообщение отправлено!"
                callerNum = Trim(NumB.Text)
                AddCallToHistory("SMS", "0")
            Case ""
                RESULTAT.Text = "Ошибка Интернета"
            Case Else
                RESULTAT.Text = "Ошибка отправки"
        End Select
        ' The sender is saved whether or not sending succeeded.
        SetKeyString("SYSTEM", "SMSSender", Trim(NumA.Text))
1:      Label1.Enabled = True : NumA.Enabled = True : Label2.Enabled = True : NumB.Enabled = True : RadioButton1.Enabled = True : RadioButton2.Enabled = True : TextBox1.Enabled = True : Button1.Enabled = True
    End Sub
    ''' <summary>
    ''' This keeps the text within the current mode's limit and updates the remaining count. For
    ''' example, 40 characters in Latin mode shows "Осталось 120". Text past the limit is cut off
    ''' and the caret moves to the end.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If RadioButton1.Checked = True Then
            If TextBox1.TextLength > 160 Then
                TextBox1.Text = TextBox1.Text.Substring(0, 160)
                TextBox1.SelectionStart = TextBox1.TextLength
                TextBox1.SelectionLength = TextBox1.TextLength
                Label3.Text = "Осталось 0"
            Else
                Label3.Text = "Осталось " + CStr(160 - TextBox1.TextLength)
            End If
        ElseIf RadioButton2.Checked = True Then
            If TextBox1.TextLength > 70 Then
                TextBox1.Text = TextBox1.Text.Substring(0, 70)
                TextBox1.SelectionStart = TextBox1.TextLength
                TextBox1.SelectionLength = TextBox1.TextLength
                Label3.Text = "Осталось 0"
            Else
                Label3.Text = "Осталось " + CStr(70 - TextBox1.TextLength)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closing clears the result and the recipient but keeps the sender. The text is kept only if
    ''' CheckBox1 is checked.
    ''' </summary>
    Private Sub SMSDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RESULTAT.Text = ""
        If CheckBox1.Checked = False Then TextBox1.Text = ""
        NumB.Text = ""
    End Sub
    ''' <summary>
    ''' The text may survive from an earlier opening, so the limit is applied again on load.
    ''' </summary>
    Private Sub SMSDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        NumA.Text = GetKeyStr("SYSTEM", "SMSSender")
        If RadioButton1.Checked = True Then
            If TextBox1.TextLength > 160 Then
                TextBox1.Text = TextBox1.Text.Substring(0, 160)
                TextBox1.SelectionStart = TextBox1.TextLength
                TextBox1.SelectionLength = TextBox1.TextLength
                Label3.Text = "Осталось 0"
            Else
                Label3.Text = "Осталось " + CStr(160 - TextBox1.TextLength)
            End If
        ElseIf RadioButton2.Checked = True Then
            If TextBox1.TextLength > 70 Then
                TextBox1.Text = TextBox1.Text.Substring(0, 70)
                TextBox1.SelectionStart = TextBox1.TextLength
                TextBox1.SelectionLength = TextBox1.TextLength
                Label3.Text = "Осталось 0"
            Else
                Label3.Text = "Осталось " + CStr(70 - TextBox1.TextLength)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Encodes the text as big-endian UTF-16 and writes it as hex. For example, "A" gives bytes 00
    ''' 41, which becomes "0041".
    ''' </summary>
    Public Shared Function ConvertToUTF16(ByVal str As String) As String
        Return New  _
          System.Runtime.Remoting.Metadata.W3cXsd2001. _
            SoapHexBinary(System.Text.Encoding.BigEndianUnicode.GetBytes(str)). _
              ToString()
    End Function
    ''' <summary>
    ''' Switching to Unicode mode cuts existing text to 70 characters right away.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If TextBox1.TextLength > 70 Then
            TextBox1.Text = TextBox1.Text.Substring(0, 70)
            Label3.Text = "Осталось 0"
        Else
            Label3.Text = "Осталось " + CStr(70 - TextBox1.TextLength)
        End If
    End Sub
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        Label3.Text = "Осталось " + CStr(160 - TextBox1.TextLength)
    End Sub
    Private Sub NumA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumA.TextChanged
        ' A non-numeric sender is still allowed by the send check, which accepts letters. The
        ' tooltip only warns for 5 seconds that delivery may fail.
        If IsNumeric(NumA.Text) = False Then
            ToolTip1.Show("Буквы в номере отправителя" + ControlChars.CrLf + "Возможны проблемы с доставкой", NumA, 5000)
        Else
            ToolTip1.Hide(NumA)
        End If
    End Sub
End Class
