Namespace PlaylistParser
''' <summary>
''' VideoPlaylistParserInterface
''' </summary>
Public Interface VideoPlaylistParserInterface
    ''' <summary>
    ''' Check whether a url from a website is playlist or not
    ''' </summary>
    Function IsPlaylist(uri As Uri) As Boolean
    ''' <summary>
    ''' Get a list of all columns' Name
    ''' </summary>
    ReadOnly Property Columns As String()
    ''' <summary>
    ''' Download a estimated list of videos in a playlist
    ''' </summary>
    ''' <param name="webpageUrl">The url of Video playlist Webpage</param>
    ''' <param name="page">Page Number - First Page is one</param>
    Function GetList(webpageUrl As String, page As Integer) As PlaylistVideoInfo
End Interface
End Namespace
