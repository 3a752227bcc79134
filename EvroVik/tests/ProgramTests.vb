Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>Start, account dialog, keypad, settings file, phone book and history.</summary>
<Collection("App")>
Public Class ProgramTests
    ''' <summary>
    ''' The fixture is shared by the "App" collection. xUnit builds a new test class per test, so
    ''' Reset runs before each test.
    ''' </summary>
    Private ReadOnly App As App

    Public Sub New(ByVal app As App)
        Me.App = app
        app.Reset()
    End Sub

    <Fact>
    Public Sub StartShowsTheSkinnedWindowAndTheAccountDialogSavesTheAccount()
        ' Start is used wherever an action opens a dialog or message box, which Opened or
        ' CloseMessageBox then picks up; Run is used for everything else.
        Assert.True(App.Run(Function() App.Form.Visible))
        Assert.True(App.Run(Function() App.Form.FormSkin1.Controls.Find("Label1", True).Any(Function(l) l.Text = "SIP-System")))
        Assert.Equal(4, App.AccountTabs)
        Dim ini As String = File.ReadAllText(IniPath)
        Assert.Contains("SIP=1001", ini)
        ' The password is kept only in encrypted form, and decrypting the saved key gives it back.
        Assert.DoesNotContain("pass1001", ini)
        Assert.Equal("pass1001", DecryptStr(App.Run(Function() GetKeyStr("SYSTEM", "Password"))))
        Assert.Contains("Registration succeeded", App.LoginLog)
        Assert.StartsWith("$10.5", App.Run(Function() App.Form.Balance.Text))
    End Sub

    <Fact>
    Public Sub KeypadAndKeyboardEditTheNumber()
        App.Run(Sub()
                    App.Form.TextBoxPhoneNumber.Text = ""
                    ' Button5 types "5". Then, with focus on the dial button, the NumPad7 key
                    ' still adds "7", giving "57".
                    App.Form.Button5.PerformClick()
                    App.Form.ButtonDial.Focus()
                    App.Key(Keys.NumPad7)
                End Sub)
        Assert.Equal("57", App.Run(Function() App.Form.TextBoxPhoneNumber.Text))
        ' Back drops the last digit, "57" to "5", while Delete at 229 clears the whole number.
        App.Run(Sub() App.Key(Keys.Back))
        Assert.Equal("5", App.Run(Function() App.Form.TextBoxPhoneNumber.Text))
        App.Run(Sub() App.Key(Keys.Delete))
        Assert.Equal("", App.Run(Function() App.Form.TextBoxPhoneNumber.Text))
    End Sub

    <Fact>
    Public Sub PasswordCipherRoundTripsAndRefusesForeignText()
        Dim secret As String = EncryptStr("abc_12")
        ' Output is uppercase hex only, and two encryptions of the same text differ, so the cipher
        ' output is not fixed for a given text.
        Assert.Matches("^[0-9A-F]+$", secret)
        Assert.Equal("abc_12", DecryptStr(secret))
        Assert.NotEqual(secret, EncryptStr("abc_12"))
        ' Text that is not this cipher's output decrypts to an empty string rather than throwing.
        Assert.Equal("", DecryptStr("abc_12"))
        ' Replaces the first byte with one that surely differs from it ("01" when it was "00"),
        ' and the altered secret must also decrypt to "".
        Assert.Equal("", DecryptStr(If(secret.StartsWith("00"), "01", "00") & secret.Substring(2)))
    End Sub

    <Fact>
    Public Sub PhoneBookRowsSurviveCloseAndLoadAndGiveSmsAndCalls()
        App.Start(Sub() App.Form.Button16.PerformClick())
        Dim book As Dialog5 = App.Opened(Of Dialog5)()
        ' Each entry is typed into the new-record row's cells, as a user types it; then the middle
        ' entry's name and phone are emptied.
        App.Run(Sub()
                    Dim grid As DataGridView = book.DataGridView1
                    ' Sets the current cell, begins an edit, puts the text in the editing control,
                    ' marks the cell dirty and ends the edit: the same commit path as typing.
                    Dim type As Action(Of Integer, Integer, String) = Sub(row, column, text)
                                                                          grid.CurrentCell = grid.Item(column, row)
                                                                          grid.BeginEdit(True)
                                                                          grid.EditingControl.Text = text
                                                                          grid.NotifyCurrentCellDirty(True)
                                                                          grid.EndEdit()
                                                                      End Sub
                    grid.Rows.Clear()
                    ' Each entry starts in NewRowIndex; committing its first cell adds the row,
                    ' and the second cell goes into that same row.
                    For Each entry As String() In {({"Иван", "79001234567"}), ({"Old", "5550"}), ({"Office", "1999"})}
                        Dim row As Integer = grid.NewRowIndex
                        type(row, 0, entry(0))
                        type(row, 1, entry(1))
                    Next
                    ' Row 1 ("Old", "5550") is emptied. After close and reload only the first and
                    ' third rows remain, and column 3 shows "Вызов".
                    type(1, 0, "")
                    type(1, 1, "")
                End Sub)
        App.Close(book)
        ' Reloads settings from the file, so the grid reopened below shows only what closing the
        ' book saved.
        App.Run(Sub() LoadINI())
        App.Start(Sub() App.Form.Button16.PerformClick())
        book = App.Opened(Of Dialog5)()
        Dim rows As List(Of String) = App.Run(Function() book.DataGridView1.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                                                         Select(Function(r) CStr(r.Cells(0).Value & "|" & r.Cells(1).Value & "|" & r.Cells(3).Value)).ToList())
        Assert.Equal({"Иван|79001234567|Вызов", "Office|1999|Вызов"}, rows)
        App.WaitRegistered()
        ' Clicking column 2 of row 0 opens the SMS dialog for Иван's number.
        App.Start(Sub() App.CellClick(book.DataGridView1, 2, 0))
        Dim sms As SMSDialog = App.Opened(Of SMSDialog)()
        Assert.Equal("79001234567", App.Run(Function() sms.NumB.Text))
        App.Run(Sub() sms.Button2.PerformClick())
        ' A user's pause: Mono ends the SMS dialog's loop some time after the click, and a phone book
        ' closed before that stays open.
        System.Threading.Thread.Sleep(1000)
        ' After reload, row 1 is Office, and clicking its column 3 dials 1999, which the server
        ' refuses with Not Found. The book is then expected to hide.
        App.Run(Sub() App.CellClick(book.DataGridView1, 3, 1))
        App.WaitLog(" Call failed, Not Found")
        App.WaitUntil(Function() Not App.Run(Function() book.Visible))
    End Sub

    <Fact>
    Public Sub HistoryShowsEntriesKeepsTheNewest1000AndDeletesAll()
        App.Run(Sub()
                    ' 0 To 1000 adds 1001 entries, numbers 79000 to 79001000; the oldest must fall
                    ' out of the 1000 kept.
                    For i As Integer = 0 To 1000
                        callerNum = "7900" & i
                        AddCallToHistory("Out/A", "00:05")
                    Next
                End Sub)
        App.Start(Sub() App.Form.Button19.PerformClick())
        Dim history As Dialog6 = App.Opened(Of Dialog6)()
        ' Row HistCount - 1 = 999 is the newest entry; columns 0, 1 and 3 give direction, number
        ' and duration.
        Assert.Equal("Out/A 79001000 00:05", App.Run(Function() String.Join(" ", {0, 1, 3}.Select(Function(c) history.DataGridView1.Item(c, HistCount - 1).Value))))
        App.Close(history)
        ' 1001 additions leave exactly 1000.
        Assert.Equal(1000, HistCount)
        App.Start(Sub() App.Form.Button19.PerformClick())
        history = App.Opened(Of Dialog6)()
        Assert.Equal("79001000", App.Run(Function() history.DataGridView1.Item(1, 999).Value))
        App.Run(Sub()
                    ' Button1 deletes everything, and the emptied HISTORY section leaves TYP0
                    ' blank.
                    history.Button1.PerformClick()
                    history.Close()
                End Sub)
        Assert.Equal(0, HistCount)
        Assert.Equal("", App.Run(Function() GetKeyStr("HISTORY", "TYP0")))
    End Sub

    <Fact>
    Public Sub AccountDialogChecksAndKeepsEveryOptionAndTheTrayIconHidesTheWindow()
        App.WaitRegistered()
        App.Start(Sub() App.Form.Button15.PerformClick())
        Dim account As Dialog1 = App.Opened(Of Dialog1)()
        ' The speaker list holds the two devices the test environment provides, in order.
        Assert.Equal({"Speakers 1 (stand-in)", "Speakers 2 (stand-in)"}, App.Run(Function() account.ComboBoxSpeakers.Items.Cast(Of String)().ToArray()))
        App.Run(Sub()
                    account.ComboBoxSpeakers.SelectedIndex = 1
                    account.ComboBoxMicrophones.SelectedIndex = 1
                    account.TabControl1.SelectedIndex = 3
                    ' Tab 3 holds the audio test; starting it turns the button into its stop
                    ' label.
                    account.ButtonTestAudio.PerformClick()
                End Sub)
        Assert.Equal("Остановить тест", App.Run(Function() account.ButtonTestAudio.Text))
        App.Start(Sub()
                      ' The letter o in "10o1" fails the digits-only check.
                      account.TextBox1.Text = "10o1"
                      account.Button2.PerformClick()
                  End Sub)
        Assert.Equal("SIP-номер должен быть цифровой.", App.CloseMessageBox())
        App.Start(Sub()
                      account.TextBox1.Text = "1001"
                      ' A space in the password is refused.
                      account.TextBox2.Text = "pass 1001"
                      account.Button2.PerformClick()
                  End Sub)
        Assert.Equal("Вы указали недопустимые символы в пароле", App.CloseMessageBox())
        ' Captured before the Try so the Finally can clear the same boxes.
        Dim boxes As CheckBox() = App.Run(Function() {account.CheckBox2, account.CheckBox3, account.CheckBox4, account.CheckBox5, account.CheckBox6, account.CheckBox7, account.CheckBox8, account.CheckBox9})
        Try
            App.Run(Sub()
                        account.TextBox2.Text = "pass1001"
                        For Each box As CheckBox In boxes
                            box.Checked = True
                        Next
                        account.Button2.PerformClick()
                    End Sub)
            ' Saving ends the running audio test, so the button shows its start label again.
            Assert.Equal("Тестирование звука", App.Run(Function() account.ButtonTestAudio.Text))
            ' With every box checked the port is 5060, and the device IDs equal the selected index
            ' 1.
            Assert.Equal({5060, 1, 1}, {SIPPort, SpeakersID, MicrophonesID})
            Assert.True(G711 And UseSTUNServer And SetTOP And SysTray And App.Run(Function() App.Form.NotifyIcon1.Visible))
            For Each key As String In {"StandartSIPPort", "G711", "UseSTUN", "NotUseUpdate", "SysTray", "SetTop", "Minimize"}
                Assert.Equal("True", App.Run(Function() GetKeyStr("SYSTEM", key)))
            Next
            ' With every box checked the program writes an EvroVik value under the Run key;
            ' clearing them removes it again at 384.
            Assert.NotNull(My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").GetValue("EvroVik"))
            App.WaitRegistered()
            ' NotifyIcon.OnClick is not public, so reflection is used to raise a tray click.
            Dim trayClick As Reflection.MethodInfo = GetType(NotifyIcon).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' The first tray click hides the window and minimizes it.
            App.Run(Sub() trayClick.Invoke(App.Form.NotifyIcon1, {EventArgs.Empty}))
            Assert.False(App.Run(Function() App.Form.Visible))
            App.WaitUntil(Function() App.Run(Function() App.Form.WindowState) = FormWindowState.Minimized)
            App.Run(Sub() trayClick.Invoke(App.Form.NotifyIcon1, {EventArgs.Empty}))
            ' Timer2 hides a window that is still minimized: after it has run, the window is on screen,
            ' its keypad, not the skin, takes the mouse, and the program has not started over.
            System.Threading.Thread.Sleep(1500)
            Assert.True(App.Run(Function() App.Form.Visible And App.Form.WindowState = FormWindowState.Normal))
            Assert.NotEqual("", XDoTool("search --onlyvisible --name ^SIP-System$"))
            ' A real pointer click 20,10 inside Button5 must type "5", proving the keypad, not the
            ' skin, receives the mouse.
            Dim keypad As Point = App.Run(Function() App.Form.Button5.PointToScreen(New Point(20, 10)))
            XDoTool("mousemove " & keypad.X & " " & keypad.Y & " click 1")
            App.WaitUntil(Function() App.Run(Function() App.Form.TextBoxPhoneNumber.Text) = "5")
            ' No new registration was logged, so the restore did not start the program over.
            Assert.DoesNotContain("Registration...", App.Log())
            ' The skin's minimize button sends it to the tray too, and the icon brings it back.
            App.Run(Sub() App.Click(App.Form.FormSkin1.Controls.Find("PictureBox6", True).First()))
            App.WaitUntil(Function() Not App.Run(Function() App.Form.Visible))
            App.Run(Sub() trayClick.Invoke(App.Form.NotifyIcon1, {EventArgs.Empty}))
            App.WaitUntil(Function() XDoTool("search --onlyvisible --name ^SIP-System$") <> "")
            App.Start(Sub() App.Form.Button15.PerformClick())
            account = App.Opened(Of Dialog1)()
            boxes = App.Run(Function() {account.CheckBox2, account.CheckBox3, account.CheckBox4, account.CheckBox5, account.CheckBox6, account.CheckBox7, account.CheckBox8, account.CheckBox9})
            ' The reopened dialog shows every box checked and the second speaker, read back from
            ' saved settings.
            Assert.True(App.Run(Function() boxes.All(Function(b) b.Checked) And account.ComboBoxSpeakers.SelectedIndex = 1))
        Finally
            ' Runs even when an assertion fails, so later tests start with every option cleared.
            App.Run(Sub()
                        For Each box As CheckBox In boxes
                            box.Checked = False
                        Next
                        account.Button2.PerformClick()
                    End Sub)
        End Try
        ' With every box cleared the port returns to 111.
        Assert.Equal(111, SIPPort)
        Assert.Null(My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").GetValue("EvroVik"))
        App.WaitRegistered()
    End Sub

    <Fact>
    Public Sub VolumeSlidersReachTheDevicesAndMuteLocksTheMicrophone()
        App.WaitRegistered()
        App.Run(Sub()
                    App.Form.TrackBarSpeaker.Value = 1234
                    App.Form.TrackBarMicrophone.Value = 4321
                End Sub)
        ' A further DeviceManager shares the live devices and leaves them working.
        Dim another As New DeviceManager()
        ' Each volume is read from the devices: output through the program's own manager, input
        ' through a new DeviceManager.
        Assert.Equal({1234, 4321}, {_deviceManager.getAudioOutputVolume(SpeakersID), another.getAudioInputVolume(MicrophonesID)})
        ' Both values are also saved as text under SYSTEM.
        Assert.Equal({"1234", "4321"}, App.Run(Function() {GetKeyStr("SYSTEM", "Speaker"), GetKeyStr("SYSTEM", "Microphone")}))
        ' Button17 mutes, disabling the microphone slider; a second click enables it again.
        App.Run(Sub() App.Form.Button17.PerformClick())
        Assert.False(App.Run(Function() App.Form.TrackBarMicrophone.Enabled))
        App.Run(Sub() App.Form.Button17.PerformClick())
        Assert.True(App.Run(Function() App.Form.TrackBarMicrophone.Enabled))
    End Sub

    <Fact>
    Public Sub SkinTitleMovesAndMinimizesTheWindow()
        Dim skin As Control = App.Form.FormSkin1
        Dim title As Control = App.Run(Function() skin.Controls.Find("Panel5", True).First())
        Dim start As Point = App.Run(Function() App.Form.Location)
        App.Run(Sub()
                    ' Down at 10,10 and up at 60,40 is a move of 50 right and 30 down, so the
                    ' window must shift by exactly that.
                    App.Mouse(title, "OnMouseDown", 10, 10)
                    App.Mouse(title, "OnMouseMove", 60, 40)
                    App.Mouse(title, "OnMouseUp", 60, 40)
                End Sub)
        Assert.Equal(New Point(start.X + 50, start.Y + 30), App.Run(Function() App.Form.Location))
        ' PictureBox6 minimizes; the window state and position are then restored for the tests
        ' that follow.
        App.Run(Sub() App.Click(skin.Controls.Find("PictureBox6", True).First()))
        App.WaitUntil(Function() App.Run(Function() App.Form.WindowState) = FormWindowState.Minimized)
        App.Run(Sub()
                    App.Form.WindowState = FormWindowState.Normal
                    App.Form.Location = start
                End Sub)
    End Sub

    ''' <summary>
    ''' A second copy of the program, in its own folder, started as a user starts it: it opens where
    ''' it was left, with its tray icon, is dragged by its title with the mouse and closed with the
    ''' skin's close button, which saves where it stands and the numbers dialed and ends the program.
    ''' </summary>
    <Fact>
    Public Sub SkinCloseSavesTheStateThatTheNextStartRestores()
        Dim folder As String = Path.Combine(App.Folder, "copy")
        ' The copy starts as account 1002 with an encrypted password, at 300,200, with one dialed
        ' number and the tray icon enabled.
        Using copy As Process = StartCopy(folder, "SIP=1002" & vbLf & "Password=" & EncryptStr("pass1002") & vbLf & "Left=300" & vbLf & "Top=200" & vbLf & "Phone0=555" & vbLf & "SysTray=True" & vbLf)
            Try
                Dim window As String = ""
                App.WaitUntil(Function()
                                  window = Windows().FirstOrDefault(Function(w) XDoTool("getwindowgeometry " & w).Contains("Position: 300,200 "))
                                  Return window IsNot Nothing
                              End Function, 30)
                ' The press at 450,220 lies 150 right and 20 down from the window's corner, on the
                ' title. Dragging by 50,40 must move the window to 350,240.
                XDoTool("mousemove 450 220 mousedown 1 mousemove 500 260 mouseup 1")
                App.WaitUntil(Function() XDoTool("getwindowgeometry " & window).Contains("Position: 350,240 "))
                ' At 350,240, the point 617,261 is 267 across and 21 down in the 301-pixel-wide
                ' window: the skin's close button.
                XDoTool("mousemove 617 261 click 1")
                Assert.True(copy.WaitForExit(15000))
                Assert.Equal(0, copy.ExitCode)
            Finally
                ' A copy still running after a failed assertion is killed.
                If Not copy.HasExited Then copy.Kill()
            End Try
        End Using
        Dim ini As String = IO.File.ReadAllText(Path.Combine(folder, "EvroVik.ini"))
        ' Each value ends with Environment.NewLine, so it is checked as a whole line and Left=3500
        ' would not match.
        Assert.Contains("Left=350" & Environment.NewLine, ini)
        Assert.Contains("Top=240" & Environment.NewLine, ini)
        Assert.Contains("Phone0=555" & Environment.NewLine, ini)
    End Sub

    ''' <summary>
    ''' A position saved while the window was minimized (far off the screen, as Windows keeps it) is
    ''' not restored: the copy opens on the screen.
    ''' </summary>
    <Fact>
    Public Sub StartKeepsTheWindowOnTheScreenAfterAnOffScreenSave()
        ' Windows already open are noted, so the copy's window is the one not among them.
        Dim others As String() = Windows()
        ' -32000 is the position a minimized window reports.
        Using copy As Process = StartCopy(Path.Combine(App.Folder, "minimized"), "Left=-32000" & vbLf & "Top=-32000" & vbLf)
            Try
                Dim window As String = Nothing
                App.WaitUntil(Function()
                                  window = Windows().Except(others).FirstOrDefault()
                                  Return window IsNot Nothing
                              End Function, 30)
                ' Waits a second so the window's place has settled before its geometry is read.
                System.Threading.Thread.Sleep(1000)
                Dim position As Match = Regex.Match(XDoTool("getwindowgeometry " & window), "Position: (-?\d+),(-?\d+) ")
                ' Both coordinates must be zero or more; the matched text is shown if not.
                Assert.True(CInt(position.Groups(1).Value) >= 0 And CInt(position.Groups(2).Value) >= 0, position.Value)
            Finally
                copy.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Starts a copy of the program in the folder with the given settings, as a user starts it.</summary>
    Private Shared Function StartCopy(ByVal folder As String, ByVal settings As String) As Process
        ' The copy gets every file from the test output folder except the test assemblies, plus
        ' the sound files. Replace maps each bin path into the new folder.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(folder, "sound"))
        For Each file As String In Directory.GetFiles(bin).Where(Function(f) Not Path.GetFileName(f).StartsWith("EvroVik.Tests")).Concat(Directory.GetFiles(Path.Combine(bin, "sound")))
            IO.File.Copy(file, file.Replace(bin, folder & "/"))
        Next
        ' Settings go under a [SYSTEM] header, one per line.
        IO.File.WriteAllText(Path.Combine(folder, "EvroVik.ini"), "[SYSTEM]" & vbLf & settings)
        Dim start As New ProcessStartInfo("mono", "EvroVik.exe") With {.UseShellExecute = False, .WorkingDirectory = folder}
        ' HOME and TMPDIR point into the folder, so the copy's per-user files stay apart from
        ' those of the running program.
        start.EnvironmentVariables("HOME") = folder
        start.EnvironmentVariables("TMPDIR") = folder
        Return Process.Start(start)
    End Function

    ''' <summary>The program's main windows on the screen.</summary>
    Private Shared Function Windows() As String()
        ' Only visible windows titled exactly SIP-System with a 301 by 479 geometry count as the
        ' main window.
        Return XDoTool("search --onlyvisible --name ^SIP-System$").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
               Where(Function(w) XDoTool("getwindowgeometry " & w).Contains("Geometry: 301x479")).ToArray()
    End Function

    Private Shared Function XDoTool(ByVal arguments As String) As String
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Output is read to its end before waiting, so a full output pipe cannot block xdotool
            ' from exiting.
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output
        End Using
    End Function
End Class
