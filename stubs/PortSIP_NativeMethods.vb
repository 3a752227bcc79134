' Stand-in for the SIP SDK's native library, which can't be had here. It is compiled with the
' program. Devices: two audio inputs and two outputs whose volumes are kept, no cameras, the
' local addresses, loopback first. SIP engine: a small user agent over UDP that registers with
' the server, places, answers, rejects and ends calls through it (following Record-Route and
' Contact), sends and receives RFC 2833 DTMF, and answers what the far side sends in or out of a
' call: re-INVITE (hold), REFER, 3xx, MESSAGE, INFO, OPTIONS and message-summary NOTIFY. There is
' no media engine: codec, echo, noise and video settings are only kept, and a STUN server given
' to initialize is kept and not contacted. No licence key is valid here.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace PortSIP
    Friend Class PortSIP_NativeMethods

#Region "Devices"
        Private Shared ReadOnly InputNames As String() = {"Microphone 1 (stand-in)", "Microphone 2 (stand-in)"}
        Private Shared ReadOnly OutputNames As String() = {"Speakers 1 (stand-in)", "Speakers 2 (stand-in)"}
        Private Shared ReadOnly InputVolumes As Integer() = {32768, 32768}
        Private Shared ReadOnly OutputVolumes As Integer() = {32768, 32768}
        Private Shared LoopbackTest As Boolean

        Public Shared Function Device_initialize() As IntPtr
            Return GCHandle.ToIntPtr(GCHandle.Alloc(New Object()))
        End Function

        Public Shared Sub Device_unInitialize(ByVal handle As IntPtr)
            GCHandle.FromIntPtr(handle).Free()
        End Sub

        Public Shared Function Device_getVideoDeviceNums(ByVal handle As IntPtr) As Integer
            Return 0
        End Function

        Public Shared Function Device_getVideoDeviceName(ByVal handle As IntPtr, ByVal deviceId As Integer, ByVal deviceName As StringBuilder, ByVal deviceNameLength As Integer) As Boolean
            Return False
        End Function

        Public Shared Sub Device_showCameraPropertyWindow(ByVal handle As IntPtr, ByVal parentWindow As IntPtr, ByVal deviceId As Integer)
        End Sub

        Public Shared Function Device_startVideoPreview(ByVal handle As IntPtr, ByVal hwnd As IntPtr, ByVal deviceId As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
            Return False
        End Function

        Public Shared Sub Device_stopVideoPreview(ByVal handle As IntPtr)
        End Sub

        Public Shared Function Device_getAudioInputDeviceNums(ByVal handle As IntPtr) As Integer
            Return InputNames.Length
        End Function

        Public Shared Function Device_getAudioOutputDeviceNums(ByVal handle As IntPtr) As Integer
            Return OutputNames.Length
        End Function

        Private Shared Function FillName(ByVal names As String(), ByVal deviceId As Integer, ByVal target As StringBuilder, ByVal length As Integer) As Boolean
            If deviceId < 0 Or deviceId >= names.Length Then Return False
            target.Length = 0
            target.Append(Left(names(deviceId), length - 1))
            Return True
        End Function

        Public Shared Function Device_getAudioInputDeviceName(ByVal handle As IntPtr, ByVal deviceId As Integer, ByVal deviceName As StringBuilder, ByVal deviceNameLength As Integer) As Boolean
            Return FillName(InputNames, deviceId, deviceName, deviceNameLength)
        End Function

        Public Shared Function Device_getAudioOutputDeviceName(ByVal handle As IntPtr, ByVal deviceId As Integer, ByVal deviceName As StringBuilder, ByVal deviceNameLength As Integer) As Boolean
            Return FillName(OutputNames, deviceId, deviceName, deviceNameLength)
        End Function

        Public Shared Function Device_getAudioInputVolume(ByVal handle As IntPtr, ByVal deviceId As Integer) As Integer
            If deviceId < 0 Or deviceId >= InputVolumes.Length Then Return 0
            Return InputVolumes(deviceId)
        End Function

        Public Shared Function Device_getAudioOutputVolume(ByVal handle As IntPtr, ByVal deviceId As Integer) As Integer
            If deviceId < 0 Or deviceId >= OutputVolumes.Length Then Return 0
            Return OutputVolumes(deviceId)
        End Function

        Public Shared Sub Device_setAudioInputVolume(ByVal handle As IntPtr, ByVal deviceId As Integer, ByVal volume As Integer)
            If deviceId >= 0 And deviceId < InputVolumes.Length Then InputVolumes(deviceId) = Math.Max(0, Math.Min(65535, volume))
        End Sub

        Public Shared Sub Device_setAudioOutputVolume(ByVal handle As IntPtr, ByVal deviceId As Integer, ByVal volume As Integer)
            If deviceId >= 0 And deviceId < OutputVolumes.Length Then OutputVolumes(deviceId) = Math.Max(0, Math.Min(65535, volume))
        End Sub

        ''' <summary>
        ''' Only a flag is set in this stub, and no sound is routed from the input device to the
        ''' output device as in the SDK's loopback test.
        ''' </summary>
        Public Shared Sub Device_startAudioPlayLoopbackTest(ByVal handle As IntPtr, ByVal inputDeviceID As Integer, ByVal outputDeviceId As Integer)
            LoopbackTest = True
        End Sub

        Public Shared Sub Device_stopAudioPlayLoopbackTest(ByVal handle As IntPtr)
            LoopbackTest = False
        End Sub

        ''' <summary>The IPv4 address of interface number index, loopback first.</summary>
        Public Shared Function Device_getLocalIP(ByVal handle As IntPtr, ByVal index As Integer, ByVal ip As StringBuilder, ByVal ipLength As Integer) As Boolean
            Dim addresses As New List(Of String) From {IPAddress.Loopback.ToString()}
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                For Each address As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                    If address.Address.AddressFamily = AddressFamily.InterNetwork And Not addresses.Contains(address.Address.ToString()) Then addresses.Add(address.Address.ToString())
                Next
            Next
            Return FillName(addresses.ToArray(), index, ip, ipLength)
        End Function

        ''' <summary>
        ''' The version is fixed at 1.0 here, whereas the SDK reports the version of the library
        ''' actually loaded.
        ''' </summary>
        Public Shared Sub Device_getVersion(ByVal handle As IntPtr, ByRef majorVersion As Integer, ByRef minorVersion As Integer)
            majorVersion = 1
            minorVersion = 0
        End Sub

        ''' <summary>
        ''' Nothing is played in this stub, and playAsSync does not make the call wait. The SDK
        ''' plays the wave file on the given device.
        ''' </summary>
        Public Shared Sub Device_playLocalWaveFile(ByVal handle As IntPtr, ByVal playDeviceId As Integer, ByVal waveFile As String, ByVal playAsSync As Boolean, ByVal [loop] As Boolean, ByVal loopInterval As Integer)
        End Sub
#End Region

#Region "SIP engine"
        Private Shared Function Engine(ByVal handle As IntPtr) As SipEngine
            Return DirectCast(GCHandle.FromIntPtr(handle).Target, SipEngine)
        End Function

        ''' <summary>
        ''' authName, password, transportType, logLevel, maximumLines and the outbound server are
        ''' ignored in this stub. It sends only over UDP to the SIP server and never answers a 401
        ''' or 407 challenge, so a server that asks for credentials ends registration in
        ''' onRegisterFailure. The SDK instead authenticates with the given name and password.
        ''' </summary>
        Public Shared Function PortSIP_initialize(ByVal callbacks As SIPCallbacks, ByVal transportType As TRANSPORT_TYPE, ByVal logLevel As PORTSIP_LOG_LEVEL, ByVal maximumLines As Integer,
                                                  ByVal userName As String, ByVal displayName As String, ByVal authName As String, ByVal password As String, ByVal agent As String,
                                                  ByVal localIP As String, ByVal localSIPPort As Integer, ByVal userDomain As String, ByVal sipServer As String, ByVal sipServerPort As Integer,
                                                  ByVal outboundServer As String, ByVal outboundServerPort As Integer, ByVal STUNServer As String, ByVal STUNServerPort As Integer) As IntPtr
            Try
                Dim e As New SipEngine(callbacks, userName, displayName, agent, localIP, localSIPPort, userDomain, sipServer, sipServerPort)
                e.Options("STUN") = STUNServer & ":" & STUNServerPort
                Return GCHandle.ToIntPtr(GCHandle.Alloc(e))
            Catch ex As Exception
                Return IntPtr.Zero
            End Try
        End Function

        Public Shared Sub PortSIP_unInitialize(ByVal handle As IntPtr)
            Engine(handle).Close()
            GCHandle.FromIntPtr(handle).Free()
        End Sub

        Public Shared Function PortSIP_setLicenseKey(ByVal handle As IntPtr, ByVal key As String) As Integer
            Return -1
        End Function

        Public Shared Function PortSIP_registerServer(ByVal handle As IntPtr, ByVal expires As Integer) As Integer
            Return Engine(handle).Register(expires)
        End Function

        Public Shared Sub PortSIP_unRegisterServer(ByVal handle As IntPtr)
            Engine(handle).Register(0)
        End Sub

        Public Shared Sub PortSIP_setAudioDeviceId(ByVal handle As IntPtr, ByVal inputDeviceId As Integer, ByVal outputDeviceId As Integer)
            Engine(handle).Options("AudioDevices") = inputDeviceId & "/" & outputDeviceId
        End Sub

        Public Shared Sub PortSIP_setOption(ByVal handle As IntPtr, ByVal name As String, ByVal value As Object)
            Engine(handle).Options(name) = value
        End Sub

        Public Shared Sub PortSIP_enableDTMFOfRFC2833(ByVal handle As IntPtr, ByVal payload As Integer)
            Engine(handle).DtmfPayload = payload
        End Sub

        Public Shared Sub PortSIP_addAudioCodec(ByVal handle As IntPtr, ByVal codecType As AUDIOCODEC_TYPE)
            If Not Engine(handle).AudioCodecs.Contains(codecType) Then Engine(handle).AudioCodecs.Add(codecType)
        End Sub

        Public Shared Sub PortSIP_clearAudioCodec(ByVal handle As IntPtr)
            Engine(handle).AudioCodecs.Clear()
        End Sub

        Public Shared Function PortSIP_isAudioCodecEmpty(ByVal handle As IntPtr) As Boolean
            Return Engine(handle).AudioCodecs.Count = 0
        End Function

        Public Shared Sub PortSIP_addVideoCodec(ByVal handle As IntPtr, ByVal codecType As VIDEOCODEC_TYPE)
            ' Each call here replaces the one kept video codec, so only the last one added
            ' remains, unlike the SDK, where several video codecs can be added in turn.
            Engine(handle).Options("VideoCodec") = codecType
        End Sub

        Public Shared Sub PortSIP_clearVideoCodec(ByVal handle As IntPtr)
            Engine(handle).Options.Remove("VideoCodec")
        End Sub

        ''' <summary>
        ''' sendSdp is ignored here: every INVITE this stub sends carries an SDP offer. The SDK
        ''' leaves the SDP out of the INVITE when sendSdp is False.
        ''' </summary>
        Public Shared Function PortSIP_call(ByVal handle As IntPtr, ByVal callee As String, ByVal sendSdp As Boolean) As Integer
            Return Engine(handle).MakeCall(callee)
        End Function

        Public Shared Function PortSIP_answerCall(ByVal handle As IntPtr, ByVal sessionId As Integer) As Integer
            Return Engine(handle).Answer(sessionId)
        End Function

        Public Shared Function PortSIP_rejectCall(ByVal handle As IntPtr, ByVal sessionId As Integer, ByVal code As Integer, ByVal reason As String) As Integer
            Return Engine(handle).Reject(sessionId, code, reason)
        End Function

        Public Shared Function PortSIP_terminateCall(ByVal handle As IntPtr, ByVal sessionId As Integer) As Integer
            Return Engine(handle).Terminate(sessionId)
        End Function

        Public Shared Function PortSIP_sendDtmf(ByVal handle As IntPtr, ByVal sessionId As Integer, ByVal code As Integer) As Integer
            Return Engine(handle).SendDtmf(sessionId, code)
        End Function
#End Region
    End Class

    ''' <summary>One SIP message: its first line, its header lines in order and its body.</summary>
    Friend Class SipMessage
        Public FirstLine As String
        Public ReadOnly Headers As New List(Of KeyValuePair(Of String, String))
        Public Body As String = ""
        Public Text As String
        Private Shared ReadOnly Compact As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"v", "Via"}, {"f", "From"}, {"t", "To"}, {"i", "Call-ID"}, {"m", "Contact"}, {"l", "Content-Length"}, {"c", "Content-Type"}, {"r", "Refer-To"}, {"o", "Event"}}

        Public Shared Function Parse(ByVal text As String) As SipMessage
            Dim m As New SipMessage With {.Text = text}
            Dim split As Integer = text.IndexOf(vbCrLf & vbCrLf)
            If split < 0 Then split = text.Length Else m.Body = text.Substring(split + 4)
            Dim lines As String() = text.Substring(0, split).Split({vbCrLf}, StringSplitOptions.None)
            m.FirstLine = lines(0)
            For Each line As String In lines.Skip(1)
                Dim colon As Integer = line.IndexOf(":"c)
                If colon > 0 Then
                    Dim name As String = line.Substring(0, colon).Trim()
                    If Compact.ContainsKey(name) Then name = Compact(name)
                    m.Headers.Add(New KeyValuePair(Of String, String)(name, line.Substring(colon + 1).Trim()))
                End If
            Next
            Return m
        End Function

        Public ReadOnly Property IsResponse As Boolean
            Get
                Return FirstLine.StartsWith("SIP/2.0 ")
            End Get
        End Property

        Public ReadOnly Property Method As String
            Get
                Return If(IsResponse, CSeq.Split(" "c).Last(), FirstLine.Split(" "c)(0))
            End Get
        End Property

        Public ReadOnly Property Code As Integer
            Get
                Return CInt(FirstLine.Split(" "c)(1))
            End Get
        End Property

        Public ReadOnly Property Reason As String
            Get
                Return FirstLine.Substring(12).Trim()
            End Get
        End Property

        Public Function Header(ByVal name As String) As String
            Return All(name).FirstOrDefault()
        End Function

        ''' <summary>Every value of the header, lines joined by commas split apart.</summary>
        Public Function All(ByVal name As String) As List(Of String)
            Dim values As New List(Of String)
            For Each h As KeyValuePair(Of String, String) In Headers
                If String.Equals(h.Key, name, StringComparison.OrdinalIgnoreCase) Then
                    values.AddRange(If(name = "Via" Or name = "Record-Route" Or name = "Route", Regex.Split(h.Value, ",(?=(?:[^""]*""[^""]*"")*[^""]*$)").Select(Function(v) v.Trim()), {h.Value}))
                End If
            Next
            Return values
        End Function

        Public ReadOnly Property CSeq As String
            Get
                Return Header("CSeq")
            End Get
        End Property

        Public ReadOnly Property CallId As String
            Get
                Return Header("Call-ID")
            End Get
        End Property

        ''' <summary>The address inside a header value: "Name" &lt;sip:a@b&gt;;tag=x gives sip:a@b.</summary>
        Public Shared Function Uri(ByVal value As String) As String
            Dim m As Match = Regex.Match(value & "", "<([^>]*)>")
            If m.Success Then Return m.Groups(1).Value
            Return (value & "").Split(";"c)(0).Trim()
        End Function

        Public Shared Function DisplayName(ByVal value As String) As String
            If (value & "").IndexOf("<") <= 0 Then Return ""
            Return value.Substring(0, value.IndexOf("<")).Trim().Trim(""""c)
        End Function

        Public Shared Function Tag(ByVal value As String) As String
            Dim m As Match = Regex.Match(value & "", ";tag=([^;>\s]+)")
            Return If(m.Success, m.Groups(1).Value, "")
        End Function

        ''' <summary>sip:user@domain from a URI, without port or parameters of the host part.</summary>
        Public Shared Function AddressOfRecord(ByVal uri As String) As String
            Return Regex.Replace(uri, "^(sips?:[^@;>]*@?[^:;>]*).*$", "$1")
        End Function
    End Class

    ''' <summary>One call: a dialog with its route, media and state.</summary>
    Friend Class SipCall
        Public SessionId As Integer
        Public CallId As String
        Public LocalHeader As String
        Public RemoteHeader As String
        Public RemoteTarget As String
        Public RouteSet As New List(Of String)
        Public CSeq As Integer = 1
        Public Incoming As Boolean
        Public Answered As Boolean
        Public Ended As Boolean
        Public Invite As SipMessage
        Public RemoteMedia As IPEndPoint
        Public RemoteDtmfPayload As Integer = 101
        Public Codec As String = ""
        Public OnHold As Boolean
        Public Referrer As SipCall
        Public ReferCSeq As Integer
        Public LastDtmfStamp As Long = -1
        Public DtmfStamp As UInteger
        Public DtmfSequence As UShort
    End Class

    ''' <summary>
    ''' The user agent. Requests and responses go to the SIP server; one thread reads SIP and one
    ''' reads RTP. The events are posted to the thread that initialized the engine, where it has a
    ''' message loop, so the form's Invoke and MsgBox calls work; else they run on the reading thread.
    ''' </summary>
    Friend Class SipEngine
        Public ReadOnly Options As New Dictionary(Of String, Object)
        Public ReadOnly AudioCodecs As New List(Of AUDIOCODEC_TYPE)
        Public DtmfPayload As Integer = 0
        Private ReadOnly _callbacks As SIPCallbacks
        Private ReadOnly _context As SynchronizationContext
        Private ReadOnly _userName, _displayName, _agent, _domain, _localIP As String
        Private ReadOnly _localPort As Integer
        Private ReadOnly _server As IPEndPoint
        Private ReadOnly _sip, _rtp As UdpClient
        Private ReadOnly _calls As New Dictionary(Of Integer, SipCall)
        Private ReadOnly _callsById As New Dictionary(Of String, SipCall)
        Private ReadOnly _registerCallId As String = NewId()
        Private _registerCSeq As Integer
        Private _registerTimer As Timer
        Private _closed As Boolean
        Private Shared _nextSession As Integer = 0
        Private Shared ReadOnly Random As New Random()
        Private ReadOnly Names As New Dictionary(Of Integer, String) From {{0, "PCMU"}, {4, "G723"}, {8, "PCMA"}, {18, "G729"}, {97, "iLBC"}}

        Public Sub New(ByVal callbacks As SIPCallbacks, ByVal userName As String, ByVal displayName As String, ByVal agent As String, ByVal localIP As String,
                       ByVal localPort As Integer, ByVal domain As String, ByVal server As String, ByVal serverPort As Integer)
            _callbacks = callbacks
            _context = SynchronizationContext.Current
            _userName = userName
            _displayName = displayName
            _agent = agent
            _domain = domain
            _localIP = localIP
            _localPort = localPort
            _server = New IPEndPoint(Dns.GetHostAddresses(server).First(Function(a) a.AddressFamily = AddressFamily.InterNetwork), serverPort)
            _sip = New UdpClient(New IPEndPoint(IPAddress.Parse(localIP), localPort))
            Try
                _rtp = New UdpClient(New IPEndPoint(IPAddress.Parse(localIP), 0))
            Catch ex As Exception
                _sip.Close()
                Throw
            End Try
            Start(AddressOf ReadSip)
            Start(AddressOf ReadRtp)
        End Sub

        Private Shared Sub Start(ByVal body As ThreadStart)
            Dim t As New Thread(body)
            t.IsBackground = True
            t.Start()
        End Sub

        ''' <summary>Closes both sockets, so the next engine can bind the same port; waits for nothing.</summary>
        Public Sub Close()
            SyncLock Me
                If _registerTimer IsNot Nothing Then _registerTimer.Dispose()
                _closed = True
                _sip.Close()
                _rtp.Close()
            End SyncLock
        End Sub

        Private Shared Function NewId() As String
            Return Guid.NewGuid().ToString("N").Substring(0, 16)
        End Function

        Private ReadOnly Property LocalUri As String
            Get
                Return "sip:" & _userName & "@" & _domain
            End Get
        End Property

        Private ReadOnly Property Contact As String
            Get
                Return "<sip:" & _userName & "@" & _localIP & ":" & _localPort & ">"
            End Get
        End Property

        Private Sub Raise(ByVal action As Action(Of SIPCallbacks))
            Dim run As SendOrPostCallback = Sub(state) If _callbacks.Connected Then action(_callbacks)
            If _context IsNot Nothing Then _context.Post(run, Nothing) Else run(Nothing)
        End Sub

        Private Sub Send(ByVal text As String)
            Dim data As Byte() = Encoding.UTF8.GetBytes(text)
            _sip.Send(data, data.Length, _server)
        End Sub

        Private Function Request(ByVal method As String, ByVal uri As String, ByVal routes As List(Of String), ByVal from As String, ByVal [to] As String, ByVal callId As String,
                                 ByVal cseq As Integer, ByVal branch As String, ByVal extra As String, ByVal body As String) As String
            Dim sb As New StringBuilder
            sb.Append(method & " " & uri & " SIP/2.0" & vbCrLf)
            sb.Append("Via: SIP/2.0/UDP " & _localIP & ":" & _localPort & ";branch=" & branch & ";rport" & vbCrLf)
            sb.Append("Max-Forwards: 70" & vbCrLf)
            For Each r As String In routes
                sb.Append("Route: " & r & vbCrLf)
            Next
            sb.Append("From: " & from & vbCrLf & "To: " & [to] & vbCrLf & "Call-ID: " & callId & vbCrLf & "CSeq: " & cseq & " " & method & vbCrLf)
            sb.Append(extra)
            If _agent <> "" Then sb.Append("User-Agent: " & _agent & vbCrLf)
            sb.Append("Content-Length: " & Encoding.UTF8.GetByteCount(body) & vbCrLf & vbCrLf & body)
            Return sb.ToString()
        End Function

        ''' <summary>A request inside the call's dialog, through its route set to its remote target.</summary>
        Private Sub InDialog(ByVal c As SipCall, ByVal method As String, ByVal extra As String, ByVal body As String)
            c.CSeq += 1
            Send(Request(method, c.RemoteTarget, c.RouteSet, c.LocalHeader, c.RemoteHeader, c.CallId, c.CSeq, "z9hG4bK" & NewId(), extra, body))
        End Sub

        Private Sub Respond(ByVal req As SipMessage, ByVal code As Integer, ByVal reason As String, Optional ByVal toTag As String = "",
                            Optional ByVal extra As String = "", Optional ByVal body As String = "")
            Dim sb As New StringBuilder
            sb.Append("SIP/2.0 " & code & " " & reason & vbCrLf)
            For Each v As String In req.All("Via")
                sb.Append("Via: " & v & vbCrLf)
            Next
            If req.Method = "INVITE" And code > 100 And code < 300 Then
                For Each r As String In req.All("Record-Route")
                    sb.Append("Record-Route: " & r & vbCrLf)
                Next
                extra = "Contact: " & Contact & vbCrLf & extra
            End If
            Dim [to] As String = req.Header("To")
            If SipMessage.Tag([to]) = "" Then [to] &= ";tag=" & If(toTag = "", NewId(), toTag)
            sb.Append("From: " & req.Header("From") & vbCrLf & "To: " & [to] & vbCrLf & "Call-ID: " & req.CallId & vbCrLf & "CSeq: " & req.CSeq & vbCrLf & extra)
            sb.Append("Content-Length: " & Encoding.UTF8.GetByteCount(body) & vbCrLf & vbCrLf & body)
            Send(sb.ToString())
        End Sub

#Region "Registration"
        Public Function Register(ByVal expires As Integer) As Integer
            SyncLock Me
                _registerCSeq += 1
                Dim from As String = """" & _displayName & """ <" & LocalUri & ">;tag=" & NewId()
                Send(Request("REGISTER", "sip:" & _domain, New List(Of String), from, "<" & LocalUri & ">", _registerCallId, _registerCSeq, "z9hG4bK" & NewId(),
                             "Contact: " & Contact & vbCrLf & "Expires: " & expires & vbCrLf, ""))
                If expires > 0 Then
                    If _registerTimer IsNot Nothing Then _registerTimer.Dispose()
                    Dim cseq As Integer = _registerCSeq
                    _registerTimer = New Timer(Sub(state) RegisterTimeout(cseq), Nothing, 4000, Timeout.Infinite)
                End If
                Return 0
            End SyncLock
        End Function

        Private Sub RegisterTimeout(ByVal cseq As Integer)
            SyncLock Me
                If cseq <> _registerCSeq Then Return
                _registerCSeq += 1
            End SyncLock
            Raise(Sub(cb) cb.onRegisterFailure?.Invoke(cb.CallbackObject, 408, "Request Timeout"))
        End Sub

        Private Sub OnRegisterResponse(ByVal res As SipMessage)
            If res.Code < 200 Or CInt(res.CSeq.Split(" "c)(0)) <> _registerCSeq Or res.Header("Contact") Is Nothing And res.Code = 200 Then Return
            _registerCSeq += 1
            If res.Code < 300 Then
                Raise(Sub(cb) cb.onRegisterSuccess?.Invoke(cb.CallbackObject, res.Code, res.Reason))
            Else
                Raise(Sub(cb) cb.onRegisterFailure?.Invoke(cb.CallbackObject, res.Code, res.Reason))
            End If
        End Sub
#End Region

#Region "Calls"
        Private Function Sdp(ByVal payloads As IEnumerable(Of Integer), ByVal dtmf As Integer, ByVal direction As String) As String
            Dim port As Integer = DirectCast(_rtp.Client.LocalEndPoint, IPEndPoint).Port
            Dim list As List(Of Integer) = payloads.ToList()
            If dtmf > 0 Then list.Add(dtmf)
            Dim sb As New StringBuilder
            sb.Append("v=0" & vbCrLf & "o=- " & port & " " & Environment.TickCount & " IN IP4 " & _localIP & vbCrLf & "s=" & _agent & vbCrLf)
            sb.Append("c=IN IP4 " & _localIP & vbCrLf & "t=0 0" & vbCrLf & "m=audio " & port & " RTP/AVP " & String.Join(" ", list) & vbCrLf)
            For Each p As Integer In payloads
                sb.Append("a=rtpmap:" & p & " " & Names(p) & "/8000" & vbCrLf)
            Next
            If dtmf > 0 Then sb.Append("a=rtpmap:" & dtmf & " telephone-event/8000" & vbCrLf & "a=fmtp:" & dtmf & " 0-15" & vbCrLf)
            Return sb.Append("a=" & direction & vbCrLf).ToString()
        End Function

        Private ReadOnly Property OfferPayloads As IEnumerable(Of Integer)
            Get
                Return AudioCodecs.Where(Function(a) a <> AUDIOCODEC_TYPE.AUDIOCODEC_DTMF).Select(Function(a) CInt(a))
            End Get
        End Property

        Private ReadOnly Property LocalDtmf As Integer
            Get
                If DtmfPayload > 0 Then Return DtmfPayload
                Return If(AudioCodecs.Contains(AUDIOCODEC_TYPE.AUDIOCODEC_DTMF), 101, 0)
            End Get
        End Property

        ''' <summary>Reads the far side's media address, first codec and DTMF payload; the direction it asks for.</summary>
        Private Function ReadSdp(ByVal c As SipCall, ByVal body As String) As String
            Dim host As Match = Regex.Match(body, "c=IN IP4 (\S+)")
            Dim media As Match = Regex.Match(body, "m=audio (\d+) RTP/AVP ([\d ]+)")
            If Not host.Success Or Not media.Success Then Return ""
            c.RemoteMedia = New IPEndPoint(IPAddress.Parse(host.Groups(1).Value), CInt(media.Groups(1).Value))
            Dim dtmf As Match = Regex.Match(body, "a=rtpmap:(\d+) telephone-event")
            c.RemoteDtmfPayload = If(dtmf.Success, CInt(dtmf.Groups(1).Value), 0)
            Dim offered As IEnumerable(Of Integer) = media.Groups(2).Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) CInt(p))
            Dim chosen As Integer = offered.Where(Function(p) OfferPayloads.Contains(p)).DefaultIfEmpty(offered.First()).First()
            c.Codec = If(Names.ContainsKey(chosen), Names(chosen), CStr(chosen))
            Dim direction As Match = Regex.Match(body, "a=(sendonly|recvonly|inactive|sendrecv)")
            If host.Groups(1).Value = "0.0.0.0" Then Return "inactive"
            Return If(direction.Success, direction.Groups(1).Value, "sendrecv")
        End Function

        Private Function AnswerSdp(ByVal c As SipCall, ByVal offerDirection As String) As String
            Dim answer As String = "sendrecv"
            If offerDirection = "sendonly" Then answer = "recvonly"
            If offerDirection = "recvonly" Then answer = "sendonly"
            If offerDirection = "inactive" Then answer = "inactive"
            Dim chosen As Integer = Names.First(Function(n) n.Value = c.Codec).Key
            Return Sdp({chosen}, If(LocalDtmf > 0, c.RemoteDtmfPayload, 0), answer)
        End Function

        Public Function MakeCall(ByVal callee As String) As Integer
            SyncLock Me
                _nextSession += 1
                Dim c As New SipCall With {.SessionId = _nextSession}
                _calls(c.SessionId) = c
                SendInvite(c, callee)
                Return c.SessionId
            End SyncLock
        End Function

        ''' <summary>A new INVITE for the call's session: to a number of our domain or to a SIP address.</summary>
        Private Sub SendInvite(ByVal c As SipCall, ByVal target As String)
            If Not target.StartsWith("sip:") Then target = "sip:" & target & If(target.Contains("@"), "", "@" & _domain)
            c.CallId = NewId()
            c.LocalHeader = """" & _displayName & """ <" & LocalUri & ">;tag=" & NewId()
            c.RemoteHeader = "<" & target & ">"
            c.RemoteTarget = target
            Dim invite As String = Request("INVITE", target, New List(Of String), c.LocalHeader, c.RemoteHeader, c.CallId, c.CSeq, "z9hG4bK" & NewId(),
                                           "Contact: " & Contact & vbCrLf & "Content-Type: application/sdp" & vbCrLf, Sdp(OfferPayloads, LocalDtmf, "sendrecv"))
            c.Invite = SipMessage.Parse(invite)
            _callsById(c.CallId) = c
            Send(invite)
        End Sub

        Public Function Answer(ByVal sessionId As Integer) As Integer
            SyncLock Me
                If Not _calls.ContainsKey(sessionId) OrElse Not _calls(sessionId).Incoming Or _calls(sessionId).Answered Then Return -1
                Dim c As SipCall = _calls(sessionId)
                c.Answered = True
                Respond(c.Invite, 200, "OK", SipMessage.Tag(c.LocalHeader), "Content-Type: application/sdp" & vbCrLf, AnswerSdp(c, ReadSdp(c, c.Invite.Body)))
                Return 0
            End SyncLock
        End Function

        Public Function Reject(ByVal sessionId As Integer, ByVal code As Integer, ByVal reason As String) As Integer
            SyncLock Me
                If Not _calls.ContainsKey(sessionId) OrElse Not _calls(sessionId).Incoming Or _calls(sessionId).Answered Then Return -1
                Dim c As SipCall = _calls(sessionId)
                Respond(c.Invite, code, reason, SipMessage.Tag(c.LocalHeader))
                Forget(c)
                Return 0
            End SyncLock
        End Function

        ''' <summary>CANCEL before an answer, BYE after it.</summary>
        Public Function Terminate(ByVal sessionId As Integer) As Integer
            SyncLock Me
                If Not _calls.ContainsKey(sessionId) Then Return -1
                Dim c As SipCall = _calls(sessionId)
                If c.Answered Then
                    InDialog(c, "BYE", "", "")
                ElseIf c.Incoming Then
                    Respond(c.Invite, 480, "Temporarily Unavailable", SipMessage.Tag(c.LocalHeader))
                Else
                    Dim branch As String = Regex.Match(c.Invite.Header("Via"), "branch=([^;]+)").Groups(1).Value
                    Send(Request("CANCEL", c.RemoteTarget, New List(Of String), c.LocalHeader, c.RemoteHeader, c.CallId, c.CSeq, branch, "", ""))
                End If
                Forget(c)
                Return 0
            End SyncLock
        End Function

        Private Sub Forget(ByVal c As SipCall)
            c.Ended = True
            If _calls.ContainsKey(c.SessionId) AndAlso _calls(c.SessionId) Is c Then _calls.Remove(c.SessionId)
        End Sub

        ''' <summary>The ACK of a final answer: a new transaction after 2xx, the INVITE's own after an error.</summary>
        Private Sub Ack(ByVal c As SipCall, ByVal res As SipMessage)
            If res.Code < 300 Then
                Send(Request("ACK", c.RemoteTarget, c.RouteSet, c.LocalHeader, c.RemoteHeader, c.CallId, CInt(res.CSeq.Split(" "c)(0)), "z9hG4bK" & NewId(), "", ""))
            Else
                Dim branch As String = Regex.Match(c.Invite.Header("Via"), "branch=([^;]+)").Groups(1).Value
                Send(Request("ACK", c.Invite.FirstLine.Split(" "c)(1), New List(Of String), c.LocalHeader, res.Header("To"), c.CallId, CInt(res.CSeq.Split(" "c)(0)), branch, "", ""))
            End If
        End Sub

        Private Sub OnInviteResponse(ByVal c As SipCall, ByVal res As SipMessage)
            Dim sid As Integer = c.SessionId
            If res.Code >= 200 And SipMessage.Tag(c.RemoteHeader) = "" Then c.RemoteHeader = res.Header("To")
            If res.Code < 200 Then
                If c.Ended Or c.Answered Then Return
                If res.Code = 100 And c.Referrer Is Nothing Then
                    Raise(Sub(cb) cb.onInviteTrying?.Invoke(cb.CallbackObject, sid, LocalUri, SipMessage.Uri(c.RemoteHeader)))
                ElseIf res.Code = 180 Or res.Code = 183 Then
                    If res.Body <> "" Then ReadSdp(c, res.Body)
                    If c.Referrer IsNot Nothing Then
                        Raise(Sub(cb) cb.onTransferRinging?.Invoke(cb.CallbackObject, sid, False))
                    Else
                        Raise(Sub(cb) cb.onInviteRinging?.Invoke(cb.CallbackObject, sid, res.Body <> "", False, c.Codec, ""))
                    End If
                End If
            ElseIf res.Code < 300 Then
                Dim again As Boolean = c.Answered
                If Not again Then
                    c.Answered = True
                    If res.Header("Contact") IsNot Nothing Then c.RemoteTarget = SipMessage.Uri(res.Header("Contact"))
                    c.RouteSet = res.All("Record-Route")
                    c.RouteSet.Reverse()
                    ReadSdp(c, res.Body)
                End If
                Ack(c, res)
                If again Then Return
                If c.Ended Then
                    InDialog(c, "BYE", "", "")
                ElseIf c.Referrer IsNot Nothing Then
                    EndTransfer(c, res, True)
                    Raise(Sub(cb) cb.onPASVTransferSuccess?.Invoke(cb.CallbackObject, sid, False))
                Else
                    Raise(Sub(cb) cb.onInviteAnswered?.Invoke(cb.CallbackObject, sid, False, res.Code, res.Reason, c.Codec, ""))
                End If
            Else
                Ack(c, res)
                _callsById.Remove(c.CallId)
                If c.Ended Then Return
                If res.Code < 400 And res.Header("Contact") IsNot Nothing Then
                    Dim target As String = SipMessage.Uri(res.Header("Contact"))
                    Raise(Sub(cb) cb.onInviteBeginingForward?.Invoke(cb.CallbackObject, target))
                    c.CSeq += 1
                    SendInvite(c, target)
                ElseIf c.Referrer IsNot Nothing Then
                    EndTransfer(c, res, False)
                    Raise(Sub(cb) cb.onPASVTransferFailure?.Invoke(cb.CallbackObject, sid, res.Code, res.Reason))
                Else
                    Forget(c)
                    Raise(Sub(cb) cb.onInviteFailure?.Invoke(cb.CallbackObject, sid, res.Code, res.Reason))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Tells the party that referred the outcome; after success the new call takes the
        ''' session and the old one ends, after failure the old call keeps it.
        ''' </summary>
        Private Sub EndTransfer(ByVal c As SipCall, ByVal res As SipMessage, ByVal success As Boolean)
            Dim old As SipCall = c.Referrer
            c.Referrer = Nothing
            InDialog(old, "NOTIFY", "Event: refer;id=" & old.ReferCSeq & vbCrLf & "Subscription-State: terminated;reason=noresource" & vbCrLf &
                     "Content-Type: message/sipfrag;version=2.0" & vbCrLf, "SIP/2.0 " & res.Code & " " & res.Reason & vbCrLf)
            If success Then
                InDialog(old, "BYE", "", "")
                _callsById.Remove(old.CallId)
            Else
                _calls(old.SessionId) = old
            End If
        End Sub

        Public Function SendDtmf(ByVal sessionId As Integer, ByVal code As Integer) As Integer
            SyncLock Me
                If code < 0 OrElse Not _calls.ContainsKey(sessionId) OrElse _calls(sessionId).RemoteMedia Is Nothing Or _calls(sessionId).RemoteDtmfPayload = 0 Then Return -1
                Dim c As SipCall = _calls(sessionId)
                c.DtmfStamp += 1600UI
                For i As Integer = 0 To 5
                    Dim packet(15) As Byte
                    c.DtmfSequence = CUShort((c.DtmfSequence + 1) Mod 65536)
                    packet(0) = &H80
                    packet(1) = CByte(c.RemoteDtmfPayload Or If(i = 0, &H80, 0))
                    packet(2) = CByte(c.DtmfSequence >> 8) : packet(3) = CByte(c.DtmfSequence And 255)
                    BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CInt(c.DtmfStamp))).CopyTo(packet, 4)
                    BitConverter.GetBytes(IPAddress.HostToNetworkOrder(c.SessionId)).CopyTo(packet, 8)
                    packet(12) = CByte(code)
                    packet(13) = CByte(If(i >= 3, &H80, 0) Or 10)
                    Dim duration As Integer = Math.Min(i + 1, 4) * 160
                    packet(14) = CByte(duration >> 8) : packet(15) = CByte(duration And 255)
                    _rtp.Send(packet, packet.Length, c.RemoteMedia)
                Next
                Return 0
            End SyncLock
        End Function
