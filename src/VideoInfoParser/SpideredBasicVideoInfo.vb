Namespace VideoInfoParser
''' <summary>
''' The fields that describe one format or segment of a video. String properties start empty,
''' not Nothing, because SpideredVideoInfo.CopyFrom calls ToString on each of them.
''' </summary>
Public Class SpideredBasicVideoInfo
    Public Property WebpageUrl As String = String.Empty
    Public Property VideoUrl As String = String.Empty
    Public Property VideoID As String = String.Empty
    Public Property Title As String = String.Empty
    Public Property FormatID As String = String.Empty
    Public Property FormatName As String = String.Empty
    Public Property FormatNote As String = String.Empty
    Public Property ExtensionName As String = String.Empty
    Public Property VideoCodec As String = String.Empty
    Public Property AudioCodec As String = String.Empty
    Public Property HttpHeaderUserAgent As String = String.Empty
    Public Property HttpHeaderCookie As String = String.Empty
    Public Property HttpHeaderReferer As String = String.Empty
    Public Property ProtocolType As enumProtocolType
    Public Property IsDash As Boolean
    Public Property IsDashVideo As Boolean
    Public Property IsDashAudio As Boolean
    Public Property HashVideoAndAudio As Boolean
    Public Property Width As Integer
    Public Property AudioBitrate As Integer
    Public Property Duration As Integer
    Public Property FileSize As Long

    ''' <summary>
    ''' One line that tells one format or segment from another.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0,-10} {1,-5} {2,-12} {3,5}w {4,4}k {5,10} {6}", Me.FormatID, Me.ExtensionName, Me.FormatNote, Me.Width, Me.AudioBitrate, Me.FileSize, Me.VideoUrl)
    End Function
End Class
End Namespace
