Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A far party: a second SIP engine, registered through the SIP server, that records its events.</summary>
Public Class FarParty
    Implements IDisposable

    ''' <summary>
    ''' The engine is built with this object passed in, and the on… functions below are the handlers
    ''' whose event strings the tests wait for.
    ''' </summary>
    Public ReadOnly Core As PortSIPCore
    ''' <summary>
    ''' Overwritten by every incoming INVITE, so it holds the newest incoming call's session only.
    ''' </summary>
    Public SessionId As Integer
    ''' <summary>
    ''' Event strings in arrival order, duplicates kept; every read and write locks the list itself.
    ''' WaitFor only asks Contains, so an event seen earlier satisfies a later wait at once: a
    ''' second wait for "closed" returns immediately.
    ''' </summary>
    Private ReadOnly _events As New List(Of String)

    ''' <summary>
    ''' Registers with the server and blocks until onRegisterSuccess has been recorded, or throws
    ''' the TimeoutException built by WaitFor.
    ''' </summary>
    Public Sub New(ByVal user As String)
        Core = New PortSIPCore(0, Me)
        Core.createCallbackHandlers()
        ' The local port is drawn from 20000 to 29999, since Random.Next excludes its upper bound.
        Core.initialize(TRANSPORT_TYPE.TRANSPORT_UDP, PORTSIP_LOG_LEVEL.PORTSIP_LOG_NONE, 1, user, user, user, "", "far", "127.0.0.1", New Random().Next(20000, 30000),
                        "voip-provider.example", "voip-provider.example", 5060, "", 0, "", 0)
        Core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_PCMU)
        Core.addAudioCodec(AUDIOCODEC_TYPE.AUDIOCODEC_DTMF)
        ' Payload type 101 is the same telephone-event number that SipPeer's Sdp offers, so tones
        ' between the two parties use one type.
        Core.enableDTMFOfRFC2833(101)
        Core.registerServer(300)
        WaitFor("registered")
    End Sub

    ''' <summary>
    ''' Returns 0 so each callback can hand Add's result straight back as its own return value.
    ''' </summary>
    Private Function Add(ByVal e As String) As Integer
        SyncLock _events
            _events.Add(e)
        End SyncLock
        Return 0
    End Function

    ''' <summary>
    ''' Polls the event list through App.WaitUntil; on timeout the message lists what did arrive,
    ''' e.g. no "answered" among the far party's events: registered | incoming sip:1001@….
    ''' </summary>
    Public Sub WaitFor(ByVal e As String)
        Try
            App.WaitUntil(Function()
                              SyncLock _events
                                  Return _events.Contains(e)
                              End SyncLock
                          End Function)
        Catch ex As TimeoutException
            Throw New TimeoutException("no """ & e & """ among the far party's events: " & String.Join(" | ", _events))
        End Try
    End Sub

    Public Function onRegisterSuccess(ByVal callbackObject As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        Return Add("registered")
    End Function

    Public Function onInviteIncoming(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal caller As String, ByVal callerDisplayName As String, ByVal callee As String, ByVal calleeDisplayName As String, ByVal audioCodecName As String, ByVal videoCodecName As String, ByVal hasVideo As Boolean) As Integer
        ' The parameter sessionId hides the field of the same name, since VB ignores case, so Me.
        ' is needed to reach the field.
        Me.SessionId = sessionId
        ' The caller text is part of the event, so a test must wait for the exact caller string
        ' the engine reports.
        Return Add("incoming " & caller)
    End Function

    Public Function onInviteAnswered(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal hasVideo As Boolean, ByVal statusCode As Integer, ByVal statusText As String, ByVal audioCodecName As String, ByVal videoCodecName As String) As Integer
        Return Add("answered " & audioCodecName)
    End Function

    Public Function onInviteFailure(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal statusCode As Integer, ByVal statusText As String) As Integer
        ' The status code is appended as a number, so a 404 gives "failure 404".
        Return Add("failure " & statusCode)
    End Function

    Public Function onInviteClosed(ByVal callbackObject As Integer, ByVal sessionId As Integer) As Integer
        Return Add("closed")
    End Function

    Public Function onRecvDtmfTone(ByVal callbackObject As Integer, ByVal sessionId As Integer, ByVal tone As Integer) As Integer
        ' A tone of 5 gives "dtmf 5".
        Return Add("dtmf " & tone)
    End Function

    ''' <summary>
    ''' Takes the engine down in the reverse of the constructor's setup: unregister, then
    ''' uninitialize, then release the handlers.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Core.unRegisterServer()
        Core.unInitialize()
        Core.releaseCallbackHandlers()
    End Sub
End Class

