Imports System.IO
Imports System.Runtime.Remoting.Metadata.W3cXsd2001
Imports System.Security.Cryptography
Imports System.Text
Imports EvroVik.PortSIP

''' <summary>
''' The program's shared state, its settings file EvroVik.ini beside the program (sections
''' SYSTEM, PHONEBOOK and HISTORY), the password cipher and the call history.
''' </summary>
Public Module Globals
    Public _core As PortSIPCore
    Public _deviceManager As DeviceManager
    ''' <summary>Timer1 fills both lines; the calls use line 1.</summary>
    Public _CallSessions(1) As Sessions
    Public _CurrentlyLine As Integer
    Public _SIPInited As Boolean
    Public _SIPLogined As Boolean
    Public UserName As String = ""
    Public Password As String = ""
    Public DisplayName As String = ""
    Public SIPPort As Integer = 111
    Public LocalSIPPort As Integer
    Public G711 As Boolean
    Public UseSTUNServer As Boolean
    Public UseUpdate As Boolean = True
    Public SetTOP As Boolean
    Public SysTray As Boolean
    Public SetMinimize As Boolean
    Public SpeakersID As Integer
    Public MicrophonesID As Integer
    Public flag As Integer
    Public callTyp As String = ""
    Public callerNum As String = ""
    Public HistCount As Integer

    Public IniPath As String = Path.Combine(Application.StartupPath, "EvroVik.ini")
    Private ReadOnly IniSections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Reads the INI file into memory and counts the history entries, which run from TYP0 up to
    ''' the first missing index.
    ''' </summary>
    Public Sub LoadINI()
        Dim section As Dictionary(Of String, String) = Nothing
        IniSections.Clear()
        If File.Exists(IniPath) Then
            For Each line As String In File.ReadAllLines(IniPath, Encoding.UTF8)
                line = line.Trim()
                If line.StartsWith("[") And line.EndsWith("]") Then
                    section = GetSection(line.Substring(1, line.Length - 2))
                ElseIf section IsNot Nothing And line.Contains("=") Then
                    section(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1)
                End If
            Next
        End If
        HistCount = 0
        Do While GetKeyStr("HISTORY", "TYP" & HistCount) <> ""
            HistCount = HistCount + 1
        Loop
    End Sub

    Private Function GetSection(ByVal Section As String) As Dictionary(Of String, String)
        If Not IniSections.ContainsKey(Section) Then
            IniSections(Section) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        End If
        Return IniSections(Section)
    End Function

    Private Sub SaveINI()
        Dim sb As New StringBuilder
        For Each section As KeyValuePair(Of String, Dictionary(Of String, String)) In IniSections
            sb.AppendLine("[" & section.Key & "]")
            For Each item As KeyValuePair(Of String, String) In section.Value
                sb.AppendLine(item.Key & "=" & item.Value)
            Next
        Next
        File.WriteAllText(IniPath, sb.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>The value of the key, or "" when the key is absent.</summary>
    Public Function GetKeyStr(ByVal Section As String, ByVal Key As String) As String
        If IniSections.ContainsKey(Section) AndAlso IniSections(Section).ContainsKey(Key) Then
            Return IniSections(Section)(Key)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Stores the value (Booleans as "True"/"False", Nothing as "") and saves the file at once.
    ''' Line breaks are cut, since a value takes one line of the file.
    ''' </summary>
    Public Sub SetKeyString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        GetSection(Section)(Key) = Replace(Replace(Value & "", vbCr, " "), vbLf, " ")
        SaveINI()
    End Sub

    Public Sub DeleteKey(ByVal Section As String, ByVal Key As String)
        If IniSections.ContainsKey(Section) AndAlso IniSections(Section).Remove(Key) Then SaveINI()
    End Sub

    ' The key and the marker are the program's own: the vendor's service reads the same text.
    Private ReadOnly CipherKey As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("EvroVik SIP-System"))
    Private Const CipherMark As String = "EV:"

    ''' <summary>
    ''' AES of the text behind a marker, as upper-case hex (as SMSDialog.ConvertToUTF16 writes it):
    ''' the result is safe in a URL query as it stands.
    ''' </summary>
    Public Function EncryptStr(ByVal Text As String) As String
        Using aes As Aes = Aes.Create()
            aes.Key = CipherKey
            aes.GenerateIV()
            Dim plain As Byte() = Encoding.UTF8.GetBytes(CipherMark & Text)
            Dim data As Byte() = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
            Return New SoapHexBinary(aes.IV.Concat(data).ToArray()).ToString()
        End Using
    End Function

    ''' <summary>The text that EncryptStr was given, or "" for any text that it did not make.</summary>
    Public Function DecryptStr(ByVal Text As String) As String
        Try
            Dim bytes As Byte() = SoapHexBinary.Parse(Text).Value
            Using aes As Aes = Aes.Create()
                aes.Key = CipherKey
                aes.IV = bytes.Take(16).ToArray()
                Dim plain As String = Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(bytes, 16, bytes.Length - 16))
                If plain.StartsWith(CipherMark) Then Return plain.Substring(CipherMark.Length)
            End Using
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>A HISTORY entry for callerNum at the next free index.</summary>
    Public Sub AddCallToHistory(ByVal Typ As String, ByVal Duration As String)
        SetKeyString("HISTORY", "TYP" & HistCount, Typ)
        SetKeyString("HISTORY", "Phone" & HistCount, callerNum)
        SetKeyString("HISTORY", "Time" & HistCount, DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"))
        SetKeyString("HISTORY", "Dur" & HistCount, Duration)
        HistCount = HistCount + 1
    End Sub
End Module
