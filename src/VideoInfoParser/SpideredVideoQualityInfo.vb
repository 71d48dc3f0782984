Namespace VideoInfoParser
''' <summary>
''' The formats chosen for a quality: one item, or the audio then the video of a DASH pair.
''' </summary>
Public Class SpideredVideoQualityInfo
    Public Property Items As SpideredBasicVideoInfo()
End Class
End Namespace
