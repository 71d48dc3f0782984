Namespace VideoInfoParser
''' <summary>
''' One format of a video, as listed in Formats.
''' </summary>
Public Class SpideredVideoFormatItem
    Inherits SpideredBasicVideoInfo
End Class
End Namespace
