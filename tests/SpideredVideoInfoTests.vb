''' <summary>
''' Each test fills a SpideredVideoInfo as a site parser would, then runs one of its jobs.
''' </summary>
Public Class SpideredVideoInfoTests
    ''' <summary>
    ''' The quality and DASH audio lookups choose their rules by host, and CheckData reduces this
    ''' URL to youtube.com.
    ''' </summary>
    Private Const YouTubeUrl As String = "https://www.youtube.com/watch?v=abc"

    ''' <summary>
    ''' Each VideoUrl ends in the format's id, so a test can tell which format CheckData copied;
    ''' width and bitrate default to zero.
    ''' </summary>
    Private Shared Function Format(id As String, extension As String, Optional width As Integer = 0, Optional bitrate As Integer = 0) As SpideredVideoFormatItem
        Return New SpideredVideoFormatItem With {.FormatID = id, .ExtensionName = extension, .Width = width, .AudioBitrate = bitrate, .VideoUrl = "http://cdn.test/" & id}
    End Function

    ''' <summary>
    ''' The title Clip and duration 60 are the page's own values, which the CheckData test expects
    ''' to survive.
    ''' </summary>
    Private Shared Function Video(url As String, ParamArray formats As SpideredVideoFormatItem()) As SpideredVideoInfo
        Return New SpideredVideoInfo With {.WebpageUrl = url, .Title = "Clip", .Duration = 60, .Formats = formats}
    End Function

    ''' <summary>
    ''' Marks the item as carrying video and audio together, the kind CheckData copies from.
    ''' </summary>
    Private Shared Function Merged(item As SpideredVideoFormatItem) As SpideredVideoFormatItem
        item.HashVideoAndAudio = True
        Return item
    End Function

    ''' <summary>
    ''' Marks an audio-only DASH item, the kind the DASH audio lookup chooses from.
    ''' </summary>
    Private Shared Function DashAudio(item As SpideredVideoFormatItem) As SpideredVideoFormatItem
        item.IsDash = True
        item.IsDashAudio = True
        Return item
    End Function

    <Fact>
    Sub ToString_ListsTheFieldsAndALineForEachFormatAndSegment()
        Dim v = Video(YouTubeUrl, Format("18", "mp4", 640), Format("140", "m4a", 0, 128))
        v.VideoID = "abc"
        v.Segments = {New SpideredVideoSegmentItem With {.VideoUrl = "http://cdn.test/part1", .FileSize = 10}}

        Dim report = v.ToString
        Assert.Contains("VideoID             : abc", report)
        Assert.Contains("Title               : Clip", report)
        Assert.Contains("Formats             : 2", report)
        ' Each item line comes from SpideredBasicVideoInfo.ToString, which prints a width of 640
        ' as 640w and a bitrate of 128 as 128k.
        Assert.Matches("18 +mp4 .* 640w .*http://cdn.test/18", report)
        Assert.Matches("140 +m4a .* 128k .*http://cdn.test/140", report)
        Assert.Contains("Segments            : 1", report)
        ' The size 10 is right-aligned in a ten-wide column, so a space precedes it and one
        ' separates it from the URL.
        Assert.Matches(" 10 http://cdn.test/part1", report)
    End Sub

    <Fact>
    Sub ToString_WithErrorAndNoVideoUrl_WritesOnlyThePageAndTheError()
        Dim v = Video(YouTubeUrl, Format("18", "mp4"))
        v.ErrorMessage = "removed"

        ' Splitting on both CR and LF and dropping empty entries keeps the assert independent of
        ' the line-ending style.
        Dim lines = v.ToString.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"********* SpideredVideoInfo ***********", "WebpageUrl          : " & YouTubeUrl, "Error               : removed"}, lines)
    End Sub

    <Fact>
    Sub CheckData_CopiesTheWidestMergedHttpFormatAndKeepsThePageTitle()
        Dim dash = Merged(Format("137", "mp4", 1920))
        dash.IsDash = True
        Dim rtmp = Merged(Format("rtmp", "flv", 1920))
        rtmp.ProtocolType = enumProtocolType.Protocol_RTMP
        Dim best = Merged(Format("22", "mp4", 1280))
        best.Title = "Format title"
        best.Duration = 5
        ' Formats 137 (DASH) and rtmp (RTMP protocol) are excluded despite their width of 1920, 36
        ' is narrower, and 136 ties 22 at 1280 but is not merged, which leaves 22.
        Dim v = Video(YouTubeUrl, Merged(Format("36", "3gp", 320)), best, Format("136", "mp4", 1280), dash, rtmp)

        v.CheckData()

        Assert.Equal("youtube.com", v.Host)
        Assert.Equal("22", v.FormatID)
        Assert.Equal("http://cdn.test/22", v.VideoUrl)
        Assert.Equal(1280, v.Width)
        ' Format 22 has its own title and a duration of 5, yet the page's Clip and 60 remain.
        Assert.Equal("Clip", v.Title)
        Assert.Equal(60, v.Duration)
        Assert.Equal("Clip", v.SuggestedName)
    End Sub

    <Fact>
    Sub CheckData_WithItsOwnHttpVideoUrl_CopiesNoFormat()
        Dim v = Video(YouTubeUrl, Merged(Format("22", "mp4", 1280)))
        v.VideoUrl = "http://cdn.test/own"

        v.CheckData()

        Assert.Equal("http://cdn.test/own", v.VideoUrl)
        ' Because the video already has an http URL, no format is copied and FormatID stays empty.
        Assert.Equal("", v.FormatID)
    End Sub

    <Theory>
    <InlineData(10, 20, 30)>
    <InlineData(10, 0, 99)>
    Sub CheckData_TakesHeadersFromTheSegmentsAndSumsSizesOnlyWhenAllAreKnown(size1 As Long, size2 As Long, expected As Long)
        Dim v = Video(YouTubeUrl)
        v.FileSize = 99
        v.HttpHeaderUserAgent = "own agent"
        v.Segments = {New SpideredVideoSegmentItem With {.FileSize = size1, .HttpHeaderReferer = "http://r1", .HttpHeaderUserAgent = "agent1"},
                      New SpideredVideoSegmentItem With {.FileSize = size2, .HttpHeaderReferer = "http://r2", .HttpHeaderCookie = "c2"}}

        v.CheckData()

        ' With sizes 10 and 20, the total is 30; a size of 0 counts as unknown, so the case 10 and
        ' 0 keeps the video's own 99.
        Assert.Equal(expected, v.FileSize)
        ' Only empty fields are filled: the referer comes from the first segment, the cookie from
        ' the second because the first has none, and the agent the video already had is kept.
        Assert.Equal("http://r1", v.HttpHeaderReferer)
        Assert.Equal("c2", v.HttpHeaderCookie)
        Assert.Equal("own agent", v.HttpHeaderUserAgent)
    End Sub

    <Fact>
    Sub CheckData_WithAnInvalidWebpageUrl_ChangesNothing()
        Dim v = Video("not a url", Merged(Format("22", "mp4", 1280)))
        v.Segments = {New SpideredVideoSegmentItem With {.FileSize = 10, .HttpHeaderCookie = "c1"}}

        v.CheckData()

        Assert.Equal("", v.Host)
        Assert.Equal("", v.FormatID)
        Assert.Equal("", v.SuggestedName)
        Assert.Equal("", v.HttpHeaderCookie)
        ' Even the segment's cookie and size go unused when the page URL cannot be parsed.
        Assert.Equal(0L, v.FileSize)
    End Sub

    <Fact>
    Sub GetVideoQualityInfo_YouTubeVideoAudioPair_GivesTheAudioThenTheVideo()
        Dim v = Video(YouTubeUrl, Format("18", "mp4", 640), Format("139", "m4a"), Format("140", "m4a"), Format("137", "mp4", 1920))

        Dim items = v.GetVideoQualityInfo(enumVideoQuality.Quality_HD).Items

        ' Format 139 is also m4a, yet 140 is chosen, and the audio item comes before the video
        ' item.
        Assert.Equal({"140", "137"}, items.Select(Function(x) x.FormatID))
    End Sub

    <Theory>
    <InlineData(enumVideoQuality.Quality_HD, "141", "38")>
    <InlineData(enumVideoQuality.Quality_LD, "22", "38")>
    Sub GetVideoQualityInfo_WithoutTheWantedQuality_FallsBackInOrder(quality As enumVideoQuality, expected As String, other As String)
        ' HD tries SD, LD and Audio before 4K; LD, having failed Audio, retries SD and HD before 4K.
        Dim v = Video(YouTubeUrl, Format(other, "mp4"), Format(expected, "mp4"))

        ' Each case lists the other id first, so the result follows the fallback order rather than
        ' the list order.
        Assert.Equal(expected, v.GetVideoQualityInfo(quality).Items.Single.FormatID)
    End Sub

    <Fact>
    Sub GetVideoQualityInfo_SiteOfSingleIDs_GivesOneItem()
        Dim v = Video("https://vimeo.com/123", Format("sd", "mp4"), Format("hd", "mp4"))

        ' On this host, quality maps straight to a format id, so a single item is returned.
        Assert.Equal("hd", v.GetVideoQualityInfo(enumVideoQuality.Quality_HD).Items.Single.FormatID)
    End Sub

    <Fact>
    Sub GetVideoQualityInfo_UnlistedHost_GivesNothing()
        ' A host with no rules gives Nothing, not a fallback format.
        Assert.Null(Video("https://example.com/v/1", Format("hd", "mp4")).GetVideoQualityInfo(enumVideoQuality.Quality_HD))
    End Sub

    <Fact>
    Sub LookupsWithoutAFormatList_GiveNothing()
        Dim v = Video(YouTubeUrl)
        v.Formats = Nothing

        ' With no format list, both lookups return Nothing rather than failing.
        Assert.Null(v.GetVideoQualityInfo(enumVideoQuality.Quality_HD))
        Assert.Null(v.GetYouTubeDashAudioItem("mp4"))
    End Sub

    <Theory>
    <InlineData("webm", "251")>
    <InlineData("mp4", "140")>
    Sub GetYouTubeDashAudioItem_PrefersTheExactBitrateInTheMatchingExtension(videoExtension As String, expected As String)
        ' 141 is DASH m4a but at 256, and 18 matches on extension and bitrate but is not DASH; a
        ' webm video gets 251, and an mp4 video gets the m4a item 140.
        Dim v = Video(YouTubeUrl, DashAudio(Format("141", "m4a", 0, 256)), DashAudio(Format("140", "m4a", 0, 128)),
                      DashAudio(Format("251", "webm", 0, 128)), Format("18", "m4a", 0, 128))

        Assert.Equal(expected, v.GetYouTubeDashAudioItem(videoExtension).FormatID)
    End Sub

    <Fact>
    Sub GetYouTubeDashAudioItem_WithoutTheExactBitrate_TakesTheHighest()
        Dim v = Video(YouTubeUrl, DashAudio(Format("139", "m4a", 0, 48)), DashAudio(Format("251", "webm", 0, 160)))

        ' With no 128 item, the highest bitrate, 160, wins even though webm does not match the mp4
        ' video.
        Assert.Equal("251", v.GetYouTubeDashAudioItem("mp4").FormatID)
    End Sub

    <Fact>
    Sub GetYouTubeDashAudioItem_NotYouTube_GivesNothing()
        ' Off YouTube, even a matching DASH audio item gives Nothing.
        Assert.Null(Video("https://vimeo.com/123", DashAudio(Format("140", "m4a", 0, 128))).GetYouTubeDashAudioItem("mp4"))
    End Sub
End Class
