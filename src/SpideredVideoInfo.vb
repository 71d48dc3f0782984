' Holds what is known about one video page and picks download formats from it. CheckData fills
' derived fields: it sets Host, swaps in the widest combined HTTP format when no plain HTTP URL is
' usable, defaults SuggestedName, and totals segment sizes and headers. GetVideoQualityInfo maps
' the host to per-quality tables of format IDs and passes them to GetVideoQualityInfoWithTags.
' That method searches Formats for the first match, walking down the quality ladder and then, on a
' retry, up. GetYouTubeDashAudioItem chooses a separate audio stream for a DASH video, and
' ToString renders the whole state, including each format and segment, as a padded text report.
Imports Zenvitor.Net.Video.VideoInfoParser

Public Class SpideredVideoInfo
    Inherits SpideredVideoSegmentItem

    ''' <summary>
    ''' Segments starts as Nothing, which ToString reports as a count of 0 and CheckData skips
    ''' entirely.
    ''' </summary>
    Sub New()
        Me.ErrorMessage = String.Empty
        Me.Host = String.Empty
        Me.Thumbnail = String.Empty
        Me.SuggestedName = String.Empty
        Me.Segments = Nothing
        Me.DownloadHelperOutput = String.Empty
    End Sub

    Public Property ErrorMessage As String
    Public Property Host As String
    Public Property Thumbnail As String
    ''' <summary>
    ''' CheckData fills this from Title when it is still empty.
    ''' </summary>
    Public Property SuggestedName As String
    ''' <summary>
    ''' CheckData sums the sizes of these parts and borrows their HTTP headers.
    ''' </summary>
    Public Property Segments As SpideredVideoSegmentItem()
    Public Property DownloadHelperOutput As String

    Public Overrides Function ToString() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("********* SpideredVideoInfo ***********")
        str.AppendLine(String.Format("{0,-20}: {1}", "WebpageUrl", Me.WebpageUrl))

        ' With an error and no VideoUrl, the report stops after the page URL and the error; an
        ' error alongside a VideoUrl is not printed at all.
        If Not String.IsNullOrEmpty(Me.ErrorMessage) AndAlso String.IsNullOrEmpty(Me.VideoUrl) Then
            str.AppendLine(String.Format("{0,-20}: {1}", "Error", Me.ErrorMessage))
            Return str.ToString
        End If

        str.AppendLine(String.Format("{0,-20}: {1}", "VideoID", Me.VideoID))
        str.AppendLine(String.Format("{0,-20}: {1}", "IsDashVideo", Me.IsDashVideo))
        str.AppendLine(String.Format("{0,-20}: {1}", "IsDashAudio", Me.IsDashAudio))
        str.AppendLine(String.Format("{0,-20}: {1}", "Title", Me.Title))
        str.AppendLine(String.Format("{0,-20}: {1}", "VideoUrl", Me.VideoUrl))


        str.AppendLine(String.Format("{0,-20}: {1}", "FormatID", Me.FormatID))
        str.AppendLine(String.Format("{0,-20}: {1}", "FormatName", Me.FormatName))
        str.AppendLine(String.Format("{0,-20}: {1}", "FormatNote", Me.FormatNote))
        str.AppendLine(String.Format("{0,-20}: {1}", "ExtensionName", Me.ExtensionName))

        str.AppendLine(String.Format("{0,-20}: {1}", "Duration", Me.Duration))
        str.AppendLine(String.Format("{0,-20}: {1}", "FileSize", Me.FileSize))
        str.AppendLine(String.Format("{0,-20}: {1}", "Thumbnail", Me.Thumbnail))
        str.AppendLine(String.Format("{0,-20}: {1}", "VideoCodec", Me.VideoCodec))
        str.AppendLine(String.Format("{0,-20}: {1}", "AudioCodec", Me.AudioCodec))

        str.AppendLine(String.Format("{0,-20}: {1}", "UserAgent", Me.HttpHeaderUserAgent))
        str.AppendLine(String.Format("{0,-20}: {1}", "Cookie", Me.HttpHeaderCookie))
        str.AppendLine(String.Format("{0,-20}: {1}", "Referer", Me.HttpHeaderReferer))

        If Me.Formats IsNot Nothing Then
            str.AppendLine(String.Format("{0,-20}: {1}", "Formats", Me.Formats.Count))
            For Each item As SpideredVideoFormatItem In Me.Formats
                ' Each format uses its own ToString, indented under a blank 20-column label.
                str.AppendLine(String.Format("{0,-20} {1}", "", item))
            Next
        Else
            str.AppendLine(String.Format("{0,-20}: {1}", "Formats", 0))
        End If

        If Me.Segments IsNot Nothing Then
            str.AppendLine(String.Format("{0,-20}: {1}", "Segments", Me.Segments.Count))
            For Each seg As SpideredVideoSegmentItem In Me.Segments
                str.AppendLine(String.Format("{0,-20}{1}", "", seg))
            Next
        Else
            str.AppendLine(String.Format("{0,-20}: {1}", "Segments", 0))
        End If

        ' AppendLine(vbCrLf) writes two line breaks, leaving a blank line after the report.
        str.AppendLine(vbCrLf)

        Return str.ToString
    End Function

    ''' <summary>
    ''' Copies each public property of obj's runtime type onto the same-named property of this
    ''' instance. It skips names in excludeProperties and values whose ToString is empty, so blank
    ''' source fields never overwrite existing data. Both sides are read through ToString first, so
    ''' every property of obj must exist on this class and neither value may be Nothing.
    ''' </summary>
    Friend Sub CopyFrom(obj As SpideredBasicVideoInfo, excludeProperties As List(Of String))
        Dim objPropertyInfos As System.Reflection.PropertyInfo() = obj.GetType.GetProperties

        For Each objProp As System.Reflection.PropertyInfo In objPropertyInfos
            Dim prop As System.Reflection.PropertyInfo = Me.GetType.GetProperty(objProp.Name)
            Dim originalValue As String = prop.GetValue(Me, Nothing).ToString()
            Dim targetValue As String = objProp.GetValue(obj, Nothing).ToString()

            If Not excludeProperties.Contains(prop.Name) AndAlso Not String.IsNullOrEmpty(targetValue) Then
                prop.SetValue(Me, objProp.GetValue(obj, Nothing), Nothing)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Any exception stops the remaining steps without notice, keeping whatever was already
    ''' changed.
    ''' </summary>
    Sub CheckData()
        Try
            Me.Host = New Uri(Me.WebpageUrl).Host.ToLower.Replace("www.", "")

            ' A non-HTTP stream or a missing VideoUrl triggers a search for one non-DASH HTTP
            ' format that carries both video and audio.
            If Me.ProtocolType <> enumProtocolType.Protocol_HTTP OrElse String.IsNullOrEmpty(Me.VideoUrl) Then
                Dim widestMergedItem As SpideredVideoFormatItem = Nothing
                Dim widestWidth As Integer = 0

                If Me.Formats IsNot Nothing Then
                    For Each item As SpideredVideoFormatItem In Me.Formats
                        If item.ProtocolType = enumProtocolType.Protocol_HTTP AndAlso Not item.IsDash AndAlso item.HashVideoAndAudio Then
                            ' Using >= lets a later format of equal width replace an earlier one,
                            ' and a width of 0 still qualifies because widestWidth starts at 0.
                            If item.Width >= widestWidth Then
                                widestMergedItem = item
                                widestWidth = item.Width
                            End If
                        End If
                    Next
                End If

                If widestMergedItem IsNot Nothing Then
                    ' Title, Duration and SuggestedName stay as they are. The chosen format's
                    ' other non-empty properties replace this instance's values.
                    CopyFrom(widestMergedItem, New List(Of String)() From {"Title", "Duration", "SuggestedName"})
                End If
            End If

            If String.IsNullOrEmpty(Me.SuggestedName) Then
                Me.SuggestedName = Me.Title
            End If

            If Me.Segments IsNot Nothing Then
                ' FileSize becomes the total only if every segment reports a positive size; sizes
                ' 100, 0 and 50 leave FileSize unchanged instead of setting 150.
                Dim totalSize As Long = 0
                Dim allSizesAreAvailable As Boolean = True

                For Each seg As SpideredVideoSegmentItem In Me.Segments
                    If seg.FileSize > 0 Then
                        totalSize += seg.FileSize
                    Else
                        allSizesAreAvailable = False
                    End If

                    ' Each missing header comes from the first segment that has one; headers
                    ' already set on this instance are never replaced.
                    If String.IsNullOrEmpty(HttpHeaderCookie) AndAlso Not String.IsNullOrEmpty(seg.HttpHeaderCookie) Then
                        HttpHeaderCookie = seg.HttpHeaderCookie
                    End If

                    If String.IsNullOrEmpty(HttpHeaderReferer) AndAlso Not String.IsNullOrEmpty(seg.HttpHeaderReferer) Then
                        HttpHeaderReferer = seg.HttpHeaderReferer
                    End If

                    If String.IsNullOrEmpty(HttpHeaderUserAgent) AndAlso Not String.IsNullOrEmpty(seg.HttpHeaderUserAgent) Then
                        HttpHeaderUserAgent = seg.HttpHeaderUserAgent
                    End If
                Next

                If allSizesAreAvailable Then
                    Me.FileSize = totalSize
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any host outside the cases below leaves Tags as Nothing, so the result is Nothing. Host is
    ''' derived here when empty, so this works before CheckData runs.
    ''' </summary>
    Function GetVideoQualityInfo(VideoQuality As enumVideoQuality) As SpideredVideoQualityInfo
        Dim Tags() As Array = Nothing

        If String.IsNullOrEmpty(Me.Host) Then Me.Host = New Uri(Me.WebpageUrl).Host.ToLower.Replace("www.", "")

        ' Each host gets six arrays in enumVideoQuality order, 3D through Audio. An entry is
        ' either a comma list of alternative format IDs or "video IDs|audio IDs" for a pair to
        ' combine. Empty strings mark tiers a site lacks and are skipped.
        Select Case Me.Host
            Case "youtube.com", "youtu.be", "m.youtube.com"
                Dim youtube_3D_Cases() As String = {"85", "84", "102", "83", "101", "82", "100"}
                Dim youtube_4K_Cases() As String = {"38", "266|141,140,139,256,258,328", "315,313,272|172,171", "264|141,140,139", "308,271|172,171"}
                Dim youtube_HD_Cases() As String = {"37", "137,299|141,140,139,256,258,328", "46", "170,248,303|172,171", "22", "136,298|141,140,139", "45", "169,247,302|172,171"}
                Dim youtube_SD_Cases() As String = {"59", "78", "18", "134,135,212|140,141,139,256,258,328", "168,218,219|171,172", "35", "34", "6", "5", "44", "43"}
                Dim youtube_LD_Cases() As String = {"6", "5", "36", "17", "3"}
                Dim youtube_Audio_Cases() As String = {"141", "172", "140", "171", "251", "250", "139", "249"}
                ' The Audio slot merges audio, SD and LD IDs; Union drops duplicates such as "6"
                ' and "5", which appear in both SD and LD.
                Dim AllCases() As String = youtube_Audio_Cases.Union(youtube_SD_Cases).Union(youtube_LD_Cases).ToArray
                Tags = {youtube_3D_Cases, youtube_4K_Cases, youtube_HD_Cases, youtube_SD_Cases, youtube_LD_Cases, AllCases}
            Case "dailymotion.com", "dai.ly"
                Dim dailymotion_3D_Cases() As String = {""}
                Dim dailymotion_4K_Cases() As String = {""}
                Dim dailymotion_HD_Cases() As String = {"hd1080", "hd", "hd720", "http-1080", "http-720"}
                Dim dailymotion_SD_Cases() As String = {"hq", "standard", "http-480", "http-380"}
                Dim dailymotion_LD_Cases() As String = {"ld", "http-240"}
                ' For the other hosts the last slot mixes SD, LD and HD IDs and holds no
                ' audio-only IDs.
                Dim AllCases() As String = dailymotion_SD_Cases.Union(dailymotion_LD_Cases).Union(dailymotion_HD_Cases).ToArray
                Tags = {dailymotion_3D_Cases, dailymotion_4K_Cases, dailymotion_HD_Cases, dailymotion_SD_Cases, dailymotion_LD_Cases, AllCases}
            Case "vimeo.com"
                Dim vimeo_3D_Cases() As String = {""}
                Dim vimeo_4K_Cases() As String = {""}
                Dim vimeo_HD_Cases() As String = {"h264-hd", "hd", "http-1080p", "http-720p"}
                Dim vimeo_SD_Cases() As String = {"h264-sd", "sd", "http-540p", "http-360p"}
                Dim vimeo_LD_Cases() As String = {"h264-mobile", "mobile", "other", "http-270p"}
                Dim AllCases() As String = vimeo_SD_Cases.Union(vimeo_LD_Cases).Union(vimeo_HD_Cases).ToArray
                Tags = {vimeo_3D_Cases, vimeo_4K_Cases, vimeo_HD_Cases, vimeo_SD_Cases, vimeo_LD_Cases, AllCases}
            Case "vevo.com"
                Dim vevo_3D_Cases() As String = {""}
                Dim vevo_4K_Cases() As String = {""}
                Dim vevo_HD_Cases() As String = {"SMIL_4392", "SMIL_3328", "SMIL_2528",
                                                 "6029", "4895", "3814", "High",
                                                 "http-akamai-High", "http-amazon-High"}
                Dim vevo_SD_Cases() As String = {"SMIL_1728", "SMIL_1328", "SMIL_864", "SMIL_564",
                                                 "Med", "3080", "1645", "1113", "766", "605",
                                                 "http-akamai-Med", "http-amazon-Med"}
                Dim vevo_LD_Cases() As String = {"Low", "398", "225",
                                                 "http-akamai-Low", "http-amazon-Low"}
                Dim AllCases() As String = vevo_SD_Cases.Union(vevo_LD_Cases).Union(vevo_HD_Cases).ToArray
                Tags = {vevo_3D_Cases, vevo_4K_Cases, vevo_HD_Cases, vevo_SD_Cases, vevo_LD_Cases, AllCases}
        End Select

        Return Me.GetVideoQualityInfoWithTags(VideoQuality, Tags)
    End Function

    ''' <summary>
    ''' Returns Nothing for non-YouTube hosts or when Formats is Nothing.
    ''' </summary>
    Function GetYouTubeDashAudioItem(videoExtensionName As String, Optional expectedBitrate As Integer = 128) As SpideredVideoFormatItem
        Dim MaxBitrate As Integer = 0
        Dim MaxBitrateItem As SpideredVideoFormatItem = Nothing
        Dim MatchedItem As SpideredVideoFormatItem = Nothing

        Dim Host As String = New Uri(Me.WebpageUrl).Host.ToLower.Replace("www.", "")
        If Me.Formats Is Nothing Then Return Nothing
        If (Host.Contains("youtube.com") OrElse Host.Contains("youtu.be")) OrElse Host.Contains("m.youtube.com") Then
            Dim ExtNames() As String = Nothing
            ' The extension matching the video is tried first: webm video prefers webm audio, and
            ' anything else prefers m4a.
            If videoExtensionName.ToLower = "webm" Then ExtNames = New String() {"webm", "m4a"} Else ExtNames = New String() {"m4a", "webm"}

            For Each ExtensionName As String In ExtNames
                For Each item As SpideredVideoFormatItem In Me.Formats
                    If item.IsDashAudio AndAlso item.ExtensionName = ExtensionName Then
                        ' Within one extension the last format whose bitrate equals
                        ' expectedBitrate wins, and the method returns as soon as an extension
                        ' yields a match.
                        If expectedBitrate = item.AudioBitrate Then MatchedItem = item
                        ' MaxBitrate is not reset between extensions, so the fallback is the
                        ' highest bitrate across both; on a tie the earlier format is kept.
                        If item.AudioBitrate > MaxBitrate Then
                            MaxBitrate = item.AudioBitrate
                            MaxBitrateItem = item
                        End If
                    End If
                Next
                If MatchedItem IsNot Nothing Then Return MatchedItem
            Next

            ' Example: with expectedBitrate 128 and audio formats at 160 (m4a) and 70 (webm),
            ' nothing matches and the 160 format is returned.
            If MatchedItem Is Nothing Then MatchedItem = MaxBitrateItem
        End If

        Return MatchedItem
    End Function

    ''' <summary>
    ''' Tries the tags of each quality in Qualities in order and returns the first hit as one item
    ''' or an audio-video pair. Without Qualities, the list runs from VideoQuality down to Audio, so
    ''' HD gives HD, SD, LD, Audio.
    ''' </summary>
    Private Function GetVideoQualityInfoWithTags(VideoQuality As enumVideoQuality, Tags() As Array, Optional Qualities As List(Of enumVideoQuality) = Nothing, Optional isRecursion As Boolean = False) As SpideredVideoQualityInfo
        If Tags Is Nothing OrElse Me.Formats Is Nothing Then Return Nothing

        Dim qInfo As New SpideredVideoQualityInfo

        If Qualities Is Nothing Then
            Qualities = New List(Of enumVideoQuality)
            For i As Integer = VideoQuality To enumVideoQuality.Quality_Audio
                Qualities.Add(i)
            Next
        End If

        For Each VQ As enumVideoQuality In Qualities
            ' Tags(VQ) relies on the enum values 0 to 5 lining up with the six array positions.
            For Each str As String In Tags(VQ)
                If str.Contains("|") Then
                    Dim VideoTags() As String = str.Split("|"c)(0).Split(","c)
                    Dim AudioTags() As String = str.Split("|"c)(1).Split(","c)
                    Dim VideoItem As SpideredBasicVideoInfo = Nothing
                    Dim AudioItem As SpideredBasicVideoInfo = Nothing

                    For Each VideoTag As String In VideoTags
                        ' The first listed ID present in Formats wins.
                        If VideoItem Is Nothing Then VideoItem = Me.Formats.FirstOrDefault(Function(x) x.FormatID = VideoTag)
                    Next
                    For Each audioTag As String In AudioTags
                        If AudioItem Is Nothing Then AudioItem = Me.Formats.FirstOrDefault(Function(x) x.FormatID = audioTag)
                    Next

                    If VideoItem IsNot Nothing AndAlso AudioItem IsNot Nothing Then
                        ' Pairs are stored audio first, then video.
                        qInfo.Items = {AudioItem, VideoItem}
                        Return qInfo
                    End If
                Else

                    If Not String.IsNullOrEmpty(str) Then
                        Dim AlternativeTags() As String = str.Split(","c)

                        For Each Tag As String In AlternativeTags
                            Dim Item As SpideredVideoFormatItem = Me.Formats.FirstOrDefault(Function(x) x.FormatID = Tag)

                            If Item IsNot Nothing Then
                                qInfo.Items = {Item}
                                Return qInfo
                            End If
                        Next
                    End If
                End If
            Next
        Next

        ' If nothing matched, one retry tries lower tiers up to LD and then higher tiers back to
        ' 3D, skipping the requested tier. For Audio the first loop adds nothing and the order is
        ' LD, SD, HD, 4K, 3D; for HD it is SD, LD, 4K, 3D. Passing isRecursion as True prevents
        ' further retries.
        If Not isRecursion Then
            Dim NewQualities As New List(Of enumVideoQuality)

            For i As Integer = VideoQuality To enumVideoQuality.Quality_LD
                If Not NewQualities.Contains(i) AndAlso i <> VideoQuality Then NewQualities.Add(i)
            Next
            For i As Integer = VideoQuality To enumVideoQuality.Quality_3D Step -1
                If Not NewQualities.Contains(i) AndAlso i <> VideoQuality Then NewQualities.Add(i)
            Next

            Return Me.GetVideoQualityInfoWithTags(enumVideoQuality.Quality_4K, Tags, NewQualities, True)
        End If

        Return Nothing
    End Function
End Class
