' Wraps a native device library behind one Shared handle: initialize obtains it, unInitialize
' releases it, and each other method passes that handle plus its own arguments to the matching
' PortSIP_NativeMethods call. While the handle is IntPtr.Zero, every forwarding method skips
' native code and returns False or 0, or does nothing. Because the handle is Shared, all instances
' see the same state. Call initialize first, and call unInitialize only after any running preview
' or loopback test has been stopped.
Imports System.Text

Namespace PortSIP
    Public Class DeviceManager
        ''' <summary>
        ''' IntPtr.Zero means no live handle. Every method tests this before calling native code.
        ''' </summary>
        Private Shared _deviceManagerHandle As IntPtr

        Public Sub New()
            ' The handle is Shared, so a new instance uses the live handle of the earlier ones; only
            ' unInitialize releases and clears it.
        End Sub

        ''' <summary>
        ''' Returns False in two cases: a handle already exists, which is left as it is, or the
        ''' native call failed. A caller cannot tell these apart. A second instance calling this
        ''' after another instance has initialized gets False even though its other methods already
        ''' work.
        ''' </summary>
        Public Function initialize() As Boolean
            If _deviceManagerHandle <> IntPtr.Zero Then
                Return False
            End If
            _deviceManagerHandle = PortSIP_NativeMethods.Device_initialize()
            If _deviceManagerHandle = IntPtr.Zero Then
                Return False
            End If
            Return True
        End Function

        Public Sub unInitialize()
            ' Clearing the field after release makes a repeated call do nothing. It also sends
            ' every instance down the guarded path, so no method passes a released handle to
            ' native code.
            If Not _deviceManagerHandle = IntPtr.Zero Then
                PortSIP_NativeMethods.Device_unInitialize(_deviceManagerHandle)
                _deviceManagerHandle = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' The 0 returned without a handle looks the same as having no video devices.
        ''' </summary>
        Public Function getVideoDeviceNums() As Integer
            If _deviceManagerHandle = IntPtr.Zero Then
                Return 0
            End If

            Return PortSIP_NativeMethods.Device_getVideoDeviceNums(_deviceManagerHandle)
        End Function

        ''' <summary>
        ''' The native call writes the name into the caller's StringBuilder. deviceNameLength is
        ''' passed as the size it may fill, so the builder needs at least that capacity. The same
        ''' applies to the other name and IP getters.
        ''' </summary>
        Public Function getVideoDeviceName(deviceId As Integer, deviceName As StringBuilder, ByVal deviceNameLength As Integer) As Boolean
            If _deviceManagerHandle = IntPtr.Zero Then
                Return False
            End If
            Return PortSIP_NativeMethods.Device_getVideoDeviceName(_deviceManagerHandle, deviceId, deviceName, deviceNameLength)
        End Function

        Public Sub showCameraPropertyWindow(parentWindow As IntPtr, deviceId As Integer)
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_showCameraPropertyWindow(_deviceManagerHandle, parentWindow, deviceId)
        End Sub

        Public Function startVideoPreview(ByVal hwnd As IntPtr, ByVal deviceId As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer,
                                          ByVal height As Integer) As Boolean
            If _deviceManagerHandle = IntPtr.Zero Then
                Return False
            End If
            Return PortSIP_NativeMethods.Device_startVideoPreview(_deviceManagerHandle, hwnd, deviceId, x, y, width, height)
        End Function

        ''' <summary>
        ''' This stops preview only while the handle exists. After unInitialize it does nothing, so
        ''' call it before releasing the handle.
        ''' </summary>
        Public Sub stopVideoPreview()
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_stopVideoPreview(_deviceManagerHandle)
        End Sub

        Public Function getAudioInputDeviceNums() As Integer
            If _deviceManagerHandle = IntPtr.Zero Then
                Return 0
            End If
            Return PortSIP_NativeMethods.Device_getAudioInputDeviceNums(_deviceManagerHandle)
        End Function

        Public Function getAudioOutputDeviceNums() As Integer
            If _deviceManagerHandle = IntPtr.Zero Then
                Return 0
            End If
            Return PortSIP_NativeMethods.Device_getAudioOutputDeviceNums(_deviceManagerHandle)
        End Function

        Public Function getAudioInputDeviceName(ByVal deviceId As Integer, ByVal deviceName As StringBuilder, ByVal deviceNameLength As Integer) As Boolean
            If _deviceManagerHandle = IntPtr.Zero Then
                Return False
            End If
            Return PortSIP_NativeMethods.Device_getAudioInputDeviceName(_deviceManagerHandle, deviceId, deviceName, deviceNameLength)
        End Function

        Public Function getAudioOutputDeviceName(ByVal deviceId As Integer, ByVal deviceName As StringBuilder, ByVal deviceNameLength As Integer) As Boolean
            If _deviceManagerHandle = IntPtr.Zero Then
                Return False
            End If
            Return PortSIP_NativeMethods.Device_getAudioOutputDeviceName(_deviceManagerHandle, deviceId, deviceName, deviceNameLength)
        End Function

        ''' <summary>
        ''' Without a handle this returns 0, which looks the same as a real volume of 0.
        ''' getAudioOutputVolume behaves the same way.
        ''' </summary>
        Public Function getAudioInputVolume(ByVal deviceId As Integer) As Integer
            If _deviceManagerHandle = IntPtr.Zero Then
                Return 0
            End If
            Return PortSIP_NativeMethods.Device_getAudioInputVolume(_deviceManagerHandle, deviceId)
        End Function

        Public Function getAudioOutputVolume(ByVal deviceId As Integer) As Integer
            If _deviceManagerHandle = IntPtr.Zero Then
                Return 0
            End If
            Return PortSIP_NativeMethods.Device_getAudioOutputVolume(_deviceManagerHandle, deviceId)
        End Function

        ''' <summary>
        ''' Without a handle the volume change is dropped and nothing signals this to the caller.
        ''' </summary>
        Public Sub setAudioInputVolume(ByVal deviceId As Integer, ByVal volume As Integer)
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_setAudioInputVolume(_deviceManagerHandle, deviceId, volume)
        End Sub

        Public Sub setAudioOutputVolume(ByVal deviceId As Integer, ByVal volume As Integer)
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_setAudioOutputVolume(_deviceManagerHandle, deviceId, volume)
        End Sub

        ''' <summary>
        ''' The test keeps running until stopAudioPlayLoopbackTest is called. That stop call needs
        ''' the handle too, so it must come before unInitialize.
        ''' </summary>
        Public Sub startAudioPlayLoopbackTest(ByVal inputDeviceID As Integer, ByVal outputDeviceId As Integer)
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_startAudioPlayLoopbackTest(_deviceManagerHandle, inputDeviceID, outputDeviceId)
        End Sub

        Public Sub stopAudioPlayLoopbackTest()
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_stopAudioPlayLoopbackTest(_deviceManagerHandle)
        End Sub

        ''' <summary>
        ''' index selects which local address to copy into ip. The method returns False without a
        ''' handle, and otherwise returns the native result.
        ''' </summary>
        Public Function getLocalIP(ByVal index As Integer, ByVal ip As StringBuilder, ByVal ipLength As Integer) As Boolean
            If _deviceManagerHandle = IntPtr.Zero Then
                Return False
            End If
            Return PortSIP_NativeMethods.Device_getLocalIP(_deviceManagerHandle, index, ip, ipLength)
        End Function

        ''' <summary>
        ''' Without a handle both outputs are set to 0, so the caller reads version 0.0 and not
        ''' whatever values the variables held before.
        ''' </summary>
        Public Sub getVersion(ByRef majorVersion As Integer, ByRef minorVersion As Integer)
            If _deviceManagerHandle = IntPtr.Zero Then
                majorVersion = 0
                minorVersion = 0
            Else
                PortSIP_NativeMethods.Device_getVersion(_deviceManagerHandle, majorVersion, minorVersion)
            End If
        End Sub

        ''' <summary>
        ''' The brackets around loop are needed because Loop is a Visual Basic keyword. The file
        ''' name and the flags go to native code as given.
        ''' </summary>
        Public Sub playLocalWaveFile(ByVal playDeviceId As Integer, ByVal waveFile As String, ByVal playAsSync As Boolean, ByVal [loop] As Boolean,
                                     ByVal loopInterval As Integer)
            If _deviceManagerHandle = IntPtr.Zero Then
                Return
            End If
            PortSIP_NativeMethods.Device_playLocalWaveFile(_deviceManagerHandle, playDeviceId, waveFile, playAsSync, [loop], loopInterval)
        End Sub
    End Class
End Namespace
