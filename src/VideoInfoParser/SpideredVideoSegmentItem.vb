Namespace VideoInfoParser
''' <summary>
''' One segment of a video. Formats starts as Nothing, until a parser sets it.
''' </summary>
Public Class SpideredVideoSegmentItem
    Inherits SpideredBasicVideoInfo

    Public Property Formats As SpideredVideoFormatItem()
End Class
End Namespace
