''' <summary>
''' Holds one call line's state. mSessionId 0 and a StartCallTime of Nothing are the values Reset
''' restores.
''' </summary>
Public Class Sessions
    Dim mSessionId As Long = 0
    Dim mHoldState As Boolean = False
    Dim mSessionState As Boolean = False
    Dim mRecvCallState As Boolean = False
    Dim mAnswerState As Boolean = False
    Dim CallTime As String
    Dim StartCallTime As Date
    Public Function GetCallTime() As String
        ' Never answered since the last Reset, so no duration is shown.
        If mAnswerState = False And StartCallTime = Nothing Then
            Return ""
        ElseIf mAnswerState = False And StartCallTime <> Nothing Then
            Return CallTime
        Else
            ' Live duration as mm:ss from the TimeSpan's Minutes and Seconds parts. For example,
            ' 125 seconds gives "02:05". Minutes is only the 0-59 part, so whole hours do not
            ' appear. Both parts come from one reading of the clock.
            Dim span As TimeSpan = DateAndTime.Now.Subtract(StartCallTime)
            Return IIf(span.Minutes > 9, span.Minutes, "0" & span.Minutes) & ":" & IIf(span.Seconds > 9, span.Seconds, "0" & span.Seconds)
        End If
    End Function
    Public Sub SetSessionId(ByVal sessionId As Long)
        mSessionId = sessionId
    End Sub
    Public Function GetSessionId() As Long
        Return mSessionId
    End Function
    Public Sub SetSessionState(ByVal sessionState As Boolean)
        mSessionState = sessionState
    End Sub
    Public Function GetSessionState() As Boolean
        Return mSessionState
    End Function
    Public Sub SetRecvCallState(ByVal recvState As Boolean)
        mRecvCallState = recvState
    End Sub
    Public Function GetRecvCallState() As Boolean
        Return mRecvCallState
    End Function
    Public Sub SetHoldState(ByVal holdState As Boolean)
        mHoldState = holdState
    End Sub
    Public Function GetHoldState() As Boolean
        Return mHoldState
    End Function
    Public Sub SetAnswerState(ByVal AnswerState As Boolean)
        mAnswerState = AnswerState
        ' True starts the clock. False stores the formatted elapsed time in CallTime for
        ' GetCallTime to return later.
        If AnswerState = True Then
            StartCallTime = DateTime.Now
        Else
            Dim span As TimeSpan = DateAndTime.Now.Subtract(StartCallTime)
            CallTime = IIf(span.Minutes > 9, span.Minutes, "0" & span.Minutes) & ":" & IIf(span.Seconds > 9, span.Seconds, "0" & span.Seconds)
        End If
    End Sub
    Public Function GetAnswerState() As Boolean
        Return mAnswerState
    End Function
    Public Sub Reset()
        mSessionState = False
        mRecvCallState = False
        mHoldState = False
        mAnswerState = False
        mSessionId = 0
        ' With Option Strict off, 0 becomes the string "0". GetCallTime still returns "" because
        ' StartCallTime is cleared next.
        CallTime = 0
        StartCallTime = Nothing
    End Sub
End Class
