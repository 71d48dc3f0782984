Namespace VideoInfoParser
''' <summary>
''' VideoInfoParserInterface
''' </summary>
Public Interface VideoInfoParserInterface
    ''' <summary>
    ''' Get some webpage sample url from a website, for test.
    ''' </summary>
    Function GetExampleUrls() As String()
    ''' <summary>
    ''' Get the infomation of video from a website.
    ''' </summary>
    ''' <param name="webpageUrl">The Url of Video Webpage</param>
    Function GetInfo(ByVal webpageUrl As String) As SpideredVideoInfo
End Interface
End Namespace
