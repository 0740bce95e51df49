' Wraps the native LAME MP3 encoder behind the AudioEncoder interface and writes the encoded
' frames to a file. Settings live in fields, are exposed as properties and round-trip through
' ConfigString, but they take effect only when Init copies them into a new LAME handle and calls
' lame_init_params. Init must succeed before Encode can run. Encode turns each float block into
' 16-bit PCM, encodes it into a pinned byte buffer and appends the result to the open stream.
' WriteTags builds an ID3v1 record and appends it to the end of a file that already exists.
Namespace AudioConverter
Partial Public Class EncoderMP3
    Implements AudioEncoder

    Private Const MP3_OUTBUFSIZE As Long = 20000

    ''' <summary>
    ''' Init opens this stream; while it is Nothing, Encode returns False without touching LAME.
    ''' </summary>
    Private m_clsFile As System.IO.FileStream
    ''' <summary>
    ''' Native LAME handle from lame_init. Init applies every setting to it, and it is released with
    ''' lame_close if Init fails after creating it.
    ''' </summary>
    Private m_pFormat As IntPtr
    ''' <summary>
    ''' Zero, the default, means Init never calls lame_set_out_samplerate, so LAME picks the output
    ''' rate.
    ''' </summary>
    Private m_intOutSamplerate As Integer

    ''' <summary>
    ''' These defaults are what Init applies unless a property or ConfigString changes them;
    ''' bitrates go to LAME as kbps.
    ''' </summary>
    Private m_intBitrate As Integer = 128
    Private m_intQuality As Integer = 5

    ''' <summary>
    ''' Init does not pass MODE_FORCE_JOINT_STEREO through as is, and it replaces any mode with mono
    ''' for one-channel input.
    ''' </summary>
    Private m_udeMode As WinAPI_Lame.MPEG_mode = WinAPI_Lame.MPEG_mode.MODE_STEREO
    Private m_udeVBR As WinAPI_Lame.VBR_mode = WinAPI_Lame.VBR_mode.vbr_rh

    Private m_blnVBRTag As Boolean = True
    Private m_blnVBRForceMin As Boolean

    Private m_intVBR_max_bitr As Integer = 128
    Private m_intVBR_mean_bitr As Integer = 128
    Private m_intVBR_min_bitr As Integer = 64

    Private m_intVBR_quality As Integer = 5

    Private m_blnCopyright As Boolean
    Private m_blnOriginal As Boolean
    Private m_blnErrorProt As Boolean
    Private m_blnStrictISO As Boolean
    Private m_Tags As List(Of TagItem)
#Region " Properties "
    Public Property Bitrate() As Integer
        Get
            Return m_intBitrate
        End Get
        Set(ByVal Value As Integer)
            m_intBitrate = Value
        End Set
    End Property
    Public Property OutputSamplerate() As Integer
        Get
            Return m_intOutSamplerate
        End Get
        Set(ByVal Value As Integer)
            m_intOutSamplerate = Value
        End Set
    End Property
    Public Property Mode() As WinAPI_Lame.MPEG_mode
        Get
            Return m_udeMode
        End Get
        Set(ByVal Value As WinAPI_Lame.MPEG_mode)
            m_udeMode = Value
        End Set
    End Property
    Public Property VBR() As WinAPI_Lame.VBR_mode
        Get
            Return m_udeVBR
        End Get
        Set(ByVal Value As WinAPI_Lame.VBR_mode)
            m_udeVBR = Value
        End Set
    End Property
    Public Property WriteVBRTag() As Boolean
        Get
            Return m_blnVBRTag
        End Get
        Set(ByVal Value As Boolean)
            m_blnVBRTag = Value
        End Set
    End Property
    Public Property Quality() As Integer
        Get
            Return m_intQuality
        End Get
        Set(ByVal Value As Integer)
            m_intQuality = Value
        End Set
    End Property
    Public Property VBRMaxBitrate() As Integer
        Get
            Return m_intVBR_max_bitr
        End Get
        Set(ByVal Value As Integer)
            m_intVBR_max_bitr = Value
        End Set
    End Property
    Public Property VBRMinBitrate() As Integer
        Get
            Return m_intVBR_min_bitr
        End Get
        Set(ByVal Value As Integer)
            m_intVBR_min_bitr = Value
        End Set
    End Property
    Public Property VBRForceMinBitrate() As Boolean
        Get
            Return m_blnVBRForceMin
        End Get
        Set(ByVal Value As Boolean)
            m_blnVBRForceMin = Value
        End Set
    End Property
    Public Property ABRBitrate() As Integer
        Get
            Return m_intVBR_mean_bitr
        End Get
        Set(ByVal Value As Integer)
            m_intVBR_mean_bitr = Value
        End Set
    End Property
    Public Property VBRQuality() As Integer
        Get
            Return m_intVBR_quality
        End Get
        Set(ByVal Value As Integer)
            m_intVBR_quality = Value
        End Set
    End Property
    Public Property StrictISO() As Boolean
        Get
            Return m_blnStrictISO
        End Get
        Set(ByVal Value As Boolean)
            m_blnStrictISO = Value
        End Set
    End Property
    Public Property ErrorProtection() As Boolean
        Get
            Return m_blnErrorProt
        End Get
        Set(ByVal Value As Boolean)
            m_blnErrorProt = Value
        End Set
    End Property
    Public Property OriginalBit() As Boolean
        Get
            Return m_blnOriginal
        End Get
        Set(ByVal Value As Boolean)
            m_blnOriginal = Value
        End Set
    End Property
    Public Property CopyrightBit() As Boolean
        Get
            Return m_blnCopyright
        End Get
        Set(ByVal Value As Boolean)
            m_blnCopyright = Value
        End Set
    End Property
    Public ReadOnly Property Extensions() As String() Implements AudioEncoder.Extensions
        Get
            Dim l_sarrExtension(0) As String
            l_sarrExtension(0) = "mp3"
            Return l_sarrExtension
        End Get
    End Property
    Public ReadOnly Property OptimalBufferSize() As Integer Implements AudioEncoder.OptimalBufferSize
        Get
            Return &H2000
        End Get
    End Property
    ''' <summary>
    ''' Serializes every setting as "MP3CFG" plus 15 space-separated integers in a fixed order.
    ''' Booleans become 0 or 1 because CType(True, Integer) is -1 and Math.Abs turns that into 1.
    ''' With the defaults, the string starts "MP3CFG 128 5 128 128 64 5 0 0 0 0 0 1" and ends with
    ''' the mode, the VBR mode and 0 for the output rate.
    ''' </summary>
    Public Property ConfigString() As String Implements AudioEncoder.ConfigString
        Get
            Return "MP3CFG " & m_intBitrate & " " & m_intQuality & " " & m_intVBR_max_bitr & " " & m_intVBR_mean_bitr & " " & m_intVBR_min_bitr & " " & m_intVBR_quality & " " & Math.Abs(CType(m_blnCopyright, Integer)) & " " & Math.Abs(CType(m_blnErrorProt, Integer)) & " " & Math.Abs(CType(m_blnOriginal, Integer)) & " " & Math.Abs(CType(m_blnStrictISO, Integer)) & " " & Math.Abs(CType(m_blnVBRForceMin, Integer)) & " " & Math.Abs(CType(m_blnVBRTag, Integer)) & " " & CStr(CInt(m_udeMode)) & " " & CStr(CInt(m_udeVBR)) & " " & m_intOutSamplerate
        End Get
        Set(ByVal Value As String)
            Dim l_sarrConfig As String()

            ' Input with no space, or with a different first token, leaves every setting
            ' unchanged. Otherwise fields are read by fixed index 1 to 15, so their order must
            ' match the getter.
            If InStr(Value, " ") < 1 Then
                Exit Property
            Else
                l_sarrConfig = Split(Value, " ")
            End If

            If l_sarrConfig(0) <> "MP3CFG" Then
                Exit Property
            End If

            m_intBitrate = CInt(l_sarrConfig(1))
            m_intQuality = CInt(l_sarrConfig(2))
            m_intVBR_max_bitr = CInt(l_sarrConfig(3))
            m_intVBR_mean_bitr = CInt(l_sarrConfig(4))
            m_intVBR_min_bitr = CInt(l_sarrConfig(5))
            m_intVBR_quality = CInt(l_sarrConfig(6))

            ' CBool reads "0" as False and any other number, such as "1", as True, which matches
            ' what the getter writes.
            m_blnCopyright = CBool(l_sarrConfig(7))
            m_blnErrorProt = CBool(l_sarrConfig(8))
            m_blnOriginal = CBool(l_sarrConfig(9))
            m_blnStrictISO = CBool(l_sarrConfig(10))
            m_blnVBRForceMin = CBool(l_sarrConfig(11))
            m_blnVBRTag = CBool(l_sarrConfig(12))

            ' The stored integers are cast back to the enums without any range check.
            m_udeMode = CType(CInt(l_sarrConfig(13)), WinAPI_Lame.MPEG_mode)
            m_udeVBR = CType(CInt(l_sarrConfig(14)), WinAPI_Lame.VBR_mode)
            m_intOutSamplerate = CInt(l_sarrConfig(15))


        End Set
    End Property

#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Calls Close first, then rejects a non-positive sample rate or a channel count other than 1
    ''' or 2 before any native handle exists. It pushes all stored settings into a new LAME handle.
    ''' If lame_init_params rejects them or the file cannot be created, the handle is closed and
    ''' False is returned with no stream open. The tag list is only stored here.
    ''' </summary>
    Public Function Init(ByVal intSamplerate As Integer, ByVal intChannels As Short, ByVal strFile As String, ByVal lstTags As List(Of TagItem)) As Boolean Implements AudioEncoder.Init
        Close()

        If intSamplerate < 1 Then
            Return False
        End If

        If intChannels < 1 Or intChannels > 2 Then
            Return False
        End If

        m_pFormat = WinAPI_Lame.lame_init()


        WinAPI_Lame.lame_set_in_samplerate(m_pFormat, intSamplerate)
        WinAPI_Lame.lame_set_num_channels(m_pFormat, intChannels)


        If m_intOutSamplerate > 0 Then
            WinAPI_Lame.lame_set_out_samplerate(m_pFormat, m_intOutSamplerate)
        End If

        'set encoding mode
        If intChannels = 1 Then
            ' One-channel input is always encoded as mono, whatever Mode holds.
            WinAPI_Lame.lame_set_mode(m_pFormat, WinAPI_Lame.MPEG_mode.MODE_MONO)
        Else
            ' For stereo input, forced joint stereo is sent as force_ms = 1 plus
            ' MODE_JOINT_STEREO; any other mode passes through unchanged.
            If m_udeMode = WinAPI_Lame.MPEG_mode.MODE_FORCE_JOINT_STEREO Then
                WinAPI_Lame.lame_set_force_ms(m_pFormat, 1)
                WinAPI_Lame.lame_set_mode(m_pFormat, WinAPI_Lame.MPEG_mode.MODE_JOINT_STEREO)
            Else
                WinAPI_Lame.lame_set_mode(m_pFormat, m_udeMode)
            End If
        End If

        ' Constant-bitrate and VBR values are all sent whatever the VBR mode is; lame_init_params
        ' then checks them as a set.
        WinAPI_Lame.lame_set_brate(m_pFormat, m_intBitrate)
        WinAPI_Lame.lame_set_quality(m_pFormat, m_intQuality)


        'set vbr
        WinAPI_Lame.lame_set_VBR(m_pFormat, m_udeVBR)
        ' Booleans reach LAME as 0 or 1, using Math.Abs on the VB value -1 for True.
        WinAPI_Lame.lame_set_VBR_q(m_pFormat, m_intVBR_quality)
        WinAPI_Lame.lame_set_bWriteVbrTag(m_pFormat, System.Math.Abs(CType(m_blnVBRTag, Integer)))
        WinAPI_Lame.lame_set_VBR_max_bitrate_kbps(m_pFormat, m_intVBR_max_bitr)
        WinAPI_Lame.lame_set_VBR_min_bitrate_kbps(m_pFormat, m_intVBR_min_bitr)
        WinAPI_Lame.lame_set_VBR_mean_bitrate_kbps(m_pFormat, m_intVBR_mean_bitr)
        WinAPI_Lame.lame_set_VBR_hard_min(m_pFormat, System.Math.Abs(CType(m_blnVBRForceMin, Integer)))

        WinAPI_Lame.lame_set_strict_ISO(m_pFormat, System.Math.Abs(CType(m_blnStrictISO, Integer)))
        WinAPI_Lame.lame_set_error_protection(m_pFormat, Math.Abs(CType(m_blnErrorProt, Integer)))
        WinAPI_Lame.lame_set_copyright(m_pFormat, Math.Abs(CType(m_blnCopyright, Integer)))
        WinAPI_Lame.lame_set_original(m_pFormat, Math.Abs(CType(m_blnOriginal, Integer)))

        ' A nonzero code means LAME rejected the settings, so the handle is closed before
        ' returning False.
        Dim retcode As Integer = WinAPI_Lame.lame_init_params(m_pFormat)

        If retcode <> 0 Then
            WinAPI_Lame.lame_close(m_pFormat)
            Return False
        End If

        Try
            ' File.Create truncates an existing file. Any failure, such as a bad path, closes the
            ' LAME handle so nothing native stays open.
            m_clsFile = System.IO.File.Create(strFile)
        Catch ex As Exception
            WinAPI_Lame.lame_close(m_pFormat)
            Return False
        End Try

        m_Tags = lstTags

        Return True
    End Function
    ''' <summary>
    ''' buffer_len counts interleaved samples across all channels. On success, buffer_used reports
    ''' the whole block as consumed. A negative LAME result skips the write and the function ends
    ''' without a Return, so it yields False with buffer_used still 0.
    ''' </summary>
    Public Function Encode(ByVal buffer_samples() As Single, ByVal buffer_len As Integer, ByRef buffer_used As Integer) As Boolean Implements AudioEncoder.Encode
        Dim l_bytarrBuffer() As Byte
        Dim l_shtarrInputBuffer(buffer_len - 1) As Int16
        Dim outdata_handle As System.Runtime.InteropServices.GCHandle
        Dim retcode As Integer
        Dim outdata_len As Integer
        Dim num_samples_per_channel As Integer
        Dim i As Integer

        buffer_used = 0

        If m_clsFile Is Nothing Then
            Return False
        End If

        ' Allows 1.25 output bytes per input sample plus 7200. For an 8192-sample block
        ' (OptimalBufferSize) that is 10240 + 7200 = 17440 bytes.
        outdata_len = CInt(1.25 * buffer_len + 7200)
        ReDim l_bytarrBuffer(outdata_len - 1)

        ' Integer division: 8192 stereo samples give 4096 samples per channel, which is the count
        ' LAME expects.
        num_samples_per_channel = buffer_len \ WinAPI_Lame.lame_get_num_channels(m_pFormat)

        ' The buffer is pinned so native code can write through AddrOfPinnedObject while the GC
        ' cannot move the array. The handle is freed right after the encode call, before the
        ' managed Write.
        outdata_handle = System.Runtime.InteropServices.GCHandle.Alloc(l_bytarrBuffer, System.Runtime.InteropServices.GCHandleType.Pinned)

        For i = 0 To buffer_len - 1
            ' Maps the -1.0..1.0 float range onto 16-bit; input outside it is clipped, so CShort
            ' never overflows with the buffer pinned. Example: 0.5 * 32767 = 16383.5, which rounds
            ' to 16384.
            l_shtarrInputBuffer(i) = CShort(Math.Max(-1.0F, Math.Min(1.0F, buffer_samples(i))) * 32767.0)
        Next


        ' Stereo data stays interleaved for lame_encode_buffer_interleaved. Mono passes its single
        ' array as the left channel and Nothing as the right.
        If WinAPI_Lame.lame_get_num_channels(m_pFormat) = 2 Then
            retcode = WinAPI_Lame.lame_encode_buffer_interleaved(m_pFormat, l_shtarrInputBuffer, num_samples_per_channel, outdata_handle.AddrOfPinnedObject(), outdata_len)
        Else
            retcode = WinAPI_Lame.lame_encode_buffer(m_pFormat, l_shtarrInputBuffer, Nothing, num_samples_per_channel, outdata_handle.AddrOfPinnedObject(), outdata_len)
        End If

        outdata_handle.Free()

        ' retcode is the number of MP3 bytes produced; it can be 0 while LAME holds samples back
        ' for a later frame. Only that many bytes are written.
        If retcode >= 0 Then
            m_clsFile.Write(l_bytarrBuffer, 0, retcode)
            buffer_used = buffer_len
            Return True
        End If
    End Function
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Matches tag names case-insensitively; unknown names are ignored, and a repeated name keeps
    ''' its last value. The record is marshaled to bytes and appended to the file, which must
    ''' already exist because it is opened with FileMode.Open.
    ''' </summary>
    Private Sub WriteTags(ByVal tags As List(Of TagItem), ByVal file As String)
        Dim l_clsTags As New TagID3v1
        Dim l_bytBuffer(Runtime.InteropServices.Marshal.SizeOf(l_clsTags) - 1) As Byte

        For Each tag As TagItem In tags
            Select Case tag.Name.ToLower
                Case "artist"
                    l_clsTags.Artist = CType(tag.Value, Char())
                Case "album"
                    l_clsTags.Album = CType(tag.Value, Char())
                Case "title"
                    l_clsTags.Title = CType(tag.Value, Char())
                Case "comment"
                    l_clsTags.Comments = CType(tag.Value, Char())
                Case "year"
                    l_clsTags.Year = CType(tag.Value, Char())
            End Select
        Next

        ' Sizes each text field to its declared ByValArray length. Longer values are cut off, and
        ' shorter or missing ones are padded with zero chars.
        ReDim Preserve l_clsTags.Title(29)
        ReDim Preserve l_clsTags.Artist(29)
        ReDim Preserve l_clsTags.Album(29)
        ReDim Preserve l_clsTags.Year(3)
        ReDim Preserve l_clsTags.Comments(27)

        l_clsTags.Tag = "TAG"
        ' Genre 0xFF means no genre in ID3v1; Filler and Track stay 0.
        l_clsTags.Genre = &HFF

        Dim pnt As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal( _
            Runtime.InteropServices.Marshal.SizeOf(l_clsTags))
        ' Cleared first: Mono's marshaller leaves the bytes after a field's text as they were.
        Runtime.InteropServices.Marshal.Copy(l_bytBuffer, 0, pnt, l_bytBuffer.Length)
        ' fDeleteOld is False because the block holds no earlier structure. The bytes are then
        ' copied back out and the unmanaged block is freed.
        Runtime.InteropServices.Marshal.StructureToPtr(l_clsTags, pnt, False)
        Runtime.InteropServices.Marshal.Copy(pnt, l_bytBuffer, 0, _
            Runtime.InteropServices.Marshal.SizeOf(l_clsTags))
        Runtime.InteropServices.Marshal.FreeHGlobal(pnt)

        Using fs As New IO.FileStream(file, IO.FileMode.Open)
            ' Seeking to the end puts the record after the audio, where ID3v1 readers look for it.
            fs.Seek(0, IO.SeekOrigin.End)
            fs.Write(l_bytBuffer, 0, Runtime.InteropServices.Marshal.SizeOf(l_clsTags))
        End Using

    End Sub

    ''' <summary>
    ''' The sequential layout mirrors the ID3v1 footer: 3 + 30 + 30 + 30 + 4 + 28 text bytes, then
    ''' filler, track and genre bytes, 128 in total. This holds because the default ANSI character
    ''' set marshals each Char as one byte.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Private Class TagID3v1
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=3)> Public Tag() As Char
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=30)> Public Title() As Char
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=30)> Public Artist() As Char
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=30)> Public Album() As Char
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public Year() As Char
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=28)> Public Comments() As Char
        Public Filler As Byte
        Public Track As Byte
        Public Genre As Byte
    End Class
#End Region
End Class
End Namespace
