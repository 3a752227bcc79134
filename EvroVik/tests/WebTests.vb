Imports System.IO
Imports System.Net
Imports System.Net.Security

''' <summary>The vendor's and the SMS provider's services: balance, SMS, new account, update check.</summary>
<Collection("App")>
Public Class WebTests
    Private ReadOnly App As App

    Public Sub New(ByVal app As App)
        Me.App = app
        ' Waits for registration before resetting, so each test starts registered.
        app.WaitRegistered()
        app.Reset()
    End Sub

    <Fact>
    Public Sub SmsInBothModesIsSentAndEntersHistoryWhileBadRecipientsAreStopped()
        App.Start(Sub()
                      App.Form.TextBoxPhoneNumber.Text = "79001234567"
                      App.Form.Button14.PerformClick()
                  End Sub)
        Dim sms As SMSDialog = App.Opened(Of SMSDialog)()
        App.Run(Sub()
                    sms.NumA.Text = "EvroVik"
                    sms.RadioButton1.Checked = True
                    sms.TextBox1.Text = "Hello, world!"
                End Sub)
        ' "Hello, world!" is 13 characters, and 160 minus 13 leaves 147.
        Assert.Equal("Осталось 147", App.Run(Function() sms.Label3.Text))
        App.Run(Sub() sms.Button1.PerformClick())
        Assert.Equal("Сообщение отправлено!", App.Run(Function() sms.RESULTAT.Text))
        ' The provider's last recorded call for the first send.
        Assert.Equal("SMS 79001234567 0", App.LastCall())
        App.Run(Sub()
                    sms.RadioButton2.Checked = True
                    sms.TextBox1.Text = "Привет"
                    sms.Button1.PerformClick()
                End Sub)
        Assert.Equal("Сообщение отправлено!", App.Run(Function() sms.RESULTAT.Text))
        Dim outbox As String = App.WebFile("outbox.txt")
        ' The outbox line, tab separated, holds the account 1001, the sender name, the recipient
        ' and the text; the second send is checked by recipient and text only.
        Assert.Contains(vbTab & "1001" & vbTab & "EvroVik" & vbTab & "79001234567" & vbTab & "Hello, world!" & vbLf, outbox)
        Assert.Contains(vbTab & "79001234567" & vbTab & "Привет" & vbLf, outbox)
        App.Start(Sub()
                      ' A 7-digit recipient is refused before sending, so the outbox stays as it
                      ' was.
                      sms.NumB.Text = "7900123"
                      sms.Button1.PerformClick()
                  End Sub)
        Assert.Equal("Недопустимая длина номера", App.CloseMessageBox())
        App.Run(Sub() sms.Button2.PerformClick())
        Assert.Equal(outbox, App.WebFile("outbox.txt"))
    End Sub

    <Fact>
    Public Sub BalanceErrorClearsTheSavedPassword()
        ' The encrypted password is kept so the Finally can put it back.
        Dim saved As String = App.Run(Function() GetKeyStr("SYSTEM", "Password"))
        Try
            ' A wrong password makes the balance request fail, and the field shows ERROR.
            Password = "wrong"
            App.Run(Sub() App.Click(App.Form.Balance))
            Assert.Equal("ERROR", App.Run(Function() App.Form.Balance.Text))
            flag = 5
            ' Waits for the program to bring flag back to 0; by then the saved password is cleared
            ' and Checked is False.
            App.WaitUntil(Function() flag = 0)
            Assert.Equal("", App.Run(Function() GetKeyStr("SYSTEM", "Password")))
            Assert.Equal("False", App.Run(Function() GetKeyStr("SYSTEM", "Checked")))
        Finally
            Password = "pass1001"
            App.Run(Sub()
                        SetKeyString("SYSTEM", "Password", saved)
                        SetKeyString("SYSTEM", "Checked", True)
                        ' Clicking the balance again asks with the restored password.
                        App.Click(App.Form.Balance)
                    End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub NewAccountFromDialog2Registers()
        Try
            App.Start(Sub() App.Form.Button15.PerformClick())
            Dim account As Dialog1 = App.Opened(Of Dialog1)()
            App.Start(Sub() account.Button1.PerformClick())
            Dim dialog As Dialog2 = App.Opened(Of Dialog2)()
            App.Start(Sub()
                          ' A space in the new password is refused, as in the account dialog.
                          dialog.TextBox1.Text = "new secret"
                          dialog.Button1.PerformClick()
                      End Sub)
            Assert.Equal("Вы указали недопустимые символы в пароле", App.CloseMessageBox())
            App.Start(Sub()
                          dialog.TextBox1.Text = "new_secret"
                          dialog.Button1.PerformClick()
                      End Sub)
            ' The provider assigns 1003 and records it with a zero balance; the account dialog
            ' closes and the password is saved encrypted.
            Assert.Equal("Ваш SIP-номер: 1003", App.CloseMessageBox())
            App.WaitUntil(Function() Not App.Run(Function() account.Visible))
            Assert.Contains("1003=new_secret=0.00", App.WebFile("accounts.txt"))
            Assert.Equal("new_secret", DecryptStr(App.Run(Function() GetKeyStr("SYSTEM", "Password"))))
            ' Unregistering makes the program register again, now with the new account.
            App.Run(Sub() App.Form.SIP_UnRegistr())
            App.WaitUntil(Function() _SIPLogined And UserName = "1003", 20)
            Assert.Equal("1003", App.Run(Function() App.Form.SIPID.Text))
        Finally
            ' Puts account 1001 back in memory and in the settings, then waits for it to register
            ' again, even after a failure.
            App.Run(Sub()
                        UserName = "1001" : DisplayName = "1001" : Password = "pass1001"
                        SetKeyString("SYSTEM", "SIP", "1001")
                        SetKeyString("SYSTEM", "Password", EncryptStr("pass1001"))
                        App.Form.SIP_UnRegistr()
                    End Sub)
            App.WaitUntil(Function() _SIPLogined And UserName = "1001", 20)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateCheckAsksOnlyWhenANewerVersionIsKnown()
        UseUpdate = True
        ' The first check runs with the version the service already knows; UseUpdate turns back to
        ' False without a prompt.
        App.WaitUntil(Function() Not UseUpdate)
        ' The answer, and so the address the program would open, comes from the vendor's verified server.
        Dim verified As New List(Of String)
        ' Notes the host of every TLS connection and accepts it only when validation found no
        ' errors.
        ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors)
                                                                      verified.Add(CType(sender, HttpWebRequest).Address.Host)
                                                                      Return errors = SslPolicyErrors.None
                                                                  End Function
        Try
            ' The service now announces 2.05, so the next check must ask to download; the answer
            ' is No.
            App.StartWeb("2.05")
            UseUpdate = True
            Assert.Equal("Доступна новая версия" & vbNewLine & "загрузить ее сейчас?", App.CloseMessageBox(DialogResult.No))
            Assert.Contains("cp.softphone-vendor.example", verified)
        Finally
            ' Restores default certificate checking and the announced version 2.04 for later
            ' tests.
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            App.StartWeb("2.04")
        End Try
    End Sub
End Class
