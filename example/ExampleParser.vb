' Stands in for a real site parser, which the library leaves to its callers: it builds the video
' in code and reads no network.

''' <summary>
''' A site parser as a caller of the library would write one.
''' </summary>
Public Class ExampleParser
    Implements VideoInfoParserInterface

    ''' <summary>
    ''' Program.Main falls back to the first of these URLs when it is given no argument, so this
    ''' list must hold at least one entry.
    ''' </summary>
    Public Function GetExampleUrls() As String() Implements VideoInfoParserInterface.GetExampleUrls
        Return {"https://www.youtube.com/watch?v=abc"}
    End Function

    Public Function GetInfo(webpageUrl As String) As SpideredVideoInfo Implements VideoInfoParserInterface.GetInfo
        ' Duration is in the same units as the segments and formats, and the title and duration
        ' set here are the page's own values, which CheckData keeps.
        Dim info As New SpideredVideoInfo With {.WebpageUrl = webpageUrl, .Title = "Example video", .Duration = 212}
        ' Format 18 carries video and audio together, 137 is video-only DASH, and 140 and 251 are
        ' audio-only DASH items with different extensions and bitrates, so both the quality lookup
        ' and the DASH audio lookup have choices to make.
        info.Formats = {
            New SpideredVideoFormatItem With {.FormatID = "18", .ExtensionName = "mp4", .FormatNote = "360p", .Width = 640,
                                              .HashVideoAndAudio = True, .VideoUrl = "http://media.example/18.mp4"},
            New SpideredVideoFormatItem With {.FormatID = "137", .ExtensionName = "mp4", .FormatNote = "1080p video", .Width = 1920,
                                              .IsDash = True, .IsDashVideo = True, .VideoUrl = "http://media.example/137.mp4"},
            New SpideredVideoFormatItem With {.FormatID = "140", .ExtensionName = "m4a", .FormatNote = "audio", .AudioBitrate = 128,
                                              .IsDash = True, .IsDashAudio = True, .VideoUrl = "http://media.example/140.m4a"},
            New SpideredVideoFormatItem With {.FormatID = "251", .ExtensionName = "webm", .FormatNote = "audio", .AudioBitrate = 160,
                                              .IsDash = True, .IsDashAudio = True, .VideoUrl = "http://media.example/251.webm"}}
        ' The two sizes are both known, so CheckData can sum them to 8400000, and each segment
        ' names the page as its referer.
        info.Segments = {
            New SpideredVideoSegmentItem With {.VideoUrl = "http://media.example/18.mp4?part=1", .FileSize = 5000000, .HttpHeaderReferer = webpageUrl},
            New SpideredVideoSegmentItem With {.VideoUrl = "http://media.example/18.mp4?part=2", .FileSize = 3400000, .HttpHeaderReferer = webpageUrl}}
        Return info
    End Function
End Class
