''' <summary>
''' Websites that can be searched; YouTube is the only member.
''' </summary>
Public Enum enumSearchWebsite
    YouTube
End Enum
