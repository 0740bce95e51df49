' Encodes float PCM into an Ogg Vorbis file through native libvorbis and libogg calls, keeping
' every native state block in unmanaged memory that this class allocates and frees. Init opens the
' file, sets up the encoder in bitrate or quality mode, adds tags, and writes the three header
' packets as a flushed page. Each Encode call copies samples into the encoder's per-channel
' buffers and calls ProcessAudio, which turns finished blocks into packets and writes finished
' pages. Close signals end of stream, drains the rest, clears the native state and closes the
' file; Init calls Close first, so one instance can encode several files in turn.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace AudioConverter
Public Class EncoderOGG
    Implements AudioEncoder

    Public Enum OggEncoderMode
        Bitrate
        Quality
    End Enum

    ''' <summary>
    ''' Each native state block gets a fixed 64 KiB of unmanaged memory, whatever its real size.
    ''' </summary>
    Private Const STRUCT_SIZE As Integer = &H10000

    Private m_sngQuality As Single
    Private m_intBitrateNom As Integer
    Private m_intBitrateMin As Integer
    Private m_intBitrateMax As Integer

    ''' <summary>
    ''' Pointers to the native stream, page, packet, comment, info, DSP and block state. They are
    ''' valid only between AllocStructs and FreeStructs.
    ''' </summary>
    Private m_os As IntPtr
    Private m_og As IntPtr
    Private m_op As IntPtr
    Private m_vc As IntPtr
    Private m_vi As IntPtr
    Private m_vd As IntPtr
    Private m_vb As IntPtr

    Private m_FileOut As FileStream

    ''' <summary>
    ''' Saved only after Init fully succeeds and reset to 0 by Close. Encode divides by the channel
    ''' count, so it needs a successful Init first.
    ''' </summary>
    Private m_intEncChannels As Integer
    Private m_intEncSamplerate As Integer
    Private m_udeMode As OggEncoderMode

    Public Sub New()
        m_intBitrateMax = -1
        m_intBitrateMin = -1
        m_intBitrateNom = 128000
        m_sngQuality = 0.4
        m_udeMode = OggEncoderMode.Quality
    End Sub

    Public Property Mode() As OggEncoderMode
        Get
            Return m_udeMode
        End Get
        Set(ByVal value As OggEncoderMode)
            m_udeMode = value
        End Set
    End Property

    Public Property Quality() As Single
        Get
            Return m_sngQuality
        End Get
        Set(ByVal value As Single)
            ' Clamps to -0.1..1, the range passed to vorbis_encode_init_vbr in Quality mode, so
            ' 1.5 becomes 1.
            If value < -0.1 Then value = -0.1
            If value > 1 Then value = 1

            m_sngQuality = value
        End Set
    End Property

    Public Property BitrateMin() As Integer
        Get
            Return m_intBitrateMin
        End Get
        Set(ByVal value As Integer)
            m_intBitrateMin = value
        End Set
    End Property

    Public Property BitrateMax() As Integer
        Get
            Return m_intBitrateMax
        End Get
        Set(ByVal value As Integer)
            m_intBitrateMax = value
        End Set
    End Property

    Public Property BitrateNominal() As Integer
        Get
            Return m_intBitrateNom
        End Get
        Set(ByVal value As Integer)
            m_intBitrateNom = value
        End Set
    End Property

    Public Property ConfigString() As String Implements AudioEncoder.ConfigString

        Get
            ' Space-separated, with the enum written as its number; the defaults give "OGGCFG -1
            ' -1 128000 0.4 1".
            Return "OGGCFG " & m_intBitrateMax & " " & m_intBitrateMin & " " & m_intBitrateNom & " " & m_sngQuality & " " & m_udeMode
        End Get

        Set(ByVal value As String)
            Dim param() As String

            ' Text without a space, or whose first token is not OGGCFG, leaves all settings
            ' unchanged. Otherwise tokens 1 to 5 are read in the same order the getter writes
            ' them, through implicit conversions.
            If InStr(value, " ") < 1 Then Exit Property

            param = Split(value, " ")

            If param(0) <> "OGGCFG" Then Exit Property

            m_intBitrateMax = param(1)
            m_intBitrateMin = param(2)
            m_intBitrateNom = param(3)

            m_sngQuality = param(4)

            m_udeMode = CInt(param(5))
        End Set

    End Property

    Public ReadOnly Property Extensions() As String() Implements AudioEncoder.Extensions
        Get
            Dim arrData(0) As String
            arrData(0) = "ogg"

            Return arrData
        End Get
    End Property

    Public ReadOnly Property OptimalBufferSize() As Integer Implements AudioEncoder.OptimalBufferSize
        Get
            ' 8192 interleaved samples per Encode call, which is 4096 frames for stereo.
            Return 4096 * 2
        End Get
    End Property


    Public Function Init(ByVal samplerate As Integer, ByVal channels As Short, ByVal output As String, ByVal lstTags As List(Of TagItem)) As Boolean Implements AudioEncoder.Init

        Close()

        ' Only mono and stereo pass, because Encode de-interleaves for at most two channels.
        If channels > 2 Or channels < 1 Then Return False
        If samplerate < 1 Then Return False
        If output = "" Then Return False

        ' Every failure path below closes this stream again and forgets it before returning
        ' False, so a later Close or Init does not clear the freed native state.
        m_FileOut = New FileStream(output, FileMode.Create)

        Dim header As IntPtr, headerCode As IntPtr, headerComm As IntPtr

        ' Scratch space for the three header packets. It is freed on every return path because the
        ' stream takes the packets in with packetin before the blocks are released.
        header = Marshal.AllocHGlobal(STRUCT_SIZE)
        headerComm = Marshal.AllocHGlobal(STRUCT_SIZE)
        headerCode = Marshal.AllocHGlobal(STRUCT_SIZE)

        AllocStructs()
        Dim res As Integer
        WinAPI_Vorbis.vorbis_info_init(m_vi)
        Select Case m_udeMode
            Case OggEncoderMode.Bitrate
                ' Passes max, nominal and min; -1 (the constructor default for max and min) leaves
                ' that limit unset in libvorbis.
                res = WinAPI_Vorbis.vorbis_encode_setup_managed(m_vi, channels, samplerate, m_intBitrateMax, m_intBitrateNom, m_intBitrateMin)
                If res < 0 Then Exit Select

                res = WinAPI_Vorbis.vorbis_encode_ctl(m_vi, 21, New System.IntPtr(0))
                If res < 0 Then Exit Select
                ' Setup is finished only if both earlier steps succeeded; a negative res from any
                ' step reaches the shared failure check below.
                res = WinAPI_Vorbis.vorbis_encode_setup_init(m_vi)

            Case OggEncoderMode.Quality
                res = WinAPI_Vorbis.vorbis_encode_init_vbr(m_vi, channels, samplerate, m_sngQuality)

            Case Else
                res = -1

        End Select

        If res < 0 Then
            m_FileOut.Close()
            m_FileOut = Nothing
            FreeStructs()

            Marshal.FreeHGlobal(header)
            Marshal.FreeHGlobal(headerCode)
            Marshal.FreeHGlobal(headerComm)

            Return False
        End If

        WinAPI_Vorbis.vorbis_comment_init(m_vc)

        If Not lstTags Is Nothing Then
            ' Only seven tag names are kept, compared case-insensitively, and each is added with
            ' its name in its original case.
            For Each it As TagItem In lstTags
                Dim tagname As String = it.Name.ToLower()

                Select Case tagname
                    Case "artist", "album", "title", "genre", "year", "comment", "tracknumber"
                        WinAPI_Vorbis.vorbis_comment_add_tag(m_vc, it.Name, it.Value)
                End Select
            Next
        End If

        res = WinAPI_Vorbis.vorbis_analysis_init(m_vd, m_vi)
        If res <> 0 Then

            m_FileOut.Close()
            m_FileOut = Nothing
            FreeStructs()

            Marshal.FreeHGlobal(header)
            Marshal.FreeHGlobal(headerCode)
            Marshal.FreeHGlobal(headerComm)

            Return False
        End If

        res = WinAPI_Vorbis.vorbis_block_init(m_vd, m_vb)
        If res <> 0 Then

            m_FileOut.Close()
            m_FileOut = Nothing
            FreeStructs()

            Marshal.FreeHGlobal(header)
            Marshal.FreeHGlobal(headerCode)
            Marshal.FreeHGlobal(headerComm)

            Return False
        End If

        Dim u As New Random
        Dim nr As Integer
        ' The stream serial number is a random value from 0 to 99999.
        nr = u.NextDouble() * 100000

        res = WinAPI_Vorbis.ogg_stream_init(m_os, nr)
        If res <> 0 Then
            m_FileOut.Close()
            m_FileOut = Nothing
            FreeStructs()

            Marshal.FreeHGlobal(header)
            Marshal.FreeHGlobal(headerCode)
            Marshal.FreeHGlobal(headerComm)

            Return False
        End If

        ' The identification, comment and codebook headers go in first. WriteStream(True) then
        ' forces them onto pages of their own before any audio page.
        WinAPI_Vorbis.vorbis_analysis_headerout(m_vd, m_vc, header, headerComm, headerCode)
        WinAPI_Vorbis.ogg_stream_packetin(m_os, header)
        WinAPI_Vorbis.ogg_stream_packetin(m_os, headerComm)
        WinAPI_Vorbis.ogg_stream_packetin(m_os, headerCode)

        If Not WriteStream(True) Then
            m_FileOut.Close()
            m_FileOut = Nothing
            FreeStructs()

            Marshal.FreeHGlobal(header)
            Marshal.FreeHGlobal(headerCode)
            Marshal.FreeHGlobal(headerComm)

            Return False
        End If

        m_intEncChannels = channels
        m_intEncSamplerate = samplerate

        Marshal.FreeHGlobal(header)
        Marshal.FreeHGlobal(headerCode)
        Marshal.FreeHGlobal(headerComm)

        Return True
    End Function

    Public Function Encode(ByVal buffer_samples() As Single, ByVal buffer_len As Integer, ByRef buffer_used As Integer) As Boolean Implements AudioEncoder.Encode
        Dim intBufferSize As Integer

        buffer_used = 0

        intBufferSize = buffer_len

        Dim buffer(intBufferSize - 1) As Single
        Dim poi() As IntPtr
        Dim poi0 As IntPtr

        Dim u As Integer

        ReDim poi(m_intEncChannels - 1)
        ' vorbis_analysis_buffer returns a pointer to an array of per-channel float pointers,
        ' sized in frames. For example, buffer_len 8192 in stereo asks for 4096 frames.
        poi0 = WinAPI_Vorbis.vorbis_analysis_buffer(m_vd, intBufferSize \ m_intEncChannels)

        ' Copies only the channel pointers, not sample data, into poi.
        Marshal.Copy(poi0, poi, 0, m_intEncChannels)

        If m_intEncChannels = 2 Then
            Dim inp As Integer = 0

            ' De-interleaves stereo so the left samples fill the first half and the right samples
            ' the second. With buffer_len 8, buffer holds input indexes 0,2,4,6 and then 1,3,5,7.
            For u = 0 To intBufferSize \ 2 - 1
                buffer(u) = buffer_samples(inp)
                inp += 2
            Next

            inp = 1

            For u = intBufferSize \ 2 To intBufferSize - 1
                buffer(u) = buffer_samples(inp)
                inp += 2
            Next

        Else
            For u = 0 To intBufferSize - 1
                buffer(u) = buffer_samples(u)
            Next
        End If

        If m_intEncChannels = 2 Then
            Marshal.Copy(buffer, 0, poi(0), intBufferSize \ 2)
            Marshal.Copy(buffer, intBufferSize \ 2, poi(1), intBufferSize \ 2)
        Else
            Marshal.Copy(buffer, 0, poi(0), intBufferSize)
        End If

        ' Reports the frames just written; the same frame count as the buffer request above.
        WinAPI_Vorbis.vorbis_analysis_wrote(m_vd, intBufferSize \ m_intEncChannels)
        ProcessAudio()

        ' The whole input is always reported as used.
        buffer_used = buffer_len
        Return True
    End Function

    Public Function Close() As Boolean Implements AudioEncoder.Close
        ' With no open file the native state is absent or already cleared, so nothing is touched.
        If m_FileOut Is Nothing Then Return False

        ' A count of 0 marks end of stream, so ProcessAudio drains the last blocks and packets
        ' before the state is cleared.
        WinAPI_Vorbis.vorbis_analysis_wrote(m_vd, 0)
        ProcessAudio()

        ' Clears the stream, block, DSP, comment and info state before FreeStructs releases their
        ' memory.
        WinAPI_Vorbis.ogg_stream_clear(m_os)
        WinAPI_Vorbis.vorbis_block_clear(m_vb)
        WinAPI_Vorbis.vorbis_dsp_clear(m_vd)
        WinAPI_Vorbis.vorbis_comment_clear(m_vc)
        WinAPI_Vorbis.vorbis_info_clear(m_vi)

        m_FileOut.Close()
        m_FileOut = Nothing

        FreeStructs()

        m_intEncSamplerate = 0
        m_intEncChannels = 0

        Return True
    End Function

    Private Function WriteStream(ByVal flush As Boolean) As Boolean
        Dim pageout As Integer
        Dim og As New WinAPI_Vorbis.ogg_page
        Dim outbuf() As Byte

        Do
            ' Flush emits a page even when it is not full. Pageout emits only full pages, so
            ' partial audio waits for later packets or for Close.
            If flush Then
                pageout = WinAPI_Vorbis.ogg_stream_flush(m_os, og)
            Else
                pageout = WinAPI_Vorbis.ogg_stream_pageout(m_os, og)
            End If

            If pageout = 0 Then Exit Do
            ' Exit Function returns the default False, which makes Init fail when the header pages
            ' cannot be written.
            If pageout < 0 Then Exit Function

            ' Each page is written as its header bytes and then its body bytes, copied out of
            ' native memory into managed arrays.
            ReDim outbuf(og.header_len - 1)

            Marshal.Copy(og.pHeader, outbuf, 0, og.header_len)
            m_FileOut.Write(outbuf, 0, og.header_len)

            ReDim outbuf(og.body_len - 1)

            Marshal.Copy(og.pBody, outbuf, 0, og.body_len)
            m_FileOut.Write(outbuf, 0, og.body_len)
        Loop

        Return True
    End Function

    Private Function ProcessAudio() As Boolean
        Dim result As Integer

        ' Loops while a block is ready (return 1). Each block is analysed and added to the bitrate
        ' manager, then every packet it releases goes into the stream and complete pages are
        ' written.
        Do While WinAPI_Vorbis.vorbis_analysis_blockout(m_vd, m_vb) = 1
            result = WinAPI_Vorbis.vorbis_analysis(m_vb, New System.IntPtr(0))
            ' A negative result stops processing and returns False.
            If result < 0 Then Exit Function

            result = WinAPI_Vorbis.vorbis_bitrate_addblock(m_vb)
            If result < 0 Then Exit Function

            Do While WinAPI_Vorbis.vorbis_bitrate_flushpacket(m_vd, m_op) > 0
                WinAPI_Vorbis.ogg_stream_packetin(m_os, m_op)

                If Not WriteStream(False) Then Exit Function
            Loop
        Loop

        Return True
    End Function

    Private Sub AllocStructs()
        m_og = Marshal.AllocHGlobal(STRUCT_SIZE)
        m_op = Marshal.AllocHGlobal(STRUCT_SIZE)

        m_os = Marshal.AllocHGlobal(STRUCT_SIZE)
        m_vb = Marshal.AllocHGlobal(STRUCT_SIZE)
        m_vc = Marshal.AllocHGlobal(STRUCT_SIZE)
        m_vd = Marshal.AllocHGlobal(STRUCT_SIZE)
        m_vi = Marshal.AllocHGlobal(STRUCT_SIZE)
    End Sub

    Private Sub FreeStructs()
        ' Any exception while freeing is caught and ignored.
        Try
            Marshal.FreeHGlobal(m_os)

            Marshal.FreeHGlobal(m_og)
            Marshal.FreeHGlobal(m_op)

            Marshal.FreeHGlobal(m_vc)

            Marshal.FreeHGlobal(m_vi)
            Marshal.FreeHGlobal(m_vd)
            Marshal.FreeHGlobal(m_vb)
        Catch ex As Exception

        End Try
    End Sub


End Class
End Namespace
