''' <summary>Registration, calls both ways, DTMF and failures, with a second engine as the far party.</summary>
<Collection("App")>
Public Class CallTests
    Private ReadOnly App As App

    ''' <summary>
    ''' Every test in the collection shares one App, so each test first waits until the program is
    ''' registered with no call. It then closes dialogs left over an earlier test and clears the log
    ''' and the number, so one test's state never reaches the next.
    ''' </summary>
    Public Sub New(ByVal app As App)
        Me.App = app
        app.WaitRegistered()
        app.Reset()
    End Sub

    Private Sub Dial(ByVal number As String)
        ' Controls are touched only on the form's thread, which is why typing and the dial click
        ' go through Run.
        App.Run(Sub()
                    App.Form.TextBoxPhoneNumber.Text = number
                    App.Form.ButtonDial.PerformClick()
                End Sub)
    End Sub

    <Fact>
    Public Sub CallAnsweredCarriesDtmfBothWaysAndHangUpEntersHistory()
        Using far As New FarParty("1002")
            Dial("1002")
            ' The far party sees the call come from 1001, the account that App's start-up entered.
            far.WaitFor("incoming sip:1001@voip-provider.example")
            App.WaitLog(" Ringing...")
            far.Core.answerCall(far.SessionId)
            App.WaitLog(" Call established")
            ' The timer text matching "00:0#" shows that the answered clock runs, and it lets the
            ' test go on within the first ten seconds.
            App.WaitUntil(Function() App.Run(Function() App.Form.CallTime.Text) Like "00:0#")
            App.Run(Sub() App.Form.Button5.PerformClick())
            far.WaitFor("dtmf 5")
            far.Core.sendDtmf(far.SessionId, "#"c)
            App.WaitLog("Received DTMF tone: #")
            App.Run(Sub() App.Form.ButtonHangUp.PerformClick())
            far.WaitFor("closed")
            ' LastCall joins type, number and duration with spaces, so an outgoing answered call
            ' under ten seconds reads "Out/A 1002 00:0d".
            Assert.Matches("^Out/A 1002 00:0\d$", App.LastCall())
            Assert.Contains("1002", App.Run(Function() App.Form.TextBoxPhoneNumber.Items.Cast(Of String)().ToList()))
        End Using
    End Sub

    <Fact>
    Public Sub EscapeWhileRingingCancelsTheCall()
        Using far As New FarParty("1002")
            Dial("1002")
            far.WaitFor("incoming sip:1001@voip-provider.example")
            App.WaitLog(" Ringing...")
            ' Escape goes to the main window while it rings. The unanswered entry has an empty
            ' duration, which leaves the trailing space in "Out/NA 1002 ".
            App.Run(Sub() App.Key(Keys.Escape))
            far.WaitFor("closed")
            Assert.Contains(" Hang up", App.Log())
            Assert.Equal("Out/NA 1002 ", App.LastCall())
        End Using
    End Sub

    <Fact>
    Public Sub IncomingCallAnsweredAndClosedByTheCaller()
        Using far As New FarParty("1002")
            ' Keeping the returned session lets the far party close this exact call later.
            far.SessionId = far.Core.call("1001", True)
            App.WaitLog("sip:1002@voip-provider.example")
            ' With a call ringing in, the dial button answers it instead of dialing.
            App.Run(Sub() App.Form.ButtonDial.PerformClick())
            far.WaitFor("answered PCMU")
            far.Core.terminateCall(far.SessionId)
            App.WaitUntil(Function() App.Log().Any(Function(l) l Like " Call closed (00:0#)"))
            ' An incoming call is recorded under the caller's full SIP address, not the bare
            ' number.
            Assert.Matches("^In/A sip:1002@voip-provider.example 00:0\d$", App.LastCall())
        End Using
    End Sub

    <Fact>
    Public Sub IncomingCallRejectedWithHangUpAndCalledBackFromTheHistory()
        Using far As New FarParty("1002")
            far.Core.call("1001", True)
            App.WaitLog(" Call incoming from ")
            ' Hanging up an unanswered incoming call rejects it, and the caller sees 486.
            App.Run(Sub() App.Form.ButtonHangUp.PerformClick())
            far.WaitFor("failure 486")
            Assert.Contains(" Rejected call", App.Log())
            Assert.Equal("In/NA sip:1002@voip-provider.example ", App.LastCall())
            App.WaitRegistered()
            ' Start is used instead of Run because the button opens the modal history dialog, and
            ' Invoke would wait until it closed.
            App.Start(Sub() App.Form.Button19.PerformClick())
            Dim history As Dialog6 = App.Opened(Of Dialog6)()
            ' This clicks column 5 of the newest row (HistCount - 1). It calls back the number
            ' that row holds, which reaches 1002 again.
            App.Run(Sub() App.CellClick(history.DataGridView1, 5, HistCount - 1))
            far.WaitFor("incoming sip:1001@voip-provider.example")
            far.Core.rejectCall(far.SessionId, 486, "Busy here")
            App.WaitLog(" Call failed, Busy here")
        End Using
    End Sub

    <Fact>
    Public Sub CallToAnUnknownNumberFails()
        Dial("1999")
        App.WaitLog(" Call failed, Not Found")
        Assert.Equal("Out/NA 1999 ", App.LastCall())
    End Sub

    <Fact>
    Public Sub RegistrationFailsWhenNoServerAnswers()
        ' No server answers on port 5999, so the program's re-registration fails. Finally restores
        ' the port even when an assertion throws, and the wait below then lets later tests start
        ' registered.
        SIPPort = 5999
        Try
            App.Run(Sub() App.Form.SIP_UnRegistr())
            App.WaitLog("Registration failed", 10)
            Assert.False(_SIPLogined)
        Finally
            SIPPort = 111
        End Try
        App.WaitRegistered()
    End Sub
End Class
