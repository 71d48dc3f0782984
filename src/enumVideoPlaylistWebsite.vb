''' <summary>
''' Websites listed for playlist handling, ending with None.
''' </summary>
Public Enum enumVideoPlaylistWebsite
    YouTube
    Vevo
    SafariBooksonline
    Lynda
    NHKOrJP
    RaiTV

    TuDou
    LeTV

    nhk_or_jp

    None
End Enum
