' Writes 16-bit PCM WAV files. Init creates the file, writes a 44-byte zeroed placeholder header
' and records the format. Encode appends samples clamped to -1..1 as little-endian 16-bit values.
' Close goes back to offset 0 and fills in the RIFF header, the 16-byte format chunk, and the data
' tag and size from the final file length. Init calls Close first, so a file still open is
' finished before a new one starts.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace AudioConverter
Public Class EncoderWAV
    Implements AudioEncoder

    ''' <summary>
    ''' Sequential layout makes these five integers the first 20 bytes of the file: RIFF tag, RIFF
    ''' size, WAVE tag, fmt tag and format chunk size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Class WAVRIFF
        Public RIFF As Integer
        Public hdrlen As Integer
        Public WAVE As Integer
        Public fmt As Integer
        Public chnksize As Integer
    End Class

    ''' <summary>
    ''' Four-byte chunk tags, held as integers and written in little-endian byte order.
    ''' </summary>
    Private Const WAV_RIFF As Integer = &H46464952
    Private Const WAV_WAVE As Integer = &H45564157
    Private Const WAV_DATA As Integer = &H61746164
    Private Const WAV_FMT As Integer = &H20746D66

    Private m_FileOut As FileStream
    Private m_wfxOut As New WinAPI_WinMM.WaveFormatEx

    Public Function Close() As Boolean Implements AudioEncoder.Close
        Dim wavriff As New WAVRIFF
        Dim o As GCHandle
        Dim dataser() As Byte

        If m_FileOut Is Nothing Then Return False

        With wavriff
            .RIFF = WAV_RIFF
            .WAVE = WAV_WAVE
            .fmt = WAV_FMT
            ' The RIFF size excludes its own tag and size field. A 44-byte header plus 1000 data
            ' bytes gives length 1044 and hdrlen 1036.
            .hdrlen = CInt(m_FileOut.Length - 8)
            .chnksize = 16
        End With

        m_FileOut.Seek(0, System.IO.SeekOrigin.Begin)

        o = GCHandle.Alloc(wavriff, GCHandleType.Pinned)
        ReDim dataser(Marshal.SizeOf(wavriff))
        Marshal.Copy(o.AddrOfPinnedObject, dataser, 0, Marshal.SizeOf(wavriff))
        m_FileOut.Write(dataser, 0, Marshal.SizeOf(wavriff))
        o.Free()

        o = GCHandle.Alloc(m_wfxOut, GCHandleType.Pinned)
        ' Only the first 16 bytes of the format structure are written, which matches chnksize 16.
        ReDim dataser(15)
        Marshal.Copy(o.AddrOfPinnedObject, dataser, 0, 16)
        m_FileOut.Write(dataser, 0, 16)
        o.Free()

        o = GCHandle.Alloc(WAV_DATA, GCHandleType.Pinned)
        ReDim dataser(3)
        Marshal.Copy(o.AddrOfPinnedObject, dataser, 0, 4)
        m_FileOut.Write(dataser, 0, 4)
        o.Free()

        Dim datasize As Integer
        ' After the tag, Position is 40, so the example's 1044-byte file gives 1044 - 40 - 4 =
        ' 1000 data bytes.
        datasize = CInt(m_FileOut.Length - m_FileOut.Position - 4)

        o = GCHandle.Alloc(datasize, GCHandleType.Pinned)
        ReDim dataser(3)
        Marshal.Copy(o.AddrOfPinnedObject, dataser, 0, 4)
        m_FileOut.Write(dataser, 0, 4)
        o.Free()

        m_FileOut.Close()
        m_FileOut = Nothing
        Return True
    End Function

    Public Property ConfigString() As String Implements AudioEncoder.ConfigString
        Get
            Return ""
        End Get
        Set(ByVal strValue As String)
        End Set
    End Property

    Public Function Encode(ByVal buffer_samples() As Single, ByVal buffer_len As Integer, ByRef buffer_used As Integer) As Boolean Implements AudioEncoder.Encode
        Dim u As Integer
        Dim pcmdata(buffer_len * 2 - 1) As Byte
        Dim y As Short
        Dim i As Integer

        For u = 0 To buffer_len - 1
            ' Scales -1..1 to 16 bits: 1.0 gives 32767 and -1.0 gives -32767. A value outside that
            ' range is clipped to it.
            y = CShort(Math.Max(-1.0F, Math.Min(1.0F, buffer_samples(u))) * 32767)

            ' Splits y low byte first. For example, -2 becomes bytes 254 and 255.
            pcmdata(i + 0) = (y >> 0) And 255
            pcmdata(i + 1) = (y >> 8) And 255

            i += 2
        Next

        m_FileOut.Write(pcmdata, 0, buffer_len * 2)
        buffer_used = buffer_len
        Return True
    End Function

    Public ReadOnly Property Extensions() As String() Implements AudioEncoder.Extensions
        Get
            Dim arrData(0) As String
            arrData(0) = "wav"

            Return arrData
        End Get
    End Property

    Public Function Init(ByVal intSamplerate As Integer, ByVal intChannels As Short, ByVal strFile As String, ByVal lstTags As List(Of TagItem)) As Boolean Implements AudioEncoder.Init
        ' 44 zero bytes reserve room for the header, which Close overwrites in place.
        Dim hdr(43) As Byte

        Close()
        If intSamplerate < 1 Or intChannels > 2 Or intChannels < 1 Then Return False
        If strFile = "" Then Return False

        m_FileOut = New FileStream(strFile, FileMode.Create)
        m_FileOut.Write(hdr, 0, 44)
        ' Records 16 bits per sample, matching the 2 bytes per sample that Encode writes.
        m_wfxOut = Helpers.CreateWFX(intSamplerate, intChannels, 16)

        Return True
    End Function

    Public ReadOnly Property OptimalBufferSize() As Integer Implements AudioEncoder.OptimalBufferSize
        Get
            Return 4096 * 2
        End Get
    End Property

End Class
End Namespace
