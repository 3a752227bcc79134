''' <summary>What another SIP party does in a call or to this phone, sent through the SIP server.</summary>
<Collection("App")>
Public Class FarSideTests
    Private ReadOnly App As App

    Public Sub New(ByVal app As App)
        ' Each test starts with the program registered and idle, and with no dialogs, log lines or
        ' number left by an earlier test.
        Me.App = app
        app.WaitRegistered()
        app.Reset()
    End Sub

    ''' <summary>The peer calls the program, which answers with its dial button.</summary>
    Private Sub Answered(ByVal peer As SipPeer)
        ' The peer calls 1001, and the program answers with its dial button once the incoming line
        ' is logged.
        peer.Invite("1001")
        App.WaitLog(" Call incoming from ")
        App.Run(Sub() App.Form.ButtonDial.PerformClick())
        peer.Answered()
    End Sub

    <Fact>
    Public Sub HoldResumeAndUpdateAreAnsweredAndShown()
        Using peer As New SipPeer("2001")
            Answered(peer)
            ' This re-INVITE offers a=sendonly, which puts the program on hold. Under SDP
            ' offer/answer the program's 200 must answer with a=recvonly.
            Dim hold As SipMessage = peer.InCall("INVITE", "Content-Type: application/sdp" & vbCrLf, SipPeer.Sdp & "a=sendonly" & vbCrLf)
            Assert.Equal(200, hold.Code)
            Assert.Contains("a=recvonly", hold.Body)
            App.WaitLog(" Placed on hold by remote party")
            ' An a=sendrecv offer takes the call off hold.
            peer.InCall("INVITE", "Content-Type: application/sdp" & vbCrLf, SipPeer.Sdp & "a=sendrecv" & vbCrLf)
            App.WaitLog(" Take off hold by remote party")
            ' An offer with no direction attribute is logged as an update, not as hold or resume.
            peer.InCall("INVITE", "Content-Type: application/sdp" & vbCrLf, SipPeer.Sdp)
            App.WaitLog(" Call is updated...")
            App.Run(Sub() App.Form.ButtonHangUp.PerformClick())
            peer.Await(Function(m) m.Method = "BYE")
        End Using
    End Sub

    <Fact>
    Public Sub MessageAndInfoInACallShowTheirText()
        Using peer As New SipPeer("2001")
            Answered(peer)
            ' Text sent inside the call is answered with 200 and shown in a message box with a
            ' leading space. CloseMessageBox dismisses each box so the next one can be found.
            Assert.Equal(200, peer.InCall("MESSAGE", "Content-Type: text/plain" & vbCrLf, "in call").Code)
            Assert.Equal(" in call", App.CloseMessageBox())
            Assert.Equal(200, peer.InCall("INFO", "Content-Type: text/plain" & vbCrLf, "Signal=5").Code)
            Assert.Equal(" Signal=5", App.CloseMessageBox())
            ' The peer ends the call with a BYE, and the program logs the closing with its
            ' duration.
            peer.InCall("BYE", "", "")
            App.WaitUntil(Function() App.Log().Any(Function(l) l.StartsWith(" Call closed (")))
        End Using
    End Sub

    <Fact>
    Public Sub TransferCallsTheTargetUnderTheSameLine()
        Using peer As New SipPeer("2001"), far As New FarParty("1002")
            Answered(peer)
            ' The program accepts the REFER with 202 and calls 1002 itself, logging Trying,
            ' Ringing and then success.
            Assert.Equal(202, peer.InCall("REFER", "Refer-To: <sip:1002@voip-provider.example>" & vbCrLf, "").Code)
            App.WaitLog(" Transfer Trying")
            far.WaitFor("incoming sip:1001@voip-provider.example")
            App.WaitLog(" Transfer Ringing")
            far.Core.answerCall(far.SessionId)
            App.WaitLog(" Transfer succeeded")
            Dim notify As SipMessage = Nothing, bye As SipMessage = Nothing
            ' The NOTIFY and the BYE to the peer may come in either order, so the loop takes
            ' requests until it has both. The NOTIFY body holds the target's final status line.
            Do Until notify IsNot Nothing And bye IsNot Nothing
                Dim m As SipMessage = peer.Await(Function(x) Not x.IsResponse And (x.Method = "NOTIFY" Or x.Method = "BYE"))
                If m.Method = "NOTIFY" Then notify = m Else bye = m
            Loop
            Assert.Contains("SIP/2.0 200 OK", notify.Body)
            App.Run(Sub() App.Form.ButtonHangUp.PerformClick())
            far.WaitFor("closed")
        End Using
    End Sub

    <Fact>
    Public Sub RedirectedCallGoesOnToTheNewTarget()
        Using peer As New SipPeer("2001"), far As New FarParty("1002")
            App.Run(Sub()
                        App.Form.TextBoxPhoneNumber.Text = "2001"
                        App.Form.ButtonDial.PerformClick()
                    End Sub)
            ' The peer never answers the program's INVITE and redirects it with 302 to 1002. The
            ' program logs the forward and calls there.
            Dim invite As SipMessage = peer.Await(Function(m) m.Method = "INVITE")
            peer.Respond(invite, 302, "Moved Temporarily", "sip:1002@voip-provider.example")
            App.WaitLog("The call has been forward to: sip:1002@voip-provider.example")
            far.WaitFor("incoming sip:1001@voip-provider.example")
            far.Core.answerCall(far.SessionId)
            App.WaitLog(" Call established")
            App.Run(Sub() App.Form.ButtonHangUp.PerformClick())
            far.WaitFor("closed")
        End Using
    End Sub

    <Fact>
    Public Sub PagerMessageOptionsAndMailWaitingAreShown()
        Using peer As New SipPeer("2001")
            ' These requests come outside any call and are each answered with 200.
            Assert.Equal(200, peer.SendTo("1001", "MESSAGE", "Content-Type: text/plain" & vbCrLf, "hello").Code)
            Assert.Equal("Received SIP pager message from sip:2001@voip-provider.example :hello", App.CloseMessageBox())
            Assert.Equal(200, peer.SendTo("1001", "OPTIONS", "Accept: application/sdp" & vbCrLf, "").Code)
            Assert.StartsWith("Received an OPTIONS message: OPTIONS sip:1001@", App.CloseMessageBox())
            ' A message-summary NOTIFY gives new and old counts per type. With 2 new voice
            ' messages and 1 new fax, both the voice and the fax lines are logged.
            Dim summary As String = "Messages-Waiting: yes" & vbCrLf & "Message-Account: sip:1001@voip-provider.example" & vbCrLf &
                                    "Voice-Message: 2/8 (0/2)" & vbCrLf & "Fax-Message: 1/0" & vbCrLf
            Assert.Equal(200, peer.SendTo("1001", "NOTIFY", "Event: message-summary" & vbCrLf & "Subscription-State: active" & vbCrLf &
                                           "Content-Type: application/simple-message-summary" & vbCrLf, summary).Code)
            App.WaitLog("sip:1001@voip-provider.example has voice message")
            App.WaitLog("sip:1001@voip-provider.example has FAX message")
        End Using
    End Sub
End Class
