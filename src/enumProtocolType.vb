''' <summary>
''' Transport protocols for a stream; CheckData prefers Protocol_HTTP formats.
''' </summary>
Public Enum enumProtocolType
    Protocol_HTTP
    Protocol_RTMP
    Protocol_HDS_F4M
    Protocol_HLS_M3U8
    Protocol_RTSP
    Protocol_MMS
    Protocol_SILVERLIGHT

    Protocol_UNKNOWN
End Enum
