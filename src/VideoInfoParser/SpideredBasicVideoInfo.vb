Namespace VideoInfoParser
''' <summary>
''' The fields that describe one format or segment of a video. String properties start empty,
''' not Nothing, because SpideredVideoInfo.CopyFrom calls ToString on each of them.
''' </summary>
Public Class SpideredBasicVideoInfo
    Sub New()
        Me.WebpageUrl = String.Empty
        Me.VideoUrl = String.Empty
        Me.VideoID = String.Empty
        Me.Title = String.Empty
        Me.FormatID = String.Empty
        Me.FormatName = String.Empty
        Me.FormatNote = String.Empty
        Me.ExtensionName = String.Empty
        Me.VideoCodec = String.Empty
        Me.AudioCodec = String.Empty
        Me.HttpHeaderUserAgent = String.Empty
        Me.HttpHeaderCookie = String.Empty
        Me.HttpHeaderReferer = String.Empty
    End Sub

    Public Property WebpageUrl As String
    Public Property VideoUrl As String
    Public Property VideoID As String
    Public Property Title As String
    Public Property FormatID As String
    Public Property FormatName As String
    Public Property FormatNote As String
    Public Property ExtensionName As String
    Public Property VideoCodec As String
    Public Property AudioCodec As String
    Public Property HttpHeaderUserAgent As String
    Public Property HttpHeaderCookie As String
    Public Property HttpHeaderReferer As String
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