#End Region

#Region "Reading"
        ''' <summary>
        ''' The next datagram, or Nothing once the socket is closed. An ICMP "port unreachable" for an
        ''' earlier send also ends a Receive, and is passed over.
        ''' </summary>
        Private Function Receive(ByVal socket As UdpClient) As Byte()
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Do
                Try
                    Return socket.Receive(from)
                Catch ex As Exception
                    If _closed Then Return Nothing
                End Try
            Loop
        End Function

        Private Sub ReadSip()
            Do
                Dim data As Byte() = Receive(_sip)
                If data Is Nothing Then Return
                Try
                    Dim m As SipMessage = SipMessage.Parse(Encoding.UTF8.GetString(data))
                    SyncLock Me
                        If m.IsResponse Then OnResponse(m) Else OnRequest(m)
                    End SyncLock
                Catch ex As Exception
                End Try
            Loop
        End Sub

        ''' <summary>RFC 2833 events at our media port: one callback per key, told apart by timestamp.</summary>
        Private Sub ReadRtp()
            Do
                Dim data As Byte() = Receive(_rtp)
                If data Is Nothing Then Return
                If data.Length < 16 Then Continue Do
                SyncLock Me
                    Dim c As SipCall = _calls.Values.FirstOrDefault(Function(x) x.Answered And (data(1) And &H7F) = x.RemoteDtmfPayload)
                    Dim stamp As Long = CUInt(IPAddress.NetworkToHostOrder(BitConverter.ToInt32(data, 4)) And &HFFFFFFFFL)
                    If c Is Nothing OrElse stamp = c.LastDtmfStamp Then Continue Do
                    c.LastDtmfStamp = stamp
                    Dim sid As Integer = c.SessionId
                    Dim tone As Integer = data(12)
                    Raise(Sub(cb) cb.onRecvDtmfTone?.Invoke(cb.CallbackObject, sid, tone))
                End SyncLock
            Loop
        End Sub

        Private Sub OnResponse(ByVal res As SipMessage)
            If res.CallId = _registerCallId Then
                OnRegisterResponse(res)
            ElseIf res.Method = "INVITE" And _callsById.ContainsKey(res.CallId) Then
                OnInviteResponse(_callsById(res.CallId), res)
            End If
        End Sub

        Private Sub OnRequest(ByVal req As SipMessage)
            Dim c As SipCall = Nothing
            _callsById.TryGetValue(req.CallId, c)
            Select Case req.Method
                Case "INVITE"
                    If c Is Nothing Then
                        Incoming(req)
                    ElseIf SipMessage.Tag(req.Header("To")) <> "" Then
                        Reinvite(c, req)
                    End If
                Case "ACK"
                Case "BYE", "CANCEL"
                    Respond(req, 200, "OK")
                    If c Is Nothing Then Return
                    If req.Method = "CANCEL" Then
                        If c.Answered Then Return
                        Respond(c.Invite, 487, "Request Terminated", SipMessage.Tag(c.LocalHeader))
                    End If
                    _callsById.Remove(c.CallId)
                    If c.Ended OrElse Not _calls.ContainsKey(c.SessionId) OrElse _calls(c.SessionId) IsNot c Then Return
                    Forget(c)
                    Dim sid As Integer = c.SessionId
                    Raise(Sub(cb) cb.onInviteClosed?.Invoke(cb.CallbackObject, sid))
                Case "REFER"
                    If c Is Nothing OrElse Not c.Answered Or req.Header("Refer-To") Is Nothing Then
                        Respond(req, 481, "Call/Transaction Does Not Exist")
                        Return
                    End If
                    Respond(req, 202, "Accepted")
                    Transfer(c, req)
                Case "MESSAGE"
                    Respond(req, 200, "OK")
                    Dim body As New StringBuilder(req.Body)
                    If c IsNot Nothing Then
                        Dim sid As Integer = c.SessionId
                        Raise(Sub(cb) cb.onRecvMessage?.Invoke(cb.CallbackObject, sid, body))
                    Else
                        Dim from As String = req.Header("From")
                        Raise(Sub(cb) cb.onRecvPagerMessage?.Invoke(cb.CallbackObject, SipMessage.Uri(from), SipMessage.DisplayName(from), body))
                    End If
                Case "INFO"
                    If c Is Nothing Then
                        Respond(req, 481, "Call/Transaction Does Not Exist")
                        Return
                    End If
                    Respond(req, 200, "OK")
                    Dim sid As Integer = c.SessionId
                    Dim body As New StringBuilder(req.Body)
                    Raise(Sub(cb) cb.onRecvInfo?.Invoke(cb.CallbackObject, sid, body))
                Case "OPTIONS"
                    Respond(req, 200, "OK", "", "Allow: INVITE, ACK, CANCEL, BYE, REFER, MESSAGE, INFO, OPTIONS, NOTIFY" & vbCrLf & "Accept: application/sdp" & vbCrLf)
                    Dim text As New StringBuilder(req.Text)
                    Raise(Sub(cb) cb.onRecvOptions?.Invoke(cb.CallbackObject, text))
                Case "NOTIFY"
                    Respond(req, 200, "OK")
                    If (req.Header("Event") & "").StartsWith("message-summary") Then MessageSummary(req.Body)
                Case Else
                    Respond(req, 501, "Not Implemented")
            End Select
        End Sub

        Private Sub Incoming(ByVal req As SipMessage)
            _nextSession += 1
            Dim c As New SipCall With {.SessionId = _nextSession, .Incoming = True, .Invite = req, .CallId = req.CallId}
            c.RemoteHeader = req.Header("From")
            c.LocalHeader = req.Header("To") & ";tag=" & NewId()
            c.RemoteTarget = SipMessage.Uri(req.Header("Contact"))
            c.RouteSet = req.All("Record-Route")
            c.CSeq = 0
            ReadSdp(c, req.Body)
            _calls(c.SessionId) = c
            _callsById(c.CallId) = c
            Respond(req, 180, "Ringing", SipMessage.Tag(c.LocalHeader))
            Dim sid As Integer = c.SessionId
            Dim from As String = req.Header("From")
            Dim [to] As String = req.Header("To")
            Raise(Sub(cb) cb.onInviteIncoming?.Invoke(cb.CallbackObject, sid, SipMessage.AddressOfRecord(SipMessage.Uri(from)), SipMessage.DisplayName(from),
                                              SipMessage.AddressOfRecord(SipMessage.Uri([to])), SipMessage.DisplayName([to]), c.Codec, "", False))
        End Sub

        ''' <summary>A new offer in the call: answered with 200; hold, its end, or an update.</summary>
        Private Sub Reinvite(ByVal c As SipCall, ByVal req As SipMessage)
            Dim direction As String = ReadSdp(c, req.Body)
            If req.Header("Contact") IsNot Nothing Then c.RemoteTarget = SipMessage.Uri(req.Header("Contact"))
            Respond(req, 200, "OK", "", "Content-Type: application/sdp" & vbCrLf, If(direction = "", "", AnswerSdp(c, direction)))
            Dim sid As Integer = c.SessionId
            Dim hold As Boolean = direction = "sendonly" Or direction = "inactive"
            If hold And Not c.OnHold Then
                Raise(Sub(cb) cb.onRemoteHold?.Invoke(cb.CallbackObject, sid))
            ElseIf c.OnHold And direction = "sendrecv" Then
                Raise(Sub(cb) cb.onRemoteUnHold?.Invoke(cb.CallbackObject, sid))
            Else
                Raise(Sub(cb) cb.onInviteUpdated?.Invoke(cb.CallbackObject, sid, False, c.Codec, ""))
            End If
            c.OnHold = hold
        End Sub

        ''' <summary>Calls the Refer-To target under the same session; the outcome ends or keeps the old call.</summary>
        Private Sub Transfer(ByVal old As SipCall, ByVal req As SipMessage)
            Dim target As String = SipMessage.Uri(req.Header("Refer-To"))
            Dim sid As Integer = old.SessionId
            Raise(Sub(cb) cb.onTransferTrying?.Invoke(cb.CallbackObject, sid, target))
            old.ReferCSeq = CInt(req.CSeq.Split(" "c)(0))
            Dim c As New SipCall With {.SessionId = sid, .Referrer = old}
            _calls(sid) = c
            SendInvite(c, target)
        End Sub

        ''' <summary>The Voice-Message and Fax-Message lines: "new/old (urgent new/urgent old)".</summary>
        Private Sub MessageSummary(ByVal body As String)
            Dim account As String = Regex.Match(body, "Message-Account:\s*(\S+)", RegexOptions.IgnoreCase).Groups(1).Value
            If account = "" Then account = LocalUri
            For Each kind As String In {"Voice", "Fax"}
                Dim m As Match = Regex.Match(body, kind & "-Message:\s*(\d+)/(\d+)(?:\s*\((\d+)/(\d+)\))?", RegexOptions.IgnoreCase)
                If Not m.Success Then Continue For
                Dim n() As Integer = {1, 2, 3, 4}.Select(Function(g) If(m.Groups(g).Success, CInt(m.Groups(g).Value), 0)).ToArray()
                If kind = "Voice" Then
                    Raise(Sub(cb) cb.onWaitingVoiceMessage?.Invoke(cb.CallbackObject, account, n(2), n(3), n(0), n(1)))
                Else
                    Raise(Sub(cb) cb.onWaitingFaxMessage?.Invoke(cb.CallbackObject, account, n(2), n(3), n(0), n(1)))
                End If
            Next
        End Sub
#End Region
    End Class
End Namespace
