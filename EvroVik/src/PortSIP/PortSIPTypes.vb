Namespace PortSIP
    ''' <summary>The SDK's option types, with the members that the program uses.</summary>
    Public Enum TRANSPORT_TYPE
        TRANSPORT_UDP = 0
    End Enum

    Public Enum PORTSIP_LOG_LEVEL
        PORTSIP_LOG_NONE = -1
    End Enum

    ''' <summary>The RTP payload numbers; iLBC and DTMF take dynamic ones.</summary>
    Public Enum AUDIOCODEC_TYPE
        AUDIOCODEC_PCMU = 0
        AUDIOCODEC_G723 = 4
        AUDIOCODEC_PCMA = 8
        AUDIOCODEC_G729 = 18
        AUDIOCODEC_ILBC = 97
        AUDIOCODEC_DTMF = 101
    End Enum

    Public Enum VIDEOCODEC_TYPE
        VIDEOCODEC_H264 = 125
    End Enum

    Public Enum SRTP_POLICY
        SRTP_POLICY_NONE = 0
    End Enum

    Public Enum VIDEO_RESOLUTION
        VIDEO_QCIF = 1
    End Enum

    Public Enum VIDEO_QUALITY
        VIDEO_QUALITY_LEVEL5 = 5
    End Enum
End Namespace
