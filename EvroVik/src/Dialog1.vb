' Settings dialog that loads saved options into its checkboxes and audio-device lists on load, and
' writes them back when confirmed. On confirm it checks the SIP number and password first, then
' saves each option through SetKeyString under "SYSTEM" and updates the shared globals and Form1.
' Finally it calls Form1.SIP_UnRegistr and closes. Changing a device choice takes effect
' immediately, and the loopback test's running state is held only in the test button's caption.
Imports System.Text
Imports System.Text.RegularExpressions

Public Class Dialog1
    ''' <summary>
    ''' Closes without saving anything; the Escape key also routes here.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click


        Close()

    End Sub
    ''' <summary>
    ''' Both checks exit before anything is written, so an invalid entry leaves the stored settings
    ''' and globals untouched.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        TextBox1.Text = Trim(TextBox1.Text)
        TextBox2.Text = Trim(TextBox2.Text)
        ' The trimmed SIP number must parse as numeric, e.g. "101" passes and "10a" fails.
        If Not IsNumeric(TextBox1.Text) Then

            MsgBox("SIP-номер должен быть цифровой.", MsgBoxStyle.Critical)
           
            Exit Sub
        End If
        ' The password must be 1 to 15 Latin letters, digits or underscores, e.g. "pass_01" passes
        ' but an empty or Cyrillic password fails.
        If Not Regex.Match(TextBox2.Text, "^[a-zA-Z0-9_]{1,15}$").Success Then
            MsgBox("Вы указали недопустимые символы в пароле", MsgBoxStyle.Critical)

            Exit Sub

        End If
 
        ' The globals are reassigned only when either value changed, and DisplayName is reset to
        ' the SIP number.
        If UserName <> TextBox1.Text Or Password <> TextBox2.Text Then
            UserName = TextBox1.Text
            DisplayName = UserName
            Password = TextBox2.Text
           
        End If

        SetKeyString("SYSTEM", "SIP", TextBox1.Text)
        ' The password is stored encrypted only when CheckBox1 is ticked, and any stored password
        ' is deleted when it is not, so unticking forgets it.
        If CheckBox1.Checked Then
            SetKeyString("SYSTEM", "Password", EncryptStr(Trim(TextBox2.Text)))
        End If
        If CheckBox1.Checked = False Then
            DeleteKey("SYSTEM", "Password")
        End If
        ' Booleans are stored as strings, and Load restores them by comparing with "True", so both
        ' sides depend on that string form.
        SetKeyString("SYSTEM", "Checked", CheckBox1.Checked)
        SetKeyString("SYSTEM", "Minimize", CheckBox8.Checked)
        SetKeyString("SYSTEM", "StandartSIPPort", CheckBox2.Checked)
        ' Ticked selects port 5060, and unticked selects 111.
        If CheckBox2.Checked = True Then
            SIPPort = 5060
        Else
            SIPPort = 111
        End If
        SetKeyString("SYSTEM", "G711", CheckBox3.Checked)
        G711 = CheckBox3.Checked
        SetKeyString("SYSTEM", "UseSTUN", CheckBox4.Checked)
        UseSTUNServer = CheckBox4.Checked
        SetKeyString("SYSTEM", "NotUseUpdate", CheckBox5.Checked)
        SetKeyString("SYSTEM", "SetTop", CheckBox7.Checked)
        ' The topmost setting is applied to Form1 immediately as well as saved.
        If CheckBox7.Checked = True Then
            SetTOP = True
            Form1.SetFormPosition(Form1.Handle, True)
        Else
            SetTOP = False
            Form1.SetFormPosition(Form1.Handle, False)
        End If
        ' Autostart is an entry named after the product in the machine-wide Run key. Any failure
        ' here is swallowed so the remaining settings are still saved and the dialog still closes.
        Try
            If CheckBox9.Checked Then
                My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).SetValue(Application.ProductName, Application.ExecutablePath)
            Else
                ' GetValue falls back to "" for a missing entry, so DeleteValue runs only when an
                ' entry exists.
                If My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False).GetValue(Application.ProductName, "") <> "" Then My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).DeleteValue(Application.ProductName)
            End If
        Catch ex As Exception
        End Try
        SetKeyString("SYSTEM", "SysTray", CheckBox6.Checked)
        If CheckBox6.Checked = True Then
            SysTray = True
            Form1.NotifyIcon1.Visible = True
        Else
            SysTray = False
            Form1.NotifyIcon1.Visible = False
        End If
        ' Devices are saved by list position rather than by name, and Load restores them by that
        ' position.
        SetKeyString("SYSTEM", "Speakers", ComboBoxSpeakers.SelectedIndex)
        SetKeyString("SYSTEM", "Microphones", ComboBoxMicrophones.SelectedIndex)

        ' Form1.SIP_UnRegistr is called after everything is saved and before the dialog closes.
        Form1.SIP_UnRegistr()
        Close()

    End Sub

    ''' <summary>
    ''' If the dialog closes while the loopback test is running, the test is stopped and the caption
    ''' is reset.
    ''' </summary>
    Private Sub Dialog1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If ButtonTestAudio.Text = "Остановить тест" Then
            _deviceManager.stopAudioPlayLoopbackTest()
            ButtonTestAudio.Text = "Тестирование звука"
        End If

    End Sub
    ''' <summary>
    ''' This fires only because Load sets KeyPreview: Enter runs the save path and Escape runs
    ''' cancel.
    ''' </summary>
    Private Sub Dialog1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Enter
                Button2_Click(New Object, New EventArgs)

            Case System.Windows.Forms.Keys.Escape
                Button3_Click(New Object, New EventArgs)
        End Select
    End Sub
    Private Sub Dialog1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Focus()
        Me.KeyPreview = True
        TextBox1.Focus()
        If GetKeyStr("SYSTEM", "Checked") = "True" Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        If GetKeyStr("SYSTEM", "Minimize") = "True" Then
            CheckBox8.Checked = True
        Else
            CheckBox8.Checked = False
        End If
        If GetKeyStr("SYSTEM", "StandartSIPPort") = "True" Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        If GetKeyStr("SYSTEM", "G711") = "True" Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If
        If GetKeyStr("SYSTEM", "UseSTUN") = "True" Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False
        End If
        If GetKeyStr("SYSTEM", "NotUseUpdate") = "True" Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False
        End If
        If GetKeyStr("SYSTEM", "SetTop") = "True" Then
            CheckBox7.Checked = True
        Else
            CheckBox7.Checked = False
        End If
        ' The autostart box reflects the Run-key entry, not a value from the application's own
        ' settings.
        If My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False).GetValue(Application.ProductName, "") <> "" Then
            CheckBox9.Checked = True

        Else
            CheckBox9.Checked = False
        End If
        If GetKeyStr("SYSTEM", "SysTray") = "True" Then
            CheckBox6.Checked = True
        Else
            CheckBox6.Checked = False
        End If

        Dim iCountAudioDevices As Integer = 0
        ComboBoxMicrophones.Items.Clear()
        ComboBoxSpeakers.Items.Clear()

        ' Each device name is read by index into a 1024-character buffer filled by the device
        ' manager.
        iCountAudioDevices = _deviceManager.getAudioOutputDeviceNums()
        Dim i As Integer = 0
        For i = 0 To iCountAudioDevices - 1
            Dim sb As StringBuilder = New StringBuilder
            sb.Length = 1024
            _deviceManager.getAudioOutputDeviceName(i, sb, 1024)
            ComboBoxSpeakers.Items.Add(sb.ToString())
            sb.Length = 0
        Next i

        ' A saved index is restored only if it lies between 1 and count-1. Otherwise the first
        ' device is selected, which also covers a missing value because Val returns 0. For
        ' example, a saved "2" with three speakers selects index 2, but with two speakers it
        ' selects index 0. Setting SelectedIndex raises the change handler, which saves the index
        ' again.
        If Val(GetKeyStr("SYSTEM", "Speakers")) > 0 AndAlso Val(GetKeyStr("SYSTEM", "Speakers")) < ComboBoxSpeakers.Items.Count Then
            ComboBoxSpeakers.SelectedIndex = Val(GetKeyStr("SYSTEM", "Speakers"))
            ComboBoxSpeakers.Text = ComboBoxSpeakers.Items(ComboBoxSpeakers.SelectedIndex)
        Else
            If ComboBoxSpeakers.Items.Count > 0 Then
                ComboBoxSpeakers.SelectedIndex = 0
                ComboBoxSpeakers.Text = ComboBoxSpeakers.Items(0)
            End If

        End If


        ' The microphone list is filled and its selection restored the same way as the speakers.
        iCountAudioDevices = _deviceManager.getAudioInputDeviceNums()


        For i = 0 To iCountAudioDevices - 1
            Dim sb As StringBuilder = New StringBuilder
            sb.Length = 1024

            _deviceManager.getAudioInputDeviceName(i, sb, 1024)
            ComboBoxMicrophones.Items.Add(sb.ToString())
        Next i

        If Val(GetKeyStr("SYSTEM", "Microphones")) > 0 AndAlso Val(GetKeyStr("SYSTEM", "Microphones")) < ComboBoxMicrophones.Items.Count Then
            ComboBoxMicrophones.SelectedIndex = Val(GetKeyStr("SYSTEM", "Microphones"))
            ComboBoxMicrophones.Text = ComboBoxMicrophones.Items(ComboBoxMicrophones.SelectedIndex)
        Else
            If ComboBoxMicrophones.Items.Count > 0 Then
                ComboBoxMicrophones.SelectedIndex = 0
                ComboBoxMicrophones.Text = ComboBoxMicrophones.Items(0)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Dialog2 is shown modally, and this dialog closes afterwards only if UserName and DisplayName
    ''' are both non-empty.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dialog2.ShowDialog(Me)
       
        If UserName <> "" And DisplayName <> "" Then
            Close()
        End If

    End Sub

    ''' <summary>
    ''' Both indices are passed to the core together, and only once SIP is initialised. The speaker
    ''' index is always saved and copied to SpeakersID.
    ''' </summary>
    Private Sub ComboBoxSpeakers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSpeakers.SelectedIndexChanged
        If _SIPInited Then
            _core.setAudioDeviceId(ComboBoxMicrophones.SelectedIndex, ComboBoxSpeakers.SelectedIndex)
         
        End If
        SetKeyString("SYSTEM", "Speakers", ComboBoxSpeakers.SelectedIndex)
        SpeakersID = ComboBoxSpeakers.SelectedIndex

    End Sub

    ''' <summary>
    ''' Mirrors the speaker handler and also passes both indices, so the core always receives the
    ''' current pair.
    ''' </summary>
    Private Sub ComboBoxMicrophones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxMicrophones.SelectedIndexChanged
        If _SIPInited Then
            _core.setAudioDeviceId(ComboBoxMicrophones.SelectedIndex, ComboBoxSpeakers.SelectedIndex)

        End If
        SetKeyString("SYSTEM", "Microphones", ComboBoxMicrophones.SelectedIndex)
        MicrophonesID = ComboBoxMicrophones.SelectedIndex

    End Sub

    ''' <summary>
    ''' The caption acts as the toggle: the first click starts a loopback from the selected
    ''' microphone to the selected speakers, and the next click stops it.
    ''' </summary>
    Private Sub ButtonTestAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestAudio.Click
        If ButtonTestAudio.Text = "Тестирование звука" Then
            _deviceManager.startAudioPlayLoopbackTest(ComboBoxMicrophones.SelectedIndex, ComboBoxSpeakers.SelectedIndex)
            ButtonTestAudio.Text = "Остановить тест"
        Else
            _deviceManager.stopAudioPlayLoopbackTest()
            ButtonTestAudio.Text = "Тестирование звука"
        End If


    End Sub
End Class
