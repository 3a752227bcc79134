Imports System.IO

''' <summary>Start, account dialog, keypad, settings file, phone book and history.</summary>
<Collection("App")>
Public Class ProgramTests
    Private ReadOnly App As App

    Public Sub New(ByVal app As App)
        Me.App = app
        app.Reset()
    End Sub

    <Fact>
    Public Sub StartShowsTheSkinnedWindowAndTheAccountDialogSavesTheAccount()
        Assert.True(App.Run(Function() App.Form.Visible))
        Assert.True(App.Run(Function() App.Form.UserControl11.Controls.Find("Label1", True).Any(Function(l) l.Text = "SIP-System")))
        Assert.Equal(4, App.AccountTabs)
        Dim ini As String = File.ReadAllText(IniPath)
        Assert.Contains("SIP=1001", ini)
        Assert.DoesNotContain("pass1001", ini)
        Assert.Equal("pass1001", DecryptStr(App.Run(Function() GetKeyStr("SYSTEM", "Password"))))
        Assert.Contains("Registration succeeded", App.LoginLog)
        Assert.StartsWith("$10.5", App.Run(Function() App.Form.Balance.Text))
    End Sub

    <Fact>
    Public Sub KeypadAndKeyboardEditTheNumber()
        Dim keyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        App.Run(Sub()
                    App.Form.TextBoxPhoneNumber.Text = ""
                    App.Form.Button5.PerformClick()
                    App.Form.ButtonDial.Focus()
                    keyDown.Invoke(App.Form, {New KeyEventArgs(Keys.NumPad7)})
                End Sub)
        Assert.Equal("57", App.Run(Function() App.Form.TextBoxPhoneNumber.Text))
        App.Run(Sub() keyDown.Invoke(App.Form, {New KeyEventArgs(Keys.Back)}))
        Assert.Equal("5", App.Run(Function() App.Form.TextBoxPhoneNumber.Text))
        App.Run(Sub() keyDown.Invoke(App.Form, {New KeyEventArgs(Keys.Delete)}))
        Assert.Equal("", App.Run(Function() App.Form.TextBoxPhoneNumber.Text))
    End Sub

    <Fact>
    Public Sub PasswordCipherRoundTripsAndRefusesForeignText()
        Dim secret As String = EncryptStr("abc_12")
        Assert.Matches("^[0-9A-F]+$", secret)
        Assert.Equal("abc_12", DecryptStr(secret))
        Assert.NotEqual(secret, EncryptStr("abc_12"))
        Assert.Equal("", DecryptStr("abc_12"))
        Assert.Equal("", DecryptStr(If(secret.StartsWith("00"), "01", "00") & secret.Substring(2)))
    End Sub

    <Fact>
    Public Sub PhoneBookRowsSurviveCloseAndLoad()
        App.Start(Sub() App.Form.Button16.PerformClick())
        Dim book As Dialog5 = App.Opened(Of Dialog5)()
        App.Run(Sub()
                    book.DataGridView1.Rows.Clear()
                    book.DataGridView1.Rows.Add("Иван", "79001234567")
                    book.DataGridView1.Rows.Add("Office", "1002")
                    book.Close()
                End Sub)
        App.Run(Sub() LoadINI())
        App.Start(Sub() App.Form.Button16.PerformClick())
        book = App.Opened(Of Dialog5)()
        Dim rows As List(Of String) = App.Run(Function() book.DataGridView1.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                                                         Select(Function(r) CStr(r.Cells(0).Value & "|" & r.Cells(1).Value & "|" & r.Cells(3).Value)).ToList())
        App.Run(Sub() book.Close())
        Assert.Equal({"Иван|79001234567|Вызов", "Office|1002|Вызов"}, rows)
    End Sub

    <Fact>
    Public Sub HistoryShowsEntriesKeepsTheNewest1000AndDeletesAll()
        App.Run(Sub()
                    For i As Integer = 0 To 1000
                        callerNum = "7900" & i
                        AddCallToHistory("Out/A", "00:05")
                    Next
                End Sub)
        App.Start(Sub() App.Form.Button19.PerformClick())
        Dim history As Dialog6 = App.Opened(Of Dialog6)()
        Assert.Equal("Out/A 79001000 00:05", App.Run(Function() String.Join(" ", {0, 1, 3}.Select(Function(c) history.DataGridView1.Item(c, HistCount - 1).Value))))
        App.Run(Sub() history.Close())
        Assert.Equal(1000, HistCount)
        App.Start(Sub() App.Form.Button19.PerformClick())
        history = App.Opened(Of Dialog6)()
        Assert.Equal("79001000", App.Run(Function() history.DataGridView1.Item(1, 999).Value))
        App.Run(Sub()
                    history.Button1.PerformClick()
                    history.Close()
                End Sub)
        Assert.Equal(0, HistCount)
        Assert.Equal("", App.Run(Function() GetKeyStr("HISTORY", "TYP0")))
    End Sub
End Class
