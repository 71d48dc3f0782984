''' <summary>
''' Gets a video from a site parser, fills in its missing values and prints what the library picks.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim parser As VideoInfoParserInterface = New ExampleParser
        Dim url As String = If(args.Length > 0, args(0), parser.GetExampleUrls()(0))

        Dim info As SpideredVideoInfo = parser.GetInfo(url)
        info.CheckData()
        Console.Write(info.ToString)

        For Each quality As enumVideoQuality In [Enum].GetValues(GetType(enumVideoQuality))
            Dim picked As SpideredVideoQualityInfo = info.GetVideoQualityInfo(quality)
            Console.WriteLine("{0,-20}: {1}", quality, If(picked Is Nothing, "none fits", String.Join(", ", picked.Items.Select(Function(x) x.FormatID))))
        Next

        Dim audio As SpideredVideoFormatItem = info.GetYouTubeDashAudioItem(info.ExtensionName)
        Console.WriteLine("{0,-20}: {1}", "DASH audio", If(audio Is Nothing, "none fits", audio.FormatID))
    End Sub
End Module
