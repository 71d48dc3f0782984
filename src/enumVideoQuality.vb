''' <summary>
''' Quality tiers whose values index the six per-host format tag arrays.
''' </summary>
Public Enum enumVideoQuality
    Quality_3D
    Quality_4K
    Quality_HD
    Quality_SD
    Quality_LD
    Quality_Audio
End Enum
