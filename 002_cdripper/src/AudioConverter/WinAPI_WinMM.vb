' Declares the winmm multimedia file I/O calls for reading RIFF files, with the WaveFormatEx
' layout and PCM tag that the ACM and helper code share. mmioOpen yields the handle that the other
' calls take; mmioDescend with MMIO_FINDRIFF enters a RIFF form, and with MMIO_FINDCHUNK and that
' form as parent finds a subchunk inside it.
Imports System.Runtime.InteropServices

Namespace AudioConverter
Public Module WinAPI_WinMM
    ' from winmm.h
    Public Const SEEK_CUR As Integer = 1
    Public Enum SeekOrigin
        CURRENT = SEEK_CUR
    End Enum
    ''' <summary>
    ''' FINDCHUNK searches for the ckid set in the MMCKINFO, FINDRIFF for a RIFF chunk whose form
    ''' type matches fccType.
    ''' </summary>
    Public Const MMIO_FINDCHUNK As Integer = &H10
    Public Const MMIO_FINDRIFF As Integer = &H20
    Public Const MMIO_READ As Integer = &H0

    ' from mmsystem.h
    Public Const WAVE_FORMAT_PCM As Integer = 1

    <StructLayout(LayoutKind.Sequential)> _
    Public Class ChunkInfo
        Public start As Integer
        Public length As Integer
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Public Class MMIOINFO
        Public dwFlags As Integer
        Public fccIOProc As Integer
        Public pIOProc As Integer
        Public wErrorRet As Integer
        Public htask As Integer
        Public cchBuffer As Integer
        Public pchBuffer As Integer
        Public pchNext As Integer
        Public pchEndRead As Integer
        Public pchEndWrite As Integer
        Public lBufOffset As Integer
        Public lDiskOffset As Integer
        Public adwInfo() As Integer
        Public dwReserved1 As Integer
        Public dwReserved2 As Integer
        Public hmmio As Integer
        Public Sub New()
            ReDim adwInfo(4)
        End Sub
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Public Class MMCKINFO
        Public ckid As Integer
        Public ckSize As Integer
        Public fccType As Integer
        Public dwDataOffset As Integer
        Public dwFlags As Integer
    End Class

    ''' <summary>
    ''' cbSize counts extra format bytes after these fields and is 0 for PCM; CreateWFX leaves it at
    ''' 0.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class WaveFormatEx
        Public wFormatTag As Short        '/* format type */
        Public nChannels As Short         '   /* number of channels (i.e. mono, stereo...) */
        Public nSamplesPerSec As Integer  '  /* sample rate */
        Public nAvgBytesPerSec As Integer '   /* for buffer estimation */
        Public nBlockAlign As Short       '  /* block size of data */
        Public wBitsPerSample As Short    '    /* number of bits per sample of mono data */
        Public cbSize As Short            '    /* the count in bytes of the size of */
    End Class

    Public Declare Function mmioSeek Lib "winmm" (ByVal hMmio As IntPtr, ByVal lOffset As Integer, ByVal lOrigin As Integer) As Integer
    Public Declare Function mmioDescend Lib "winmm" (ByVal hMmio As IntPtr, <MarshalAs(UnmanagedType.LPStruct)> ByVal lpck As MMCKINFO, <MarshalAs(UnmanagedType.LPStruct)> ByVal lpckParent As MMCKINFO, ByVal uFlags As Integer) As Integer
    ''' <summary>
    ''' Same entry point as mmioDescend, with the parent as a raw pointer so IntPtr.Zero can be
    ''' passed when there is no parent chunk.
    ''' </summary>
    Public Declare Function mmioDescendParent Lib "winmm" Alias "mmioDescend" (ByVal hMmio As IntPtr, <MarshalAs(UnmanagedType.LPStruct)> ByVal lpck As MMCKINFO, ByVal x As IntPtr, ByVal uFlags As Integer) As Integer
    <DllImport("winmm", EntryPoint:="mmioStringToFOURCC", CharSet:=CharSet.Ansi)>
    Public Function mmioStringToFOURCC(ByVal sz As String, ByVal uFlags As Integer) As Integer
    End Function
    Public Declare Function mmioClose Lib "winmm" (ByVal hMmio As IntPtr, ByVal uFlags As Integer) As Integer
    ''' <summary>
    ''' Returns IntPtr.Zero if the file cannot be opened; lpmmioinfo may be Nothing for default
    ''' settings.
    ''' </summary>
    <DllImport("winmm", EntryPoint:="mmioOpen", CharSet:=CharSet.Ansi)>
    Public Function mmioOpen(ByVal szFileName As String, <MarshalAs(UnmanagedType.LPStruct)> ByVal lpmmioinfo As MMIOINFO, ByVal dwOpenFlags As Integer) As IntPtr
    End Function
End Module
End Namespace
