Imports System.Reflection
Imports System.Text

Namespace PortSIP
    ''' <summary>
    ''' The events that the SIP engine raises, each connected to the function of the same name on
    ''' the object that receives them. A release disconnects them all at once.
    ''' </summary>
    Public Class SIPCallbacks
        ''' <summary>
        ''' Set once by the constructor from the caller's value. The class itself only stores it.
        ''' </summary>
        Public ReadOnly CallbackObject As Integer
        ''' <summary>
        ''' Starts True for a new set. Only releaseCallbackHandlers sets it False.
        ''' </summary>
        Public Connected As Boolean = True
        ''' <summary>
        ''' Each on* field's Func type lists the parameter types of the receiving object's method,
        ''' in order, with Integer last as the return type. For example, onRegisterSuccess binds to
        ''' a method taking (Integer, Integer, String) and returning Integer.
        ''' </summary>
        Public onRegisterSuccess, onRegisterFailure As Func(Of Integer, Integer, String, Integer)
        Public onInviteIncoming As Func(Of Integer, Integer, String, String, String, String, String, String, Boolean, Integer)
        Public onInviteTrying As Func(Of Integer, Integer, String, String, Integer)
        Public onInviteRinging As Func(Of Integer, Integer, Boolean, Boolean, String, String, Integer)
        Public onInviteAnswered As Func(Of Integer, Integer, Boolean, Integer, String, String, String, Integer)
        ''' <summary>
        ''' Names declared together share one signature. A method that differs from its line's type
        ''' will not bind and leaves its field Nothing.
        ''' </summary>
        Public onInviteFailure, onPASVTransferFailure As Func(Of Integer, Integer, Integer, String, Integer)
        Public onInviteClosed, onRemoteHold, onRemoteUnHold As Func(Of Integer, Integer, Integer)
        Public onInviteUpdated As Func(Of Integer, Integer, Boolean, String, String, Integer)
        Public onInviteBeginingForward As Func(Of Integer, String, Integer)
        Public onTransferTrying As Func(Of Integer, Integer, String, Integer)
        Public onTransferRinging, onPASVTransferSuccess As Func(Of Integer, Integer, Boolean, Integer)
        Public onRecvPagerMessage As Func(Of Integer, String, String, StringBuilder, Integer)
        Public onRecvMessage, onRecvInfo As Func(Of Integer, Integer, StringBuilder, Integer)
        Public onRecvOptions As Func(Of Integer, StringBuilder, Integer)
        Public onWaitingVoiceMessage, onWaitingFaxMessage As Func(Of Integer, String, Integer, Integer, Integer, Integer, Integer)
        Public onRecvDtmfTone As Func(Of Integer, Integer, Integer, Integer)

        ''' <summary>
        ''' Reflection fills every public field whose name starts with "on". CallbackObject and
        ''' Connected do not match, so only the delegate fields are set. Each gets a delegate to the
        ''' instance method of the same name on callbackEvents.
        ''' </summary>
        Public Sub New(ByVal callbackObject As Integer, ByVal callbackEvents As Object)
            Me.CallbackObject = callbackObject
            For Each field As FieldInfo In GetType(SIPCallbacks).GetFields()
                If field.Name.StartsWith("on") Then
                    ' ignoreCase False requires an exact, case-sensitive name match.
                    ' throwOnBindFailure False makes a missing or mismatched method give Nothing
                    ' instead of an exception. A bad handler therefore shows up as a Nothing
                    ' field, not as an error at construction.
                    field.SetValue(Me, [Delegate].CreateDelegate(field.FieldType, callbackEvents, field.Name, False, False))
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The SDK's core: one SIP engine for the object that receives its events. Every member
    ''' checks the engine's handle first, so calls made before initialize or after unInitialize
    ''' do nothing and return False, 0 or a failure.
    ''' </summary>
    Public Class PortSIPCore
        ''' <summary>
        ''' Zero means no engine exists. Each member below tests it before reaching native code.
        ''' </summary>
        Private _sipLibHandle As IntPtr
        Private ReadOnly _callbackObject As Integer
        Private ReadOnly _callbackEvents As Object
        ''' <summary>
        ''' Stays Nothing until createCallbackHandlers runs, and initialize refuses to start while
        ''' it is Nothing.
        ''' </summary>
        Private _callbacks As SIPCallbacks

        Public Sub New(ByVal callbackObject As Integer, ByVal callbackEvents As Object)
            _callbackObject = callbackObject
            _callbackEvents = callbackEvents
            _sipLibHandle = IntPtr.Zero
        End Sub

        ''' <summary>
        ''' Builds a fresh set on each call and drops the reference to any earlier set without
        ''' marking it disconnected.
        ''' </summary>
        Public Sub createCallbackHandlers()
            _callbacks = New SIPCallbacks(_callbackObject, _callbackEvents)
        End Sub

        ''' <summary>
        ''' Marks the current set disconnected, then drops the reference. The engine handle is left
        ''' as it is, so this can run before or after unInitialize.
        ''' </summary>
        Public Sub releaseCallbackHandlers()
            If _callbacks IsNot Nothing Then
                _callbacks.Connected = False
                _callbacks = Nothing
            End If
        End Sub

        Public Function initialize(ByVal transportType As TRANSPORT_TYPE, ByVal logLevel As PORTSIP_LOG_LEVEL, ByVal maximumLines As Integer, ByVal userName As String,
                                   ByVal displayName As String, ByVal authName As String, ByVal password As String, ByVal agent As String, ByVal localIP As String,
                                   ByVal localSIPPort As Integer, ByVal userDomain As String, ByVal sipServer As String, ByVal sipServerPort As Integer,
                                   ByVal outboundServer As String, ByVal outboundServerPort As Integer, ByVal STUNServer As String, ByVal STUNServerPort As Integer) As Boolean
            ' Required order: createCallbackHandlers first, then initialize. A second initialize
            ' while an engine is live returns False without touching it, so False does not always
            ' mean the native call failed.
            If _sipLibHandle <> IntPtr.Zero Or _callbacks Is Nothing Then
                Return False
            End If
            ' The SIPCallbacks object itself goes to the native initializer, together with every
            ' connection setting unchanged.
            _sipLibHandle = PortSIP_NativeMethods.PortSIP_initialize(_callbacks, transportType, logLevel, maximumLines, userName, displayName, authName, password, agent,
                                                                     localIP, localSIPPort, userDomain, sipServer, sipServerPort, outboundServer, outboundServerPort,
                                                                     STUNServer, STUNServerPort)
            ' On failure the handle remains Zero, so initialize can be called again.
            Return _sipLibHandle <> IntPtr.Zero
        End Function

        ''' <summary>
        ''' Zeroing the handle makes repeated calls do nothing and keeps later members from using a
        ''' released engine.
        ''' </summary>
        Public Sub unInitialize()
            If _sipLibHandle <> IntPtr.Zero Then
                PortSIP_NativeMethods.PortSIP_unInitialize(_sipLibHandle)
                _sipLibHandle = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' Returns -1 without an engine. Otherwise the native result is passed through as is.
        ''' </summary>
        Public Function setLicenseKey(ByVal key As String) As Integer
            If _sipLibHandle = IntPtr.Zero Then
                Return -1
            End If
            Return PortSIP_NativeMethods.PortSIP_setLicenseKey(_sipLibHandle, key)
        End Function

        Public Function registerServer(ByVal expires As Integer) As Boolean
            If _sipLibHandle = IntPtr.Zero Then
                Return False
            End If
            ' A native result of 0 becomes True. Any other code becomes False, so the caller
            ' cannot see which failure occurred.
            Return PortSIP_NativeMethods.PortSIP_registerServer(_sipLibHandle, expires) = 0
        End Function

        Public Sub unRegisterServer()
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_unRegisterServer(_sipLibHandle)
        End Sub

        Public Sub setAudioDeviceId(ByVal inputDeviceId As Integer, ByVal outputDeviceId As Integer)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setAudioDeviceId(_sipLibHandle, inputDeviceId, outputDeviceId)
        End Sub

        Public Sub enableAEC(ByVal state As Boolean)
            ' The enable and set options below all go through setOption with a fixed option name
            ' and the given value.
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "AEC", state)
        End Sub

        Public Sub enableVAD(ByVal state As Boolean)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "VAD", state)
        End Sub

        Public Sub enableCNG(ByVal state As Boolean)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "CNG", state)
        End Sub

        Public Sub enableAGC(ByVal state As Boolean)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "AGC", state)
        End Sub

        Public Sub setSrtpPolicy(ByVal policy As SRTP_POLICY)
            ' The enum is passed as its value, with no conversion here.
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "SRTP", policy)
        End Sub

        Public Sub setVideoResolution(ByVal resolution As VIDEO_RESOLUTION)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "VideoResolution", resolution)
        End Sub

        Public Sub setVideoQuality(ByVal quality As VIDEO_QUALITY)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "VideoQuality", quality)
        End Sub

        Public Sub setDtmfSamples(ByVal samples As Integer)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "DtmfSamples", samples)
        End Sub

        Public Sub muteMicrophone(ByVal mute As Boolean)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_setOption(_sipLibHandle, "MuteMicrophone", mute)
        End Sub

        Public Sub enableDTMFOfRFC2833(ByVal RTPPayloadOf2833 As Integer)
            ' Takes the RTP payload type for RFC 2833 events and passes it to the engine
            ' unchanged.
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_enableDTMFOfRFC2833(_sipLibHandle, RTPPayloadOf2833)
        End Sub

        Public Sub addAudioCodec(ByVal codecType As AUDIOCODEC_TYPE)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_addAudioCodec(_sipLibHandle, codecType)
        End Sub

        Public Sub clearAudioCodec()
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_clearAudioCodec(_sipLibHandle)
        End Sub

        ''' <summary>
        ''' Reports True without an engine, so "empty" also covers the uninitialized case.
        ''' </summary>
        Public Function isAudioCodecEmpty() As Boolean
            If _sipLibHandle = IntPtr.Zero Then
                Return True
            End If
            Return PortSIP_NativeMethods.PortSIP_isAudioCodecEmpty(_sipLibHandle)
        End Function

        Public Sub addVideoCodec(ByVal codecType As VIDEOCODEC_TYPE)
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_addVideoCodec(_sipLibHandle, codecType)
        End Sub

        Public Sub clearVideoCodec()
            If _sipLibHandle <> IntPtr.Zero Then PortSIP_NativeMethods.PortSIP_clearVideoCodec(_sipLibHandle)
        End Sub

        ''' <summary>Calls a number of the server's domain or a SIP address; the new session id, or 0 or less on failure.</summary>
        Public Function [call](ByVal callee As String, ByVal sendSdp As Boolean) As Integer
            ' -1 here means there is no engine.
            If _sipLibHandle = IntPtr.Zero Then
                Return -1
            End If
            Return PortSIP_NativeMethods.PortSIP_call(_sipLibHandle, callee, sendSdp)
        End Function

        ''' <summary>
        ''' Like call, terminateCall and rejectCall, this returns -1 without an engine and otherwise
        ''' the native result.
        ''' </summary>
        Public Function answerCall(ByVal sessionId As Integer) As Integer
            If _sipLibHandle = IntPtr.Zero Then
                Return -1
            End If
            Return PortSIP_NativeMethods.PortSIP_answerCall(_sipLibHandle, sessionId)
        End Function

        Public Function rejectCall(ByVal sessionId As Integer, ByVal code As Integer, ByVal reason As String) As Integer
            If _sipLibHandle = IntPtr.Zero Then
                Return -1
            End If
            ' The SIP response code and reason text go to the engine as given.
            Return PortSIP_NativeMethods.PortSIP_rejectCall(_sipLibHandle, sessionId, code, reason)
        End Function

        Public Function terminateCall(ByVal sessionId As Integer) As Integer
            If _sipLibHandle = IntPtr.Zero Then
                Return -1
            End If
            Return PortSIP_NativeMethods.PortSIP_terminateCall(_sipLibHandle, sessionId)
        End Function

        ''' <summary>Sends a key as an RFC 2833 event: 0 to 9, 10 for * and 11 for #.</summary>
        Public Function sendDtmf(ByVal sessionId As Integer, ByVal dtmf As Char) As Integer
            If _sipLibHandle = IntPtr.Zero Then
                Return -1
            End If
            ' The character's position in "0123456789*#" is the event code. For example, '5' gives
            ' 5, '*' gives 10 and '#' gives 11. Any other character gives -1, which reaches the
            ' native call as is.
            Return PortSIP_NativeMethods.PortSIP_sendDtmf(_sipLibHandle, sessionId, "0123456789*#".IndexOf(dtmf))
        End Function
    End Class
End Namespace
