Imports System.Threading
Imports System.Runtime.InteropServices
Imports EvroVik.PortSIP
''' <summary>
''' Main softphone window: it drives a SIP engine through _core, tracks the call in _CallSessions,
''' and shows engine events in ListBoxSIPLog. Two timers run the lifecycle. Timer1 does one-time
''' setup, then registers, plays ring sounds and fetches the balance. Timer2 tears the engine down
''' when flag is 1 and updates the call clock. The shared fields _SIPInited, _SIPLogined, flag and
''' callTyp link the button handlers, the engine callbacks and the timers.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Win32 SetWindowPos, used only by SetFormPosition to switch a window into or out of the
    ''' topmost band.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowPos", CharSet:=CharSet.Auto)> _
    Public Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function
    ''' <summary>
    ''' ANSI winmm sndPlaySound; every caller passes flag 1 (SND_ASYNC), so the click or ring sound
    ''' plays without blocking the UI thread.
    ''' </summary>
    Private Declare Function sndPlaySound Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer

    ''' <summary>
    ''' Backspace for the number box: "123" becomes "12", a single character leaves an empty box,
    ''' and an empty box is left unchanged.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        If TextBoxPhoneNumber.Text.Length = 1 Then
            TextBoxPhoneNumber.Text = ""
        ElseIf TextBoxPhoneNumber.Text.Length > 1 Then
            TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text.Substring(0, TextBoxPhoneNumber.Text.Length - 1)
        End If
    End Sub

    ''' <summary>
    ''' Keypad pattern shared by all twelve dial buttons: append the character to the number box,
    ''' send it as DTMF when a call is up, then play the key's click sound.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "1"
        ' AndAlso skips the session lookup until the engine is initialised. DTMF goes out only
        ' while the current line's session state is set, so digits typed before dialing only edit
        ' the number.
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "1"c)
        End If
        ' The relative path is resolved against the process's current directory, so the sound
        ' folder must sit there.
        sndPlaySound("sound\1.wav", 1)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "2"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "2"c)
        End If
        sndPlaySound("sound\2.wav", 1)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "3"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "3"c)
        End If
        sndPlaySound("sound\3.wav", 1)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "4"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "4"c)
        End If
        sndPlaySound("sound\4.wav", 1)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "5"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "5"c)
        End If
        sndPlaySound("sound\5.wav", 1)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "6"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "6"c)
        End If
        sndPlaySound("sound\6.wav", 1)
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "7"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "7"c)
        End If
        sndPlaySound("sound\7.wav", 1)
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "8"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "8"c)
        End If
        sndPlaySound("sound\8.wav", 1)
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "9"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "9"c)
        End If
        sndPlaySound("sound\9.wav", 1)
    End Sub

    ''' <summary>
    ''' The star key appends "*" and sends '*' as DTMF, but its click sound comes from x.wav, not
    ''' from a file named after the character.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "*"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "*"c)
        End If
        sndPlaySound("sound\x.wav", 1)
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "0"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "0"c)
        End If
        sndPlaySound("sound\0.wav", 1)
    End Sub

    ''' <summary>
    ''' The hash key follows the same pattern and sends '#' as DTMF.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        TextBoxPhoneNumber.Text = TextBoxPhoneNumber.Text + "#"
        If (_SIPInited AndAlso _CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "#"c)
        End If
        sndPlaySound("sound\#.wav", 1)
    End Sub

    ''' <summary>
    ''' On close, ends any call and releases the engine, then writes recent numbers, slider levels
    ''' and window position to the SYSTEM section for Form1_Load and Timer1 to read back.
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SIP_UnRegistr()
        Dim countitem As Integer, i As Integer
        Dim seq As String
        Dim Sn As String
        Dim Value As String

        countitem = TextBoxPhoneNumber.Items.Count
        ' At most ten numbers are kept: with 14 entries in the list, only items 0 to 9 are
        ' written, as Phone0 to Phone9.
        If (countitem > 10) Then countitem = 10
        If (countitem > 0) Then
            i = 0
            For i = 0 To (countitem - 1)
                seq = "SYSTEM"
                Sn = "Phone" & i
                ' TextBoxPhoneNumberAdd inserts new numbers at index 0, so the entries saved are
                ' the ten most recently added distinct numbers.
                Value = TextBoxPhoneNumber.Items(i).ToString
                SetKeyString(seq, Sn, Value)
            Next
        End If


        ' Microphone and Speaker are read back in Timer1's first tick and applied to the audio
        ' devices before the sliders are set.
        seq = "SYSTEM"
        Sn = "Microphone"
        With TrackBarMicrophone
            Value = .Value
            SetKeyString(seq, Sn, Value)
            .Value = Value
        End With
        seq = "SYSTEM"
        Sn = "Speaker"
        With TrackBarSpeaker
            Value = .Value
            SetKeyString(seq, Sn, Value)
            .Value = Value
        End With
        ' Form1_Load restores Top and Left only after checking them against the primary screen
        ' bounds.
        seq = "SYSTEM"
        Sn = "Top"
        Value = Me.Top
        SetKeyString(seq, Sn, Value)
        Me.Top = Value
        seq = "SYSTEM"
        Sn = "Left"
        Value = Me.Left
        SetKeyString(seq, Sn, Value)
        Me.Left = Value
    End Sub

    ''' <summary>
    ''' Setting _SIPLogined enables dialing, hang-up, mute and the SMS dialog, which all return
    ''' early while it is False.
    ''' </summary>
    Public Function onRegisterSuccess(ByVal callbackObject As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        ' Invoke runs the list update on the thread that owns ListBoxSIPLog, so this callback can
        ' safely touch the control.
        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add("Registration succeeded"), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        _SIPLogined = True

        Return 0
    End Function

    ''' <summary>
    ''' Besides logging, sets flag to 1. Timer2 then calls SIP_UnRegister1 and sets flag to 5. On a
    ''' later tick Timer1 sees _SIPInited is False, calls SIP_Registr again and refreshes the
    ''' balance.
    ''' </summary>
    Public Function onRegisterFailure(ByVal callbackObject As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add("Registration failed"), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        _SIPLogined = False
        ' Timer2 releases the engine, not its own callback.
        flag = 1
        Return 0
    End Function

    Public Function onInviteIncoming(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal caller As String, ByVal callerDisplayName As String, ByVal callee As String, ByVal calleeDisplayName As String, ByVal audioCodecName As String, ByVal videoCodecName As String, ByVal hasVideo As Boolean) As Integer
        Dim bCheckSessionBusy As Boolean
        Dim bHasSession As Boolean
        Dim i As Long
        Dim lSessionIDx As Long
        Dim strBuffer As String
        Dim bDoNotDisturb As Boolean
        Dim Auto_Ans As Boolean

        bCheckSessionBusy = False
        'Find an idle session line
        i = 0
        lSessionIDx = 0

        ' callerNum and callTyp are set before the busy check, so even a call rejected as busy
        ' sets callTyp to "In" for the next history entry.
        callerNum = caller

        callTyp = "In"


        Select Case hasVideo
            Case True
                'Do something here if you want handling a video call.
            Case False

        End Select
        '*****************************************************************
        '**
        '** Now handling incoming audio call
        '**
        '******************************************************************
        lSessionIDx = 1

        For i = 1 To 1
            ' A line is free only when it has neither an active session nor a pending incoming
            ' call. Setting RecvCallState reserves it, so a second INVITE arriving meanwhile gets
            ' 486.
            If ((Not _CallSessions(i).GetSessionState()) And (Not _CallSessions(i).GetRecvCallState())) Then
                bCheckSessionBusy = True
                _CallSessions(i).SetRecvCallState(True)

                Exit For

            End If
        Next

        If (Not bCheckSessionBusy) Then
            ' 486 is the SIP "Busy Here" status; the INVITE is refused without touching any line
            ' state.
            _core.rejectCall(sessionId, 486, "Busy here")

            Return 0
        End If

        strBuffer = ""
        bDoNotDisturb = False

        'If do not disturb is turned on, then reject the call
        If (bDoNotDisturb = True) Then
            ' In the DND path, the reserved line is freed with Reset after the rejection, so the
            ' next INVITE can claim it.
            _core.rejectCall(sessionId, 486, "Busy here")

            _CallSessions(i).Reset()
            strBuffer = strBuffer & " Reject the call by DND"
            ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
            ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
            ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))

            Return 0
        End If

        ' Storing the engine's session id on the line lets later callbacks such as onInviteClosed
        ' and onRecvDtmfTone find this line by comparing ids.
        _CallSessions(i).SetSessionId(sessionId)

        'Check whether has other line is calling.
        bHasSession = False

        For lSessionIDx = 1 To 1
            If (_CallSessions(lSessionIDx).GetSessionState()) Then
                bHasSession = True

                Exit For
            End If
        Next

        Auto_Ans = False
        'the Auto-Answer is ON, the INVITE have't replace header
        If (Not bHasSession And Auto_Ans) Then

            ' When auto-answering, RecvCallState is cleared before SessionState is set. This keeps
            ' ButtonDial from answering a second time and makes hang-up terminate the call instead
            ' of rejecting it.
            _CallSessions(i).SetRecvCallState(False)
            _CallSessions(i).SetSessionState(True)
            _core.answerCall(_CallSessions(i).GetSessionId())
            strBuffer = strBuffer & " Answered call by Auto Answer"

            ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
            ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
            ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))

            Return 0
        End If

        ' The normal path: the call stays in the receiving state, Timer1 plays the incoming ring
        ' sound, and Enter or the dial button answers it.
        strBuffer = strBuffer & " Call incoming from "

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))

        ' Display name and caller URI each get their own log line, and either one is skipped when
        ' it is blank after trimming.
        If (Trim(callerDisplayName) <> "") Then
            ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(callerDisplayName), MethodInvoker))
        End If

        If (Trim(caller) <> "") Then
            ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(caller), MethodInvoker))
        End If

        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))

        Return 0
    End Function

    Public Function onInviteTrying(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal caller As String, ByVal callee As String) As Integer
        Dim lSessionIDx As Long
        Dim bFoundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIDx = 0
        bFoundSession = False

        For lSessionIDx = 1 To 1
            If (_CallSessions(lSessionIDx).GetSessionId() = sessionId) Then
                bFoundSession = True

                Exit For

            End If

        Next

        If (Not bFoundSession) Then
            Return 0 'Not found the line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Call is trying..."

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Only logs "Ringing..."; the audible ringback for an outgoing call comes from Timer1, based
    ''' on session and answer state.
    ''' </summary>
    Public Function onInviteRinging(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal hasEarlyMedia As Boolean, ByVal hasVideo As Boolean, ByVal audioCodecName As String, ByVal videoCodecName As String) As Integer
        Dim lSessionIDx As Long
        Dim bFoundSession As Boolean
        Dim strBuffer As String
        'Found the line according the sessionId
        lSessionIDx = 0
        bFoundSession = False

        For lSessionIDx = 1 To 1
            If (_CallSessions(lSessionIDx).GetSessionId() = sessionId) Then
                bFoundSession = True

                Exit For

            End If

        Next

        If (Not bFoundSession) Then
            Return 0 'Not found the line
        End If

        If (hasEarlyMedia <> 0) Then
        End If

        If (hasVideo) Then
        Else
        End If
        strBuffer = ""
        strBuffer = strBuffer & " Ringing..."

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Marks the line both active and answered. The answer state stops Timer1's ringback, makes
    ''' Timer2 show the call time, and makes ButtonDial return immediately.
    ''' </summary>
    Public Function onInviteAnswered(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal hasVideo As Boolean, ByVal statusCode As Integer, ByVal statusText As String, ByVal audioCodecName As String, ByVal videoCodecName As String) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        lSessionIdx = 0
        foundSession = False
        If (hasVideo) Then
        Else
        End If
        'Found the line according the sessionId
        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If
        Next

        If (Not foundSession) Then
            Return 0 'Not found the line
        End If

        _CallSessions(lSessionIdx).SetSessionState(True)
        _CallSessions(lSessionIdx).SetAnswerState(True)

        strBuffer = ""
        strBuffer = strBuffer & " Call established"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Frees the line, then adds a history entry whose tag depends on whether the line reports a
    ''' call time.
    ''' </summary>
    Public Function onInviteFailure(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found the line
        End If

        _CallSessions(lSessionIdx).Reset()

        strBuffer = ""
        strBuffer = strBuffer & " Call failed, "
        strBuffer = strBuffer & statusText
        ' Tag example: callTyp "Out" with an empty call time gives "Out/NA"; a non-empty time
        ' gives "Out/A".
        If _CallSessions(lSessionIdx).GetCallTime = "" Then
            AddCallToHistory(callTyp & "/" & "NA", _CallSessions(lSessionIdx).GetCallTime())
        Else
            AddCallToHistory(callTyp & "/" & "A", _CallSessions(lSessionIdx).GetCallTime())

        End If

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))

        Return 0
    End Function

    ''' <summary>
    ''' Runs when the remote side ends the call. It logs the duration, files the call in history,
    ''' frees the line, and schedules engine teardown and re-registration through flag.
    ''' </summary>
    Public Function onInviteClosed(ByVal callbackObject As Integer, ByVal sessionId As Integer) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        ' The call time is read before Reset, so the log text and history entry carry the
        ' duration, e.g. " Call closed (00:01:23)" for an answered call.
        strBuffer = strBuffer & " Call closed (" & _CallSessions(lSessionIdx).GetCallTime() & ")"
        If _CallSessions(lSessionIdx).GetCallTime = "" Then
            AddCallToHistory(callTyp & "/" & "NA", _CallSessions(lSessionIdx).GetCallTime())
        Else
            AddCallToHistory(callTyp & "/" & "A", _CallSessions(lSessionIdx).GetCallTime())
        End If
        _CallSessions(lSessionIdx).Reset()

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))

        'Send event message, avoid dead lock
        If (_CallSessions(lSessionIdx).GetSessionState()) Then
            _core.terminateCall(_CallSessions(lSessionIdx).GetSessionId())
            _CallSessions(lSessionIdx).Reset()
        End If
        ' flag 1 makes Timer2 run SIP_UnRegister1 on its next tick, after which Timer1 registers
        ' afresh.
        flag = 1
        Return 0
    End Function

    ''' <summary>
    ''' Logs a re-INVITE on the known line; codec and video parameters are not used.
    ''' </summary>
    Public Function onInviteUpdated(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal hasVideo As Boolean, ByVal audioCodecName As String, ByVal videoCodecName As String) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 ' Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Call is updated..."

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 without reacting to the event; the next handler does the same.
    ''' </summary>
    Public Function onInviteUASConnected(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        Return 0
    End Function

    Public Function onInviteUACConnected(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Logs the forwarding target, e.g. "The call has been forward to: sip:200@host".
    ''' </summary>
    Public Function onInviteBeginingForward(ByVal callbackObject As Integer, ByVal forwardingTo As String) As Integer
        Dim text As String
        text = "The call has been forward to: "
        text = text & forwardingTo

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(text), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Logs remote hold for the known line only; no line state changes.
    ''' </summary>
    Public Function onRemoteHold(ByVal callbackObject As Integer, ByVal sessionId As Integer) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Placed on hold by remote party"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Logs the end of remote hold; as with onRemoteHold, no line state changes.
    ''' </summary>
    Public Function onRemoteUnHold(ByVal callbackObject As Integer, ByVal sessionId As Integer) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Take off hold by remote party"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same session-id lookup, with the operands of the comparison reversed.
    ''' </summary>
    Public Function onTransferTrying(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal referTo As String) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (sessionId = _CallSessions(lSessionIdx).GetSessionId()) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Transfer Trying"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    Public Function onTransferRinging(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal hasVideo As Boolean) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (sessionId = _CallSessions(lSessionIdx).GetSessionId()) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Transfer Ringing"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Logs a successful transfer that the remote side started; the line is not reset.
    ''' </summary>
    Public Function onPASVTransferSuccess(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal hasVideo As Boolean) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Transfer succeeded"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    Public Function onPASVTransferFailure(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Transfer failed"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' After a successful transfer, the line is reset, so it is free for a new call and hang-up no
    ''' longer applies to it.
    ''' </summary>
    Public Function onACTVTransferSuccess(ByVal callbackObject As Integer, ByVal sessionId As Integer) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Transfer succeeded, closed the call"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        _CallSessions(lSessionIdx).Reset()
        Return 0
    End Function

    ''' <summary>
    ''' A failed transfer only logs; the line keeps its session so the original call can continue.
    ''' </summary>
    Public Function onACTVTransferFailure(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If

        strBuffer = ""
        strBuffer = strBuffer & " Transfer failed"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Shows the sender and body in a modal MsgBox, e.g. "Received SIP pager message from
    ''' sip:100@host :hello". This callback does not return until the box is closed.
    ''' </summary>
    Public Function onRecvPagerMessage(ByVal callbackObject As Integer, ByVal from As String, ByVal fromDisplayName As String, ByVal message As System.Text.StringBuilder) As Integer
        Dim strBuffer As String
        strBuffer = "Received SIP pager message from "
        strBuffer += from
        strBuffer += " :"
        strBuffer += message.ToString()

        MsgBox(strBuffer)
        Return 0

    End Function

    Public Function onSendPagerMessageSuccess(ByVal callbackObject As Integer, ByVal caller As String, ByVal callerDisplayName As String, ByVal callee As String, ByVal calleeDisplayName As String) As Integer
        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add("Send pager message succeeded"), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Logs a fixed failure text; the status code and text are not shown.
    ''' </summary>
    Public Function onSendPagerMessageFailure(ByVal callbackObject As Integer, ByVal caller As String, ByVal callerDisplayName As String, ByVal callee As String, ByVal calleeDisplayName As String, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add("Send pager message failure"), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    Public Function onArrivedSignaling(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal signaling As System.Text.StringBuilder) As Integer

        Return 0
    End Function

    ''' <summary>
    ''' Logs, for example, "100 has voice message"; the message counts do not appear in the text.
    ''' </summary>
    Public Function onWaitingVoiceMessage(ByVal callbackObject As Integer, ByVal messageAccount As String, ByVal urgentNewMessageCount As Integer, ByVal urgentOldMessageCount As Integer, ByVal newMessageCount As Integer, ByVal oldMessageCount As Integer) As Integer
        Dim strBuffer As String

        strBuffer = messageAccount
        strBuffer = strBuffer & " has voice message"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    Public Function onWaitingFaxMessage(ByVal callbackObject As Integer, ByVal messageAccount As String, ByVal urgentNewMessageCount As Integer, ByVal urgentOldMessageCount As Integer, ByVal newMessageCount As Integer, ByVal oldMessageCount As Integer) As Integer
        Dim strBuffer As String

        strBuffer = messageAccount
        strBuffer = strBuffer & " has FAX message"

        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    ''' <summary>
    ''' Logs a received DTMF digit for the known line, mapping the engine's numeric tone code to a
    ''' keypad character.
    ''' </summary>
    Public Function onRecvDtmfTone(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal tone As Integer) As Integer
        Dim buffer As String
        Dim lSessionIdx As Long
        Dim foundSession As Boolean
        Dim strBuffer As String

        'Found the line according the sessionId
        lSessionIdx = 0
        foundSession = False

        For lSessionIdx = 1 To 1
            If (_CallSessions(lSessionIdx).GetSessionId() = sessionId) Then
                foundSession = True

                Exit For

            End If

        Next

        If (Not foundSession) Then
            Return 0 'Not found this line
        End If


        buffer = tone.ToString()
        ' Tone code 10 is shown as "*" and 11 as "#"; any other code is shown as its number, so
        ' tone 5 logs "Received DTMF tone: 5".
        If (tone = "10") Then
            buffer = "*"
        End If
        If (tone = "11") Then
            buffer = "#"
        End If


        strBuffer = "Received DTMF tone: "
        strBuffer = strBuffer & buffer
        ListBoxSIPLog.Invoke(DirectCast(Sub() Me.ListBoxSIPLog.Items.Add(strBuffer), MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = Me.ListBoxSIPLog.Items.Count - 1, MethodInvoker))
        ListBoxSIPLog.Invoke(DirectCast(Function() Me.ListBoxSIPLog.SelectedIndex = -1, MethodInvoker))
        Return 0
    End Function

    Public Function onPresenceRecvSubscribe(ByVal callbackObject As Integer, ByVal subscribeId As Integer, ByVal from As String, ByVal fromDisplayName As String, ByVal subject As String) As Integer

        Return 0
    End Function

    Public Function onPresenceOnline(ByVal callbackObject As Integer, ByVal from As String, ByVal fromDisplayName As String, ByVal stateText As String) As Integer

        Return 0
    End Function

    Public Function onPresenceOffline(ByVal callbackObject As Integer, ByVal from As String, ByVal fromDisplayName As String) As Integer

        Return 0
    End Function

    ''' <summary>
    ''' Shows the whole OPTIONS message text in a modal MsgBox.
    ''' </summary>
    Public Function onRecvOptions(ByVal callbackObject As Integer, ByVal optionsMessage As System.Text.StringBuilder) As Integer
        Dim strBuffer As String
        strBuffer = "Received an OPTIONS message: "
        strBuffer += optionsMessage.ToString()

        MsgBox(strBuffer)
        Return 0
    End Function

    Public Function onRecvInfo(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal infoMessage As System.Text.StringBuilder) As Integer
        Dim i As Integer
        Dim bHasSession As Boolean

        Dim strBuffer As String

        'Check whether has other line is calling.
        bHasSession = False

        For i = 1 To 1
            If (_CallSessions(i).GetSessionId() = sessionId) Then
                bHasSession = True

                Exit For
            End If
        Next

        If (Not bHasSession) Then
            Return 0
        End If

        strBuffer = ""
        strBuffer += " "
        strBuffer += infoMessage.ToString()

        MsgBox(strBuffer)

        Return 0
    End Function

    ''' <summary>
    ''' The same check applies to in-dialog MESSAGE requests: bodies for other sessions are ignored.
    ''' </summary>
    Public Function onRecvMessage(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal message As System.Text.StringBuilder) As Integer
        Dim bHasSession As Boolean
        Dim i As Integer
        Dim strBuffer As String

        'Check whether has other line is calling.
        bHasSession = False

        For i = 1 To 1
            If (_CallSessions(i).GetSessionId() = sessionId) Then
                bHasSession = True

                Exit For

            End If
        Next

        If (Not bHasSession) Then
            Return 0
        End If

        strBuffer = ""
        strBuffer += " "
        strBuffer += message.ToString()
        MsgBox(strBuffer)


        Return 0

    End Function

    Public Function onPlayAviFileFinished(ByVal callbackObject As IntPtr, ByVal fileName As String) As Integer

        Return 0
    End Function

    Public Function onPlayWaveFileFinished(ByVal callbackObject As IntPtr, ByVal fileName As String) As Integer

        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 for every stream type; the data buffer is marshalled with a fixed size of 3584
    ''' bytes.
    ''' </summary>
    Public Function onAudioRawCallback(ByVal callbackObject As IntPtr, ByVal streamType As Integer, <MarshalAs(UnmanagedType.LPArray, SizeConst:=3584)> ByVal data() As Byte, ByVal dataLength As Integer) As Integer
        If (streamType = 1) Then
        End If
        If (streamType = 2) Then
            Return 0
        End If
        If (streamType = 3) Then
        End If

        Return 0
    End Function

    Public Function onVideoRawCallback(ByVal callbackObject As IntPtr, ByVal sessionId As Integer, ByVal width As Integer, ByVal height As Integer, <MarshalAs(UnmanagedType.LPArray, SizeConst:=2864800)> ByVal data() As Byte, ByVal dataLength As Integer) As Integer
        Dim lineIndex As Long
        Dim foundSession As Boolean

        If (sessionId = 0) Then
        Else

            'find out the session
            lineIndex = 0
            foundSession = False

            For lineIndex = 1 To 1
                If (_CallSessions(lineIndex).GetSessionId() = sessionId) Then
                    foundSession = True

                    Exit For

                End If

            Next

            If (Not foundSession) Then
                Return 0
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds the engine's audio codec list in preference order and enables RFC 2833 DTMF.
    ''' ButtonDial calls it when the engine reports an empty codec list.
    ''' </summary>
    Private Sub InitDefaultAudioCodecs()
        If (Not _SIPInited) Then
            Return
        End If

        _core.clearAudioCodec()

        ' G711 decides where G729 goes: with it False the order is G729, PCMA, PCMU, iLBC, G723,
        ' DTMF; with it True, G729 moves after PCMU.
        If (Not G711) Then
            _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_G729)
        End If

        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_PCMA)
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_PCMU)
        If (G711) Then
            _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_G729)
        End If
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_ILBC)
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_G723)
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_DTMF)
        ' 101 is the RTP payload type used for RFC 2833 telephone events, the same value
        ' InitSettings uses.
        _core.enableDTMFOfRFC2833(101)
    End Sub

    ''' <summary>
    ''' Applies DTMF and audio-processing options. Like every configurator here, it returns early
    ''' unless _SIPInited is True, so it must run after a successful initialize.
    ''' </summary>
    Private Sub InitSettings()
        If (Not _SIPInited) Then
            Return
        End If

        'default use RFC2833 send DTMF
        ' it must been setting before the call was create.
        _core.enableDTMFOfRFC2833(101)

        'dtmfSamples, the DTMF duration time
        _core.setDtmfSamples(160)

        'Echo cancellation
        _core.enableAEC(True)

        'Set Voice Activity Detection
        _core.enableVAD(False)

        'Set Comfort Noise Generator
        _core.enableCNG(True)

        'Auto Adjust Microphone Gain
        _core.enableAGC(True)

    End Sub

    ''' <summary>
    ''' The policy is always SRTP_POLICY_NONE, so media is sent as plain RTP.
    ''' </summary>
    Private Sub SetSRTPType()
        Dim type As SRTP_POLICY

        If (Not _SIPInited) Then
            Return
        End If

        type = SRTP_POLICY.SRTP_POLICY_NONE

        type = SRTP_POLICY.SRTP_POLICY_NONE
        _core.setSrtpPolicy(type)
    End Sub

    ''' <summary>
    ''' Sets a fixed QCIF video resolution once the engine is initialised.
    ''' </summary>
    Private Sub SetVideoResolution()
        Dim vr As VIDEO_RESOLUTION

        If (Not _SIPInited) Then
            Return
        End If

        vr = VIDEO_RESOLUTION.VIDEO_QCIF

        vr = VIDEO_RESOLUTION.VIDEO_QCIF
        _core.setVideoResolution(vr)
    End Sub

    ''' <summary>
    ''' Sets a fixed level-5 video quality once the engine is initialised.
    ''' </summary>
    Private Sub SetVideoQuality()
        Dim sq As VIDEO_QUALITY

        If (Not _SIPInited) Then
            Return
        End If
        sq = VIDEO_QUALITY.VIDEO_QUALITY_LEVEL5

        sq = VIDEO_QUALITY.VIDEO_QUALITY_LEVEL5
        _core.setVideoQuality(sq)
    End Sub

    Private Sub SIPUnRegister()
        Dim i As Integer
        If (Not _SIPInited) Then
            Return
        End If
        For i = 1 To 1
            ' A call still ringing in is rejected with 486; an active or outgoing one is
            ' terminated. Either way the line is reset afterwards.
            If (_CallSessions(i).GetRecvCallState()) Then
                _core.rejectCall(_CallSessions(i).GetSessionId(), 486, "Busy here")
            ElseIf (_CallSessions(i).GetSessionState()) Then
                _core.terminateCall(_CallSessions(i).GetSessionId())
            End If

            _CallSessions(i).Reset()

        Next


        ' Unregistering is attempted only after onRegisterSuccess has set _SIPLogined, and the
        ' flag is cleared straight away.
        If (_SIPLogined) Then
            _core.unRegisterServer()
            _SIPLogined = False
        End If

        If (_SIPInited) Then
            _core.unInitialize()
            _core.releaseCallbackHandlers()
            _SIPInited = False
        End If
        ' Clearing the log is the only difference from SIP_UnRegister1.
        ListBoxSIPLog.Items.Clear()

    End Sub
    ''' <summary>
    ''' The same teardown as SIPUnRegister but keeps the log. Timer2 uses it for the automatic
    ''' reconnect after a call, so earlier log lines stay visible.
    ''' </summary>
    Private Sub SIP_UnRegister1()
        Dim i As Integer
        If (Not _SIPInited) Then
            Return
        End If
        For i = 1 To 1
            If (_CallSessions(i).GetRecvCallState()) Then
                _core.rejectCall(_CallSessions(i).GetSessionId(), 486, "Busy here")
            ElseIf (_CallSessions(i).GetSessionState()) Then
                _core.terminateCall(_CallSessions(i).GetSessionId())
            End If

            _CallSessions(i).Reset()

        Next


        If (_SIPLogined) Then
            _core.unRegisterServer()
            _SIPLogined = False
        End If

        If (_SIPInited) Then
            _core.unInitialize()
            _core.releaseCallbackHandlers()
            _SIPInited = False
        End If

    End Sub
    ''' <summary>
    ''' Variant of SIP_Registr that does not select audio devices before initialize. On
    ''' registerServer failure it undoes the engine setup itself rather than calling SIPUnRegister.
    ''' </summary>
    Public Sub SIP_Registr1()
        Dim LocalIPAddress As System.Text.StringBuilder
        Dim transType As TRANSPORT_TYPE
        Dim userDomain As String
        Dim sipServerPort As Integer
        Dim stunHost As String
        Dim stunPort As Integer

        If (_SIPInited) Then
            Return
        End If

        If (_SIPLogined) Then
            Return
        End If

        stunPort = 0
        stunHost = ""
        ' With UseSTUNServer set, a fixed STUN host on the standard STUN port 3478 is passed;
        ' otherwise the host is blank and the port is 0.
        If (UseSTUNServer) Then
            stunHost = "203.0.113.10"
            stunPort = 3478
        End If


        LocalIPAddress = New System.Text.StringBuilder()
        ' Setting Length to 64 makes room in the buffer, which getLocalIP fills with the address
        ' of adapter 0; 64 matches the capacity passed to it.
        LocalIPAddress.Length = 64
        ' Get the IP address of first NIC adapter, it's only for Windows Desktop.
        ' If you are Windows Phone, please use the local IP address.
        _deviceManager.getLocalIP(0, LocalIPAddress, 64)

        transType = TRANSPORT_TYPE.TRANSPORT_UDP

        userDomain = ""

        sipServerPort = 0


        ' A new engine object is created on every registration attempt. Its callback handlers are
        ' created before initialize and released on each failure path below.
        _core = New PortSIPCore(0, Me)
        _core.createCallbackHandlers()

        Dim ret As Boolean
        ' Initialzie the SDK
        ' Because we set SRTP to configurable, so we don't specific srtpType here
        ret = _core.initialize(transType, PORTSIP_LOG_LEVEL.PORTSIP_LOG_NONE, 1, _
                               UserName, DisplayName, UserName, Password, "SIP-System v. 2.04", LocalIPAddress.ToString(), LocalSIPPort, "voip-provider.example", "voip-provider.example", SIPPort, userDomain, sipServerPort, stunHost, stunPort)
        If (Not ret) Then
            _core.releaseCallbackHandlers()
            MsgBox("initialize failed")

            Return

        End If
        ' _SIPInited must be set before the calls below, because SetSRTPType, UpdateAudioCodecs
        ' and InitSettings all return at once while it is False.
        _SIPInited = True

        SetSRTPType()

        _core.setLicenseKey("PORTSIP_TEST_LICENSE")

        _core.enableAEC(True)

        UpdateAudioCodecs()
        InitSettings()

        ' Register on your SIP server
        ' After success, the onRegisterSuccess event is called, otherwise the onRegisterFailure be called
        If (Not _core.registerServer(3600)) Then
            _SIPInited = False
            _core.unInitialize()
            _core.releaseCallbackHandlers()
            MsgBox("registerServer failed")

            Return

        End If


    End Sub
    ''' <summary>
    ''' Builds the same codec list as InitDefaultAudioCodecs but leaves DTMF mode to InitSettings,
    ''' which the registration code calls right after it.
    ''' </summary>
    Private Sub UpdateAudioCodecs()
        If (Not _SIPInited) Then
            Return
        End If

        _core.clearAudioCodec()

        If (Not G711) Then
            _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_G729)
        End If

        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_PCMA)
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_PCMU)
        If (G711) Then
            _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_G729)
        End If
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_ILBC)
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_G723)
        _core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_DTMF)

    End Sub


    ''' <summary>
    ''' Restricts video to H.264 once the engine is initialised.
    ''' </summary>
    Private Sub UpdateVideoCodecs()
        If (Not _SIPInited) Then
            Return
        End If

        _core.clearVideoCodec()

        _core.addVideoCodec(VIDEOCODEC_TYPE.VIDEOCODEC_H264)

    End Sub


    ''' <summary>
    ''' KeyPreview is turned on in Form1_Load, so the form sees every key before the focused control
    ''' does.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' With focus elsewhere, digit keys go through the dial-button handlers, which append the
        ' digit, send DTMF and click, and Backspace goes through Button13.
        If Not TextBoxPhoneNumber.Focused Then
            Select Case e.KeyCode
                Case Keys.NumPad0, Keys.D0

                    Button11_Click(New Object, New EventArgs)
                Case Keys.NumPad1, Keys.D1

                    Button1_Click(New Object, New EventArgs)

                Case Keys.NumPad2, Keys.D2

                    Button2_Click(New Object, New EventArgs)

                Case Keys.NumPad3, Keys.D3

                    Button3_Click(New Object, New EventArgs)

                Case Keys.NumPad4, Keys.D4

                    Button4_Click(New Object, New EventArgs)

                Case Keys.NumPad5, Keys.D5
                    Button5_Click(New Object, New EventArgs)

                Case Keys.NumPad6, Keys.D6

                    Button6_Click(New Object, New EventArgs)

                Case Keys.NumPad7, Keys.D7

                    Button7_Click(New Object, New EventArgs)

                Case Keys.NumPad8, Keys.D8

                    Button8_Click(New Object, New EventArgs)

                Case Keys.NumPad9, Keys.D9

                    Button9_Click(New Object, New EventArgs)

                Case Keys.Back

                    Button13_Click(New Object, New EventArgs)
            End Select
        Else
            ' With focus in the number box, the box inserts the typed digit itself, so this branch
            ' only sends DTMF and plays the click. That avoids a double append.
            Select Case e.KeyCode
                Case Keys.NumPad0, Keys.D0
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "0"c)
                    End If
                    sndPlaySound("sound\0.wav", 1)
                Case Keys.NumPad1, Keys.D1
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "1"c)
                    End If
                    sndPlaySound("sound\1.wav", 1)
                Case Keys.NumPad2, Keys.D2
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "2"c)
                    End If
                    sndPlaySound("sound\2.wav", 1)
                Case Keys.NumPad3, Keys.D3
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "3"c)
                    End If
                    sndPlaySound("sound\3.wav", 1)
                Case Keys.NumPad4, Keys.D4
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "4"c)
                    End If
                    sndPlaySound("sound\4.wav", 1)
                Case Keys.NumPad5, Keys.D5
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "5"c)
                    End If
                    sndPlaySound("sound\5.wav", 1)
                Case Keys.NumPad6, Keys.D6
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "6"c)
                    End If
                    sndPlaySound("sound\6.wav", 1)
                Case Keys.NumPad7, Keys.D7
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "7"c)
                    End If
                    sndPlaySound("sound\7.wav", 1)
                Case Keys.NumPad8, Keys.D8
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "8"c)
                    End If
                    sndPlaySound("sound\8.wav", 1)
                Case Keys.NumPad9, Keys.D9
                    If (_SIPInited And _
                      _CallSessions(_CurrentlyLine).GetSessionState()) Then
                        _core.sendDtmf(_CallSessions(_CurrentlyLine).GetSessionId(), "9"c)
                    End If
                    sndPlaySound("sound\9.wav", 1)
            End Select
        End If
        ' Enter dials or answers, Escape hangs up, and Delete clears the number, whichever control
        ' has focus.
        Select Case e.KeyCode
            Case Keys.Enter

                ButtonDial_Click(New Object, New EventArgs)
            Case Keys.Escape
                ButtonHangUp_Click(New Object, New EventArgs)
            Case Keys.Delete

                TextBoxPhoneNumber.Text = ""
        End Select


    End Sub

    ''' <summary>
    ''' Restores recent numbers, window position and option flags from the SYSTEM section, then
    ''' starts the timers. Engine setup and registration are left to Timer1.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Mono raises Load again for each new window that ShowInTaskbar makes; Timer2 runs once it has run.
        If Timer2.Enabled Then Exit Sub
        LoadINI()
        LinkLabel1.Text = "http://softphone-vendor.example"
        Me.Text = "SIP-System"
        Timer1.Interval = 500
        Timer1.Enabled = True
        Timer2.Enabled = True
        Timer2.Interval = 500
        Dim rn As New Random
        ' Random.Next excludes its upper bound, so the local SIP port is between 5000 and 8999,
        ' e.g. 1234 + 4000 = 5234.
        LocalSIPPort = rn.Next(1000, 5000) + 4000
        Me.KeyPreview = True
        Dim i As Integer
        Dim seq As String
        Dim Sn As String
        Dim Top As Integer
        Dim Left As Integer

        ' Reads Phone0 up to Phone10, stopping at the first blank entry, so a gap hides any later
        ' saved numbers.
        For i = 0 To 10
            seq = "SYSTEM"
            Sn = "Phone" & i
            If Trim(GetKeyStr(seq, Sn)) = "" Then Exit For

            TextBoxPhoneNumber.Items.Add(GetKeyStr("SYSTEM", "Phone" & i))
        Next
        seq = "SYSTEM"
        Sn = "Top"
        Top = Val(GetKeyStr(seq, Sn))
        seq = "SYSTEM"
        Sn = "Left"
        Left = Val(GetKeyStr(seq, Sn))
        ' The saved position is used only when it is non-negative and at least 100 pixels inside
        ' the primary screen: on a 1920-wide screen, Left 1850 fails because 1920 > 1950 is false.
        If (Screen.PrimaryScreen.Bounds.Width > Left + 100) And (Screen.PrimaryScreen.Bounds.Height > Top + 100) And (Left >= 0) And (Top >= 0) Then
            Me.Top = Top
            Me.Left = Left
        End If

        seq = "SYSTEM"
        Sn = "StandartSIPPort"
        ' StandartSIPPort set to "True" selects SIP port 5060; otherwise SIPPort keeps its
        ' existing value.
        If GetKeyStr(seq, Sn) = "True" Then SIPPort = 5060
        seq = "SYSTEM"
        Sn = "G711"
        ' Only the exact text "True" turns an option on; any other stored value leaves the
        ' default.
        If GetKeyStr(seq, Sn) = "True" Then G711 = True
        seq = "SYSTEM"
        Sn = "UseSTUN"
        If GetKeyStr(seq, Sn) = "True" Then
            UseSTUNServer = True
        End If

        seq = "SYSTEM"
        Sn = "NotUseUpdate"
        If GetKeyStr(seq, Sn) = "True" Then
            UseUpdate = False
        End If

        seq = "SYSTEM"
        Sn = "SetTop"
        If GetKeyStr(seq, Sn) = "True" Then
            SetTOP = True
            ' With SetTop on, the main window is made topmost at once, and every dialog opened
            ' later temporarily takes over the topmost band.
            SetFormPosition(CType(Me.Handle, Long), True)
        End If

        NotifyIcon1.BalloonTipText = "Программный телефон"
        NotifyIcon1.BalloonTipTitle = "SIP-System v.2.04"
        NotifyIcon1.Icon = Me.Icon
        NotifyIcon1.Text = "SIP-System v.2.04"
        seq = "SYSTEM"
        Sn = "SysTray"
        ' With SysTray on, the tray icon is shown and Timer2 hides the window from the taskbar
        ' whenever it is minimised.
        If GetKeyStr(seq, Sn) = "True" Then
            NotifyIcon1.Visible = True
            SysTray = True
        Else
            NotifyIcon1.Visible = False
            SysTray = False
        End If

        seq = "SYSTEM"
        Sn = "Minimize"
        If GetKeyStr(seq, Sn) = "True" Then
            Me.WindowState = FormWindowState.Minimized
            SetMinimize = True
        Else
            Me.WindowState = FormWindowState.Normal
            SetMinimize = False
        End If
        seq = "SYSTEM"
        Sn = "Password"
        ' With no stored password, the window is forced to Normal, overriding the Minimize option,
        ' so the login dialog from Timer1 is not hidden.
        If Trim(GetKeyStr(seq, Sn)) = "" Then
            Me.WindowState = FormWindowState.Normal
        End If
        Label1.Text = "v.2.04"


        ' flag 10 matches neither 1 nor 5, so neither timer acts on it until a call or
        ' registration failure sets it.
        flag = 10

    End Sub
    ''' <summary>
    ''' Initialises the engine with the stored account and registers it; the result arrives in
    ''' onRegisterSuccess or onRegisterFailure. Timer1 calls this whenever credentials exist and
    ''' _SIPInited is False.
    ''' </summary>
    Public Sub SIP_Registr()
        Dim LocalIPAddress As System.Text.StringBuilder
        Dim transType As TRANSPORT_TYPE
        Dim userDomain As String
        Dim sipServerPort As Integer
        Dim stunHost As String
        Dim stunPort As Integer

        If (_SIPInited) Then
            Return
        End If

        If (_SIPLogined) Then
            Return
        End If

        stunPort = 0
        stunHost = ""
        If (UseSTUNServer) Then
            stunHost = "203.0.113.10"
            stunPort = 3478
        End If


        LocalIPAddress = New System.Text.StringBuilder()
        LocalIPAddress.Length = 64
        ' Get the IP address of first NIC adapter, it's only for Windows Desktop.
        ' If you are Windows Phone, please use the local IP address.
        _deviceManager.getLocalIP(0, LocalIPAddress, 64)

        transType = TRANSPORT_TYPE.TRANSPORT_UDP

        userDomain = ""
        sipServerPort = 0
        _core = New PortSIPCore(0, Me)

        ' The microphone and speaker IDs come from Timer1's first tick; they are applied before
        ' initialize and again before each answer or call.
        _core.setAudioDeviceId(MicrophonesID, SpeakersID)
        _core.createCallbackHandlers()

        Dim ret As Boolean
        ' Initialzie the SDK
        ' Because we set SRTP to configurable, so we don't specific srtpType here
        ret = _core.initialize(transType, PORTSIP_LOG_LEVEL.PORTSIP_LOG_NONE, 1, _
                               UserName, DisplayName, UserName, Password, "SIP-System v.2.04", LocalIPAddress.ToString(), LocalSIPPort, "voip-provider.example", "voip-provider.example", SIPPort, userDomain, sipServerPort, stunHost, stunPort)
        ' On failure, _SIPInited stays False, so Timer1 calls this method again on its next
        ' 5-second tick and shows the message again.
        If (Not ret) Then
            _core.releaseCallbackHandlers()
            MsgBox("initialize failed")
            Return
        End If
        _SIPInited = True

        ' Before register to SIP server need to setting SDK by some options when the _SIPInited == true
        SetSRTPType()
        _core.setLicenseKey("PORTSIP_TEST_LICENSE")
        _core.enableAEC(True)
        UpdateAudioCodecs()
        InitSettings()
        ' Here _SIPInited is cleared before SIPUnRegister runs, so that call returns at its first
        ' check and the log is kept.
        If (Not _core.registerServer(3600)) Then
            _SIPInited = False
            _core.unInitialize()
            _core.releaseCallbackHandlers()
            MsgBox("registerServer failed")
            SIPUnRegister()
            Return
        End If
    End Sub

    ''' <summary>
    ''' Public entry for teardown, used by Form1_FormClosed; it does nothing unless the engine is
    ''' initialised.
    ''' </summary>
    Public Sub SIP_UnRegistr()
        If (Not _SIPInited) Then

            Return
        End If
        SIPUnRegister()

    End Sub

    ''' <summary>
    ''' Answers a ringing incoming call, or places an outgoing call to the cleaned-up number in the
    ''' box. It needs both an initialised engine and a successful registration.
    ''' </summary>
    Public Sub ButtonDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDial.Click
        Dim phoneNumber As String
        Dim bSendSDP As Boolean
        Dim lSessionId As Long
        Dim strBuffer As String

        If (Not _SIPInited) Or Not _SIPLogined Then
            Return
        End If

        ' Once a call is answered, dial does nothing, so pressing Enter during a call cannot start
        ' a second one.
        If (_CallSessions(_CurrentlyLine).GetAnswerState()) Then
            Return
        End If

        ' Answer path: the line moves from receiving to active and answered before answerCall, so
        ' Timer1 stops the ring sound on its next tick.
        If (_CallSessions(_CurrentlyLine).GetRecvCallState()) Then
            _core.setAudioDeviceId(MicrophonesID, SpeakersID)

            sndPlaySound("sound\a.wav", 1)
            _CallSessions(_CurrentlyLine).SetRecvCallState(False)
            _CallSessions(_CurrentlyLine).SetSessionState(True)
            _CallSessions(_CurrentlyLine).SetAnswerState(True)

            _core.answerCall(_CallSessions(_CurrentlyLine).GetSessionId())

            strBuffer = ""
            strBuffer = strBuffer & " Call established"
            ListBoxSIPLog.Items.Add(strBuffer)
            Return
        End If


        ' The number is only checked for emptiness after the answer path, so an incoming call can
        ' be answered with an empty box.
        If (TextBoxPhoneNumber.Text.Length <= 0) Then
            Return
        End If

        ' The line must be idle; an outgoing call still ringing has SessionState set, which blocks
        ' a second dial.
        If (_CallSessions(_CurrentlyLine).GetSessionState() Or _CallSessions(_CurrentlyLine).GetRecvCallState()) Then
            Return
        End If

        ' Dashes and spaces are removed and the result trimmed: "8-800 555" becomes "8800555".
        phoneNumber = Trim(TextBoxPhoneNumber.Text.Replace("-", "").Replace(" ", ""))

        'Check whether has #/* at end.
        If (Len(phoneNumber) > 1) Then
            ' One trailing "*" and then one trailing "#" are dropped: "123#*" becomes "123", while
            ' "123*#" becomes "123*".
            If (phoneNumber.Substring(Len(phoneNumber) - 1) = "*") Then
                phoneNumber = phoneNumber.Substring(0, Len(phoneNumber) - 1)
            End If

            If (phoneNumber.Substring(Len(phoneNumber) - 1) = "#") Then
                phoneNumber = phoneNumber.Substring(0, Len(phoneNumber) - 1)
            End If
        End If

        ' Only the cleaned number goes into the drop-down history, and only if that exact text is
        ' not already there.
        Call TextBoxPhoneNumberAdd(phoneNumber)
        callerNum = phoneNumber
        callTyp = "Out"


        ' If the codec list is empty, the default list is loaded first, because the call needs at
        ' least one codec.
        If (_core.isAudioCodecEmpty()) Then
            ' No audio codec
            InitDefaultAudioCodecs()
        End If
        bSendSDP = True

        _core.setAudioDeviceId(MicrophonesID, SpeakersID)

        sndPlaySound("sound\w.wav", 1)

        ' The engine returns a session id; zero or a negative value means the call was not started
        ' and the line stays idle.
        lSessionId = _core.call(phoneNumber, bSendSDP)

        If (lSessionId <= 0) Then
            ListBoxSIPLog.Items.Add("Call failed")
            With ListBoxSIPLog
                .SelectedIndex = .Items.Count - 1
                .SelectedIndex = -1
            End With
            Return
        End If
        _CallSessions(_CurrentlyLine).SetSessionId(lSessionId)
        ' Only SessionState is set here; the answer state waits for onInviteAnswered, and until
        ' then Timer1 plays the ringback sound.
        _CallSessions(_CurrentlyLine).SetSessionState(True)

        strBuffer = ""
        strBuffer = strBuffer & " Calling..."
        ListBoxSIPLog.Items.Add(strBuffer)
        With ListBoxSIPLog
            .SelectedIndex = .Items.Count - 1
            .SelectedIndex = -1
        End With
    End Sub

    Private Sub ButtonHangUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHangUp.Click
        Dim strBuffer As String

        If (Not _SIPInited) Or Not _SIPLogined Then
            Return
        End If
        sndPlaySound("sound\h.wav", 1)
        TextBoxPhoneNumber.Text = ""

        ' A call still ringing in is always filed as callTyp plus "/NA" and refused with 486.
        If (_CallSessions(_CurrentlyLine).GetRecvCallState()) Then

            AddCallToHistory(callTyp & "/" & "NA", _CallSessions(_CurrentlyLine).GetCallTime())

            _core.rejectCall(_CallSessions(_CurrentlyLine).GetSessionId(), 486, "Busy here")
            _CallSessions(_CurrentlyLine).Reset()

            strBuffer = ""
            strBuffer = strBuffer & " Rejected call"
            ListBoxSIPLog.Items.Add(strBuffer)
            With ListBoxSIPLog
                .SelectedIndex = .Items.Count - 1
                .SelectedIndex = -1
            End With
            flag = 1
        ElseIf (_CallSessions(_CurrentlyLine).GetSessionState()) Then
            _core.terminateCall(_CallSessions(_CurrentlyLine).GetSessionId())

            strBuffer = ""

            ' A non-empty call time means the call was answered: it is logged with the duration
            ' and filed as "/A", e.g. "In/A".
            If _CallSessions(_CurrentlyLine).GetCallTime <> "" Then
                strBuffer = strBuffer & " Hang up (" & _CallSessions(_CurrentlyLine).GetCallTime() & ")"
                AddCallToHistory(callTyp & "/" & "A", _CallSessions(_CurrentlyLine).GetCallTime())
            Else
                strBuffer = strBuffer & " Hang up"
                AddCallToHistory(callTyp & "/" & "NA", _CallSessions(_CurrentlyLine).GetCallTime())
            End If

            ListBoxSIPLog.Items.Add(strBuffer)
            With ListBoxSIPLog
                .SelectedIndex = .Items.Count - 1
                .SelectedIndex = -1
            End With

            _CallSessions(_CurrentlyLine).Reset()

            flag = 1
        End If
    End Sub

    ''' <summary>
    ''' Applies the slider level to the speaker device and saves it at once. Because ValueChanged
    ''' also fires when Timer1 sets the slider, the restored level is written back too.
    ''' </summary>
    Private Sub TrackBarSpeaker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarSpeaker.ValueChanged
        _deviceManager.setAudioOutputVolume(SpeakersID, TrackBarSpeaker.Value)
        Dim seq As String
        Dim Sn As String
        Dim Value As String
        seq = "SYSTEM"
        Sn = "Speaker"
        With TrackBarSpeaker
            Value = .Value
            SetKeyString(seq, Sn, Value)
            .Value = Value
        End With
    End Sub

    ''' <summary>
    ''' The microphone slider works the same way: each change sets the input volume of MicrophonesID
    ''' and saves the Microphone key.
    ''' </summary>
    Private Sub TrackBarMicrophone_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarMicrophone.ValueChanged
        _deviceManager.setAudioInputVolume(MicrophonesID, TrackBarMicrophone.Value)
        Dim seq As String
        Dim Sn As String
        Dim Value As String
        seq = "SYSTEM"
        Sn = "Microphone"
        With TrackBarMicrophone
            Value = .Value
            SetKeyString(seq, Sn, Value)
            .Value = Value
        End With
    End Sub

    Private Sub ListBoxSIPLog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxSIPLog.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' The button's FlatStyle holds the mute state: Standard means live and Flat means muted. The
    ''' microphone slider is disabled while muted.
    ''' </summary>
    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        If Not _SIPInited Or Not _SIPLogined Then Exit Sub
        If Button17.FlatStyle = Windows.Forms.FlatStyle.Standard Then
            _core.muteMicrophone(True)
            Button17.FlatStyle = Windows.Forms.FlatStyle.Flat
            TrackBarMicrophone.Enabled = False
        Else
            _core.muteMicrophone(False)
            Button17.FlatStyle = Windows.Forms.FlatStyle.Standard
            TrackBarMicrophone.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Opens the SMS dialog with the current number filled in. With SetTOP on, topmost status moves
    ''' to the dialog while it is open and returns to the main window afterwards.
    ''' </summary>
    Public Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        If Not _SIPInited Or Not _SIPLogined Then Exit Sub
        sndPlaySound("sound\r.wav", 1)
        SMSDialog.NumB.Text = TextBoxPhoneNumber.Text
        If SetTOP = True Then
            SetFormPosition(CType(Me.Handle, Long), False)
            SetFormPosition(CType(SMSDialog.Handle, Long), True)
        End If
        SMSDialog.ShowDialog(Me)
        If SetTOP = True Then
            SetFormPosition(CType(SMSDialog.Handle, Long), False)
            SetFormPosition(CType(Me.Handle, Long), True)
        End If

    End Sub

    ''' <summary>
    ''' Opens the page with the system's default handler; any failure, such as no registered
    ''' handler, is ignored.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://softphone-vendor.example")
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the account dialog only while the line is idle. Afterwards the display name and SIPID
    ''' label are set from whatever UserName holds then.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        If _CallSessions(_CurrentlyLine).GetSessionState() Or _CallSessions(_CurrentlyLine).GetRecvCallState() Then
            Exit Sub
        End If
        sndPlaySound("sound\r.wav", 1)
        Dialog1.Top = Me.Top + 100
        Dialog1.Left = Me.Left
        Dialog1.TextBox1.Text = UserName
        Dialog1.TextBox2.Text = Password
        If SetTOP = True Then SetFormPosition(CType(Me.Handle, Long), False)
        Dialog1.ShowDialog(Me)
        If SetTOP = True Then SetFormPosition(CType(Me.Handle, Long), True)
        DisplayName = UserName
        SIPID.Text = UserName
        DisplayName = UserName
    End Sub

    ''' <summary>
    ''' Asks the web service for the balance, passing EncryptStr of user name and password joined by
    ''' "=". Any reply except "ERROR" gets a "$" prefix. Network errors are swallowed and leave the
    ''' label unchanged.
    ''' </summary>
    Private Sub Balance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Balance.Click
        If (UserName <> "") And (Password <> "") Then
            Try
                Dim wc As New System.Net.WebClient
                Balance.Text = wc.DownloadString("http://cp.softphone-vendor.example/sphone.aspx?p=1&l=" & EncryptStr(UserName & "=" & Password))
                If Balance.Text <> "ERROR" Then Balance.Text = "$" & Balance.Text
                wc.Dispose()
            Catch ex As System.Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The first tick (interval 500) does one-time setup: call lines, audio devices, volumes, and
    ''' account loading or login prompt. Later 5-second ticks handle ring sounds, the update check,
    ''' re-registration and the balance fetch.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The interval is changed to 5000 at the end of this block, so the 500 ms value works as
        ' the "not yet set up" marker.
        If Timer1.Interval = 500 Then
            Dim i As Integer
            Dim count As Integer
            Dim Seq As String
            Dim Sn As String
            For i = 0 To 1
                ' Slots 0 and 1 are both created, but only slot 1 is used: _CurrentlyLine is set
                ' to 1 and all session loops run from 1 to 1.
                _CallSessions(i) = New Sessions()
                _CallSessions(i).Reset()
            Next
            _deviceManager = New DeviceManager()

            'Windows desktop using the PortSIPLib reside devices driver which the portsipVoIPSDK initlize automatic,
            'but windows phone platform and soft-phones need using DeviceManager component initlize the devices
            'and setting to SDK.
            _deviceManager.initialize()
            Seq = "SYSTEM"
            Sn = "Speakers"
            SpeakersID = Val(GetKeyStr(Seq, Sn))
            Seq = "SYSTEM"
            Sn = "Microphones"
            MicrophonesID = Val(GetKeyStr(Seq, Sn))
            Seq = "SYSTEM"
            Sn = "Speaker"
            count = Val(GetKeyStr(Seq, Sn))
            ' Stored levels are applied only within 0 to 65535; an out-of-range value leaves the
            ' device volume as it is.
            If (count >= 0) And (count <= 65535) Then _deviceManager.setAudioOutputVolume(SpeakersID, count)
            Seq = "SYSTEM"
            Sn = "Microphone"
            count = Val(GetKeyStr(Seq, Sn))
            If (count >= 0) And (count <= 65535) Then _deviceManager.setAudioInputVolume(MicrophonesID, count)

            ' The sliders are filled from the devices' actual volumes, not from the stored keys,
            ' so they show what the device accepted.
            count = 0
            count = _deviceManager.getAudioOutputVolume(SpeakersID)
            If (count >= 0) And (count <= 65535) Then TrackBarSpeaker.Value = count
            count = _deviceManager.getAudioInputVolume(MicrophonesID)
            If (count >= 0) And (count <= 65535) Then TrackBarMicrophone.Value = count
            _SIPInited = False
            _SIPLogined = False
            _CurrentlyLine = 1
            ListBoxSIPLog.Items.Add("Registration...")
            With ListBoxSIPLog
                .SelectedIndex = .Items.Count - 1
                .SelectedIndex = -1
            End With
            Seq = "SYSTEM"
            Sn = "SIP"
            UserName = GetKeyStr(Seq, Sn)
            ' A non-numeric stored SIP user name clears both user name and password, which forces
            ' the login dialog below.
            If Not IsNumeric(UserName) Then
                UserName = ""
                Password = ""
            Else
                Seq = "SYSTEM"
                Sn = "Password"
                Password = DecryptStr(GetKeyStr(Seq, Sn))
            End If
            ' Timer1 is disabled while the modal login dialog is open, so later ticks cannot
            ' re-enter this setup block, and enabled again afterwards.
            If Password = "" Then
                Dialog1.Top = Me.Top + 100
                Dialog1.Left = Me.Left
                Dialog1.TextBox1.Text = UserName
                Dialog1.TextBox2.Text = Password
                Timer1.Enabled = False
                Me.WindowState = FormWindowState.Normal
                If SetTOP = True Then SetFormPosition(CType(Me.Handle, Long), False)
                Dialog1.ShowDialog(Me)
                If SetTOP = True Then SetFormPosition(CType(Me.Handle, Long), True)
                DisplayName = UserName
                SIPID.Text = UserName
                Timer1.Enabled = True
            End If
            SIPID.Text = UserName
            Timer1.Interval = 5000
        End If

        If _CallSessions(1).GetSessionState() And _CallSessions(1).GetAnswerState = False Then
            sndPlaySound("sound\ringing.wav", 1)
        ElseIf _CallSessions(_CurrentlyLine).GetRecvCallState() And _CallSessions(1).GetAnswerState = False Then
            sndPlaySound("sound\ringin.wav", 1)
        Else
            ' The update check runs at most once per run, since UseUpdate is cleared before the
            ' request and any failure is ignored.
            If UseUpdate Then
                UseUpdate = False
                Try
                    Dim wc As New System.Net.WebClient
                    Dim p5 As String
                    p5 = wc.DownloadString("https://cp.softphone-vendor.example/sphone.aspx?p=5&l=" & EncryptStr(663 & "=" & "2.04"))
                    If p5 <> "NO_UPDATE" Then
                        If MsgBox("Доступна новая версия" & vbNewLine & "загрузить ее сейчас?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            If p5.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Or p5.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                                System.Diagnostics.Process.Start(p5)
                                End
                            End If
                        End If
                    End If
                    wc.Dispose()
                Catch ex As System.Exception
                End Try
            End If

            ' Registration is attempted only when no ring sound is due, and flag 5 requests a
            ' balance refresh in the block below.
            If (UserName <> "") And (Password <> "") Then
                If Not _SIPInited Then
                    SIP_Registr()
                    flag = 5
                End If
            End If
        End If
        ' The balance is fetched whenever flag is 5, e.g. a reply of "3.14159" shows as "$3.14".
        ' flag returns to 0 only after a request without an exception, so failures retry on the
        ' next tick.
        If flag = 5 Then
            Try
                Dim wc As New System.Net.WebClient
                Balance.Text = wc.DownloadString("http://cp.softphone-vendor.example/sphone.aspx?p=1&l=" & EncryptStr(UserName & "=" & Password))
                If Balance.Text <> "ERROR" Then
                    Balance.Text = "$" & Math.Round(Val(Balance.Text), 2).ToString
                Else
                    ' An "ERROR" reply deletes the stored password and sets Checked to "False", so
                    ' the next start shows the login dialog.
                    DeleteKey("SYSTEM", "Password")
                    SetKeyString("SYSTEM", "Checked", "False")

                End If
                wc.Dispose()
                flag = 0
            Catch ex As System.Exception
            End Try
        End If

        With ListBoxSIPLog
            .SelectedIndex = .Items.Count - 1
            .SelectedIndex = -1
        End With
    End Sub

    ''' <summary>
    ''' Opens the account web page with the default handler, passing EncryptStr of user name,
    ''' password and a fixed return page joined by "="; failures are ignored.
    ''' </summary>
    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        Dim p4 As String
        sndPlaySound("sound\r.wav", 1)
        Try
            p4 = "http://cp.softphone-vendor.example/sphone.aspx?p=4&l=" & EncryptStr(UserName & "=" & Password & "=http://softphone-vendor.example")
            System.Diagnostics.Process.Start(p4)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        If _CallSessions(_CurrentlyLine).GetSessionState() Or _CallSessions(_CurrentlyLine).GetRecvCallState() Then
            Exit Sub
        End If
        sndPlaySound("sound\r.wav", 1)
        If SetTOP = True Then
            SetFormPosition(CType(Me.Handle, Long), False)
            SetFormPosition(CType(Dialog5.Handle, Long), True)
        End If
        Dialog5.ShowDialog(Me)
        If SetTOP = True Then
            SetFormPosition(CType(Dialog5.Handle, Long), False)
            SetFormPosition(CType(Me.Handle, Long), True)
        End If
    End Sub

    ''' <summary>
    ''' Adds a number at the top of the history drop-down unless an entry with exactly the same text
    ''' exists. A repeated number keeps its old position: with ["555", "777"], adding "777" leaves
    ''' the list unchanged.
    ''' </summary>
    Public Sub TextBoxPhoneNumberAdd(ByVal NumStr As String)
        Dim i As Integer
        Dim countitem As Integer

        countitem = TextBoxPhoneNumber.Items.Count
        If (countitem > 0) Then
            For i = 0 To (countitem - 1)
                If TextBoxPhoneNumber.Items(i).ToString = NumStr Then Exit Sub
            Next
        End If
        TextBoxPhoneNumber.Items.Insert(0, NumStr)
    End Sub

    ''' <summary>
    ''' SWP_NOMOVE and SWP_NOSIZE keep position and size. Placing after HWND_TOPMOST (-1) raises the
    ''' window without activating it; HWND_NOTOPMOST (-2) takes it out of the topmost band.
    ''' </summary>
    Public Sub SetFormPosition(ByVal hWnd As Long, ByVal TopPosition As Boolean)
        Const SWP_NOMOVE = &H2
        Const SWP_NOSIZE = &H1
        Const SWP_NOACTIVATE = &H10
        Const FLAGS = SWP_NOMOVE Or SWP_NOSIZE
        Const HWND_TOPMOST = -1
        Const HWND_NOTOPMOST = -2
        If TopPosition = True Then
            SetWindowPos(hWnd, HWND_TOPMOST, 0, 0, 0, 0, FLAGS Or SWP_NOACTIVATE)
        Else
            SetWindowPos(hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, FLAGS)
        End If
    End Sub

    ''' <summary>
    ''' Toggles between hiding the window into the tray and showing it again. Before that, a window
    ''' whose top-left corner lies within 100 pixels of the screen's right or bottom edge is moved
    ''' back to (10, 10).
    ''' </summary>
    Private Sub NotifyIcon1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click
        If (Screen.PrimaryScreen.Bounds.Width < Me.Left + 100) Or (Screen.PrimaryScreen.Bounds.Height < Me.Top + 100) Then
            Me.Top = 10
            Me.Left = 10
        End If

        ' Mono reads the state of a hidden window as Normal.
        If Me.Visible And Me.WindowState = FormWindowState.Normal Then
            Me.Hide()
            Me.ShowInTaskbar = False
            Me.WindowState = FormWindowState.Minimized
        Else
            Me.Show()
            Me.ShowInTaskbar = True
            Me.WindowState = FormWindowState.Normal
            If SetTOP = True Then SetFormPosition(CType(Me.Handle, Long), True)
            ' Each change of ShowInTaskbar makes a new window. Under Mono it stays minimized, with the
            ' skin stacked over the other controls: Activate brings it up, OnVisibleChanged restacks them.
            Me.Activate()
            Me.OnVisibleChanged(EventArgs.Empty)
        End If

    End Sub
    ''' <summary>
    ''' Clears the call-time label; during an answered call Timer2 fills it again on its next tick.
    ''' </summary>
    Private Sub CallTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CallTime.Click
        CallTime.Text = ""
    End Sub

    ''' <summary>
    ''' Standard form constructor; all engine and session setup waits for Timer1's first tick.
    ''' </summary>
    Public Sub New()


        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    ''' <summary>
    ''' Runs every 500 ms. It tears down the engine when a call or registration failure has set flag
    ''' to 1, sends a minimised window to the tray, and shows the running call time.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' After teardown, flag becomes 5, so Timer1 both re-registers, since _SIPInited is now
        ' False, and refreshes the balance.
        If flag = 1 Then
            SIP_UnRegister1()
            flag = 5
        End If
        ' With SysTray on, minimising removes the window from the taskbar; NotifyIcon1_Click
        ' brings it back.
        If Me.ShowInTaskbar And Me.WindowState = FormWindowState.Minimized And SysTray Then
            Me.Hide()
            Me.ShowInTaskbar = False
        End If

        If Not _SIPInited Or Not _SIPLogined Then Exit Sub
        If _CallSessions(_CurrentlyLine).GetAnswerState = True Then
            CallTime.Text = _CallSessions(_CurrentlyLine).GetCallTime()
        Else
            If Not CallTime.Text = "" Then CallTime.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Opens Dialog6 under the same idle-line and topmost rules as Button16.
    ''' </summary>
    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click
        If _CallSessions(_CurrentlyLine).GetSessionState() Or _CallSessions(_CurrentlyLine).GetRecvCallState() Then
            Exit Sub
        End If
        sndPlaySound("sound\r.wav", 1)
        If SetTOP = True Then
            SetFormPosition(CType(Me.Handle, Long), False)
            SetFormPosition(CType(Dialog6.Handle, Long), True)
        End If
        Dialog6.ShowDialog(Me)
        If SetTOP = True Then
            SetFormPosition(CType(Dialog6.Handle, Long), False)
            SetFormPosition(CType(Me.Handle, Long), True)
        End If
    End Sub

End Class
