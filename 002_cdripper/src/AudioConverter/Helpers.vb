' Builds PCM wave formats and trims byte counts to whole sample frames.
Namespace AudioConverter
Public Module Helpers
    Public Function AlignBytes(ByVal bytes As Integer, ByVal blockalign As Integer) As Integer
        ' Rounds down to a multiple of blockalign, e.g. 1003 bytes with blockalign 4 gives 1000; a
        ' blockalign of 0 throws DivideByZeroException.
        Return bytes - (bytes Mod blockalign)
    End Function
    Public Function CreateWFX(samplerate As Integer, channels As Short, bitspersample As Short) As WinAPI_WinMM.WaveFormatEx
        Dim r As WinAPI_WinMM.WaveFormatEx = New WinAPI_WinMM.WaveFormatEx()
        With r
            .wFormatTag = WinAPI_WinMM.WAVE_FORMAT_PCM
            .nChannels = channels
            .nSamplesPerSec = samplerate
            .wBitsPerSample = bitspersample
            .nBlockAlign = CShort(channels * (bitspersample \ 8))
            ' 16-bit stereo gives nBlockAlign 4, so 44100 Hz yields 176400 bytes per second.
            .nAvgBytesPerSec = .nSamplesPerSec * .nBlockAlign
        End With
        Return r
    End Function
End Module
End Namespace
