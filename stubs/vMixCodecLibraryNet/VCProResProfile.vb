' Stand-in for the codec library's ProRes profiles (vMixCodecLibraryNet); each value is ffmpeg prores_ks's profile number.
Namespace vMixCodecLibraryNet

    Public Enum VCProResProfile
        proresProxy_lt = 0
        proresLT = 1
        prores422 = 2
        proresHQ = 3
        prores4444 = 4
        prores4444XQ = 5
    End Enum

End Namespace
