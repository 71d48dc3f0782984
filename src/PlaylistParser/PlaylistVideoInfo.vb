Namespace PlaylistParser
''' <summary>
''' An estimated list of the videos in a playlist.
''' </summary>
Public Class PlaylistVideoInfo
    Inherits List(Of SpideredVideoInfo)
End Class
End Namespace