''' <summary>
''' A far party that writes its SIP by hand, for the requests that the program's own engine never
''' sends: re-INVITE, REFER, 3xx, MESSAGE, INFO, OPTIONS and NOTIFY. One call at a time.
''' </summary>
Friend Class SipPeer
    Implements IDisposable

    ''' <summary>
    ''' The offer lists loopback, audio port 40000, payloads 0 and 101, and no direction attribute;
    ''' Invite appends a=sendrecv, and other users of Sdp can append a direction of their own.
    ''' </summary>
    Public Const Sdp As String = "v=0" & vbCrLf & "o=- 1 1 IN IP4 127.0.0.1" & vbCrLf & "s=-" & vbCrLf & "c=IN IP4 127.0.0.1" & vbCrLf & "t=0 0" & vbCrLf &
                                 "m=audio 40000 RTP/AVP 0 101" & vbCrLf & "a=rtpmap:101 telephone-event/8000" & vbCrLf
    ''' <summary>
    ''' Bound to loopback; its receive timeout makes Await throw a SocketException after 15 seconds
    ''' of silence instead of blocking forever.
    ''' </summary>
    Private ReadOnly _socket As UdpClient
    ''' <summary>
    ''' Every request and response goes to loopback port 5060, whatever the request URI, Contact or
    ''' Via says.
    ''' </summary>
    Private ReadOnly _server As New IPEndPoint(IPAddress.Loopback, 5060)
    Public ReadOnly User As String
    Private ReadOnly _port As Integer
    ''' <summary>
    ''' Dialog state used by Request: _to gains the remote tag only in Answered, and _target is the
    ''' request URI.
    ''' </summary>
    Private _callId, _from, _to, _target As String
    Private _routes As New List(Of String)
    ''' <summary>
    ''' Request increments before use, so the first request (the REGISTER) carries CSeq 2. NewDialog
    ''' never resets it, so numbering runs on across calls.
    ''' </summary>
    Private _cseq As Integer = 1

    Public Sub New(ByVal user As String)
        Me.User = user
        ' Port 0 lets the system choose a free port, which is read back below for Via and Contact.
        _socket = New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        _socket.Client.ReceiveTimeout = 15000
        _port = DirectCast(_socket.Client.LocalEndPoint, IPEndPoint).Port
        ' REGISTER is sent in a dialog whose To is the peer's own address.
        NewDialog("sip:" & user & "@voip-provider.example")
        Send(Request("REGISTER", "sip:voip-provider.example", "Contact: " & Contact & vbCrLf & "Expires: 300" & vbCrLf, ""))
        ' Only method and response-ness are checked, so a response with any code ends the wait.
        Await(Function(m) m.IsResponse And m.Method = "REGISTER")
    End Sub

    Private ReadOnly Property Contact As String
        Get
            Return "<sip:" & User & "@127.0.0.1:" & _port & ">"
        End Get
    End Property

    ''' <summary>
    ''' Each dialog gets a fresh Call-ID, a From tag of the first 8 hex characters of a new GUID, a
    ''' To without a tag, and no routes.
    ''' </summary>
    Private Sub NewDialog(ByVal target As String)
        _callId = Guid.NewGuid().ToString("N")
        _from = "<sip:" & User & "@voip-provider.example>;tag=" & Guid.NewGuid().ToString("N").Substring(0, 8)
        _to = "<" & target & ">"
        _target = target
        _routes = New List(Of String)
    End Sub

    Private Sub Send(ByVal text As String)
        ' UTF-8 here and in Request's Content-Length keep the length in bytes, so a Cyrillic body
        ' is counted correctly.
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        _socket.Send(data, data.Length, _server)
    End Sub

    Private Function Request(ByVal method As String, ByVal uri As String, ByVal extra As String, ByVal body As String) As String
        Dim routes As String = String.Join("", _routes.Select(Function(r) "Route: " & r & vbCrLf))
        ' An ACK reuses the INVITE's CSeq number, as SIP requires: an INVITE sent with 5 is
        ' acknowledged with 5.
        If method <> "ACK" Then _cseq += 1
        ' Every request gets a new branch with the z9hG4bK prefix, plus rport. The extra headers
        ' are spliced in directly, so each must already end with CRLF.
        Return method & " " & uri & " SIP/2.0" & vbCrLf & "Via: SIP/2.0/UDP 127.0.0.1:" & _port & ";branch=z9hG4bK" & Guid.NewGuid().ToString("N") & ";rport" & vbCrLf &
               "Max-Forwards: 70" & vbCrLf & routes & "From: " & _from & vbCrLf & "To: " & _to & vbCrLf & "Call-ID: " & _callId & vbCrLf &
               "CSeq: " & _cseq & " " & method & vbCrLf & extra & "Content-Length: " & Encoding.UTF8.GetByteCount(body) & vbCrLf & vbCrLf & body
    End Function

    ''' <summary>Reads until a message fits, answering 200 to each request on the way but INVITE and ACK.</summary>
    Public Function Await(ByVal fits As Func(Of SipMessage, Boolean)) As SipMessage
        ' Each datagram is parsed as one message. A request that fits is still answered first, so
        ' the caller receives it already answered.
        Do
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim m As SipMessage = SipMessage.Parse(Encoding.UTF8.GetString(_socket.Receive(from)))
            ' BYE, NOTIFY, MESSAGE, INFO and other requests are answered 200 on the spot. INVITE
            ' is left for the caller to answer through Respond, and ACK takes no response.
            If Not m.IsResponse And m.Method <> "ACK" And m.Method <> "INVITE" Then Respond(m, 200, "OK")
            If fits(m) Then Return m
        Loop
    End Function

    Public Sub Respond(ByVal req As SipMessage, ByVal code As Integer, ByVal reason As String, Optional ByVal contactUri As String = Nothing)
        Dim [to] As String = req.Header("To")
        ' A request without a To tag is answered with the fixed tag "peer", so every dialog this
        ' peer answers shares that tag.
        If SipMessage.Tag([to]) = "" Then [to] &= ";tag=peer"
        ' Via lines are copied in order, and From, Call-ID and CSeq verbatim. Contact is this
        ' peer, or contactUri in angle brackets, e.g. the target of a 3xx. No response ever
        ' carries a body.
        Send("SIP/2.0 " & code & " " & reason & vbCrLf & String.Join("", req.All("Via").Select(Function(v) "Via: " & v & vbCrLf)) &
             "From: " & req.Header("From") & vbCrLf & "To: " & [to] & vbCrLf & "Call-ID: " & req.CallId & vbCrLf & "CSeq: " & req.CSeq & vbCrLf &
             "Contact: " & If(contactUri Is Nothing, Contact, "<" & contactUri & ">") & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
    End Sub

    ''' <summary>An out-of-call request to a user of the server; its final response.</summary>
    Public Function SendTo(ByVal user As String, ByVal method As String, ByVal extra As String, ByVal body As String) As SipMessage
        ' Each out-of-call request opens a new dialog, so its Call-ID and From tag never match an
        ' earlier request.
        NewDialog("sip:" & user & "@voip-provider.example")
        Send(Request(method, _target, extra, body))
        Return Final(method)
    End Function

    Private Function Final(ByVal method As String) As SipMessage
        ' Provisional 1xx responses are skipped; the first final response of the given method is
        ' returned, whatever its code.
        Return Await(Function(m) m.IsResponse AndAlso m.Method = method And m.Code >= 200)
    End Function

    ''' <summary>Calls the user with an offer; returns once the INVITE is sent.</summary>
    Public Sub Invite(ByVal user As String)
        ' Only sends; the caller follows with Answered to collect the response and send the ACK.
        NewDialog("sip:" & user & "@voip-provider.example")
        Send(Request("INVITE", _target, "Contact: " & Contact & vbCrLf & "Content-Type: application/sdp" & vbCrLf, Sdp & "a=sendrecv" & vbCrLf))
    End Sub

    ''' <summary>Waits for the answer to the INVITE, takes its dialog and acknowledges it.</summary>
    Public Function Answered() As SipMessage
        ' Final accepts any final code, so an error response is also taken as the dialog and
        ' acknowledged.
        Dim ok As SipMessage = Final("INVITE")
        _to = ok.Header("To")
        _target = SipMessage.Uri(ok.Header("Contact"))
        _routes = ok.All("Record-Route")
        ' Record-Route is stored in reverse, the order a caller uses to build its Route set.
        _routes.Reverse()
        ' Not counted by Request, so the ACK carries the INVITE's CSeq.
        Send(Request("ACK", _target, "", ""))
        Return ok
    End Function

    ''' <summary>A request inside the call; its final response.</summary>
    Public Function InCall(ByVal method As String, ByVal extra As String, ByVal body As String) As SipMessage
        ' Uses the dialog taken by Answered: the remote tag in _to, the Contact target and the
        ' routes.
        Send(Request(method, _target, "Contact: " & Contact & vbCrLf & extra, body))
        Dim answer As SipMessage = Final(method)
        ' A re-INVITE is acknowledged after any final code, success or failure.
        If method = "INVITE" Then Send(Request("ACK", _target, "", ""))
        Return answer
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only closes the socket; no unregistering REGISTER is sent.
        _socket.Close()
    End Sub
End Class
