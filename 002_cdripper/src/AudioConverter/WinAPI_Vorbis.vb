''' <summary>
''' libogg, libvorbis, libvorbisenc and libvorbisfile as the Linux x86-64 builds export them (LP64:
''' C long is 64 bits, so it is Long here). The DLL names are mapped to the shared libraries in
''' App.config. The module lies in the root namespace, where DecoderOGG imports it.
''' </summary>
Public Module WinAPI_Vorbis
    ''' <summary>
    ''' Each import below takes its library from one of these four names, so renaming one here also
    ''' changes which library its functions resolve to.
    ''' </summary>
    Private Const OGG_DLL As String = "libogg.dll"
    Private Const VORBIS_DLL As String = "libvorbis.dll"
    Private Const VORBISENC_DLL As String = "libvorbisenc.dll"
    Private Const VORBISFILE_DLL As String = "libvorbisfile.dll"

    ''' <summary>
    ''' sizeof(OggVorbis_File) on Linux x86-64; DecoderOGG allocates this much for m_vf.
    ''' </summary>
    Public Const OGGVORBIS_FILE_SIZE As Integer = 944

    ''' <summary>
    ''' Passed as ov_read's bigendianp; little_endian gives samples in the byte order a Short
    ''' already has on x86-64.
    ''' </summary>
    Public Enum byte_packing
        little_endian = 0
        big_endian = 1
    End Enum

    ''' <summary>
    ''' Passed as ov_read's word argument, in bytes per sample; sixteen_bit fills one Short per
    ''' sample of the Short buffer ov_read takes.
    ''' </summary>
    Public Enum word_size
        eight_bit = 1
        sixteen_bit = 2
    End Enum

    ''' <summary>
    ''' 56 bytes: rate at 8, bitrate_nominal at 24.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure vorbis_info
        ''' <summary>
        ''' version and Channels are C ints of 4 bytes each, so rate starts at offset 8 with no
        ''' padding before it.
        ''' </summary>
        Public version As Integer
        Public Channels As Integer
        ''' <summary>
        ''' rate and the four bitrates are C longs; declaring any of them Integer would shift every
        ''' later field and misread the structure copied from ov_info.
        ''' </summary>
        Public rate As Long
        Public bitrate_upper As Long
        Public bitrate_nominal As Long
        Public bitrate_lower As Long
        Public bitrate_window As Long
        ''' <summary>
        ''' codec_setup sits at offset 48 and fills the last 8 bytes; PtrToStructure copies it as an
        ''' address only.
        ''' </summary>
        Public codec_setup As IntPtr
    End Structure

    ''' <summary>
    ''' 32 bytes; ogg_stream_pageout and ogg_stream_flush fill it in place.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class ogg_page
        ''' <summary>
        ''' A class rather than a structure, so the pointer and length fields land at offsets 0, 8,
        ''' 16 and 24 and the In/Out marshalling copies libogg's values back into this object;
        ''' pHeader and pBody point into the stream's own buffer.
        ''' </summary>
        Public pHeader As IntPtr
        Public header_len As Long
        Public pBody As IntPtr
        Public body_len As Long
    End Class

    ' libogg
    <DllImport(OGG_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ogg_stream_init(ByVal os As IntPtr, ByVal serialno As Integer) As Integer
    End Function
    ''' <summary>
    ''' The os, vd, vb, vi, vc and op arguments are unmanaged blocks the caller allocates, as
    ''' DecoderOGG.Open does for m_vf; each init must precede use, and each clear must come before
    ''' the block is freed.
    ''' </summary>
    <DllImport(OGG_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ogg_stream_clear(ByVal os As IntPtr) As Integer
    End Function
    <DllImport(OGG_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ogg_stream_packetin(ByVal os As IntPtr, ByVal op As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' pageout returns nonzero only when a full page is ready, while flush also emits a partial
    ''' page, for example to end the headers on their own page.
    ''' </summary>
    <DllImport(OGG_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ogg_stream_pageout(ByVal os As IntPtr, <[In](), Out()> ByVal og As ogg_page) As Integer
    End Function
    <DllImport(OGG_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ogg_stream_flush(ByVal os As IntPtr, <[In](), Out()> ByVal og As ogg_page) As Integer
    End Function

    ' libvorbis
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Sub vorbis_info_init(ByVal vi As IntPtr)
    End Sub
    ''' <summary>
    ''' Clearing runs in reverse of setup: block, then dsp state, then comment, then info.
    ''' </summary>
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Sub vorbis_info_clear(ByVal vi As IntPtr)
    End Sub
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Sub vorbis_comment_init(ByVal vc As IntPtr)
    End Sub
    ''' <summary>
    ''' LPStr passes both strings as null-terminated byte strings for the length of the call only.
    ''' </summary>
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Sub vorbis_comment_add_tag(ByVal vc As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal tag As String, <MarshalAs(UnmanagedType.LPStr)> ByVal contents As String)
    End Sub
    ''' <summary>
    ''' count is the zero-based occurrence of tag; the returned pointer refers to memory inside vc.
    ''' </summary>
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_comment_query(ByVal vc As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal tag As String, ByVal count As Integer) As IntPtr
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Sub vorbis_comment_clear(ByVal vc As IntPtr)
    End Sub
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_analysis_init(ByVal vd As IntPtr, ByVal vi As IntPtr) As Integer
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_block_init(ByVal vd As IntPtr, ByVal vb As IntPtr) As Integer
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_block_clear(ByVal vb As IntPtr) As Integer
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Sub vorbis_dsp_clear(ByVal vd As IntPtr)
    End Sub
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_analysis_headerout(ByVal vd As IntPtr, ByVal vc As IntPtr, ByVal op As IntPtr, ByVal op_comm As IntPtr, ByVal op_code As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Returns per-channel buffers of room for vals samples each, so interleaved input must be
    ''' split by channel before vorbis_analysis_wrote reports how many were written; writing 0 marks
    ''' the end of the stream.
    ''' </summary>
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_analysis_buffer(ByVal vd As IntPtr, ByVal vals As Integer) As IntPtr
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_analysis_wrote(ByVal vd As IntPtr, ByVal vals As Integer) As Integer
    End Function
    ''' <summary>
    ''' Returns 1 while a block is ready; each block goes through vorbis_analysis and
    ''' vorbis_bitrate_addblock, then vorbis_bitrate_flushpacket is called until it returns 0.
    ''' </summary>
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_analysis_blockout(ByVal vd As IntPtr, ByVal vb As IntPtr) As Integer
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_analysis(ByVal vb As IntPtr, ByVal op As IntPtr) As Integer
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_bitrate_addblock(ByVal vb As IntPtr) As Integer
    End Function
    <DllImport(VORBIS_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_bitrate_flushpacket(ByVal vd As IntPtr, ByVal op As IntPtr) As Integer
    End Function

    ' libvorbisenc
    <DllImport(VORBISENC_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_encode_setup_managed(ByVal vi As IntPtr, ByVal channels As Long, ByVal rate As Long, ByVal max_bitrate As Long, ByVal nominal_bitrate As Long, ByVal min_bitrate As Long) As Integer
    End Function
    <DllImport(VORBISENC_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_encode_ctl(ByVal vi As IntPtr, ByVal number As Integer, ByVal arg As IntPtr) As Integer
    End Function
    <DllImport(VORBISENC_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_encode_setup_init(ByVal vi As IntPtr) As Integer
    End Function
    <DllImport(VORBISENC_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function vorbis_encode_init_vbr(ByVal vi As IntPtr, ByVal channels As Long, ByVal rate As Long, ByVal base_quality As Single) As Integer
    End Function

    ' libvorbisfile
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_fopen(<MarshalAs(UnmanagedType.LPStr)> ByVal path As String, ByVal vf As IntPtr) As Integer
    End Function
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_clear(ByVal vf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' link -1 selects the current logical stream; the returned pointer lives inside vf, so its
    ''' contents must be copied before ov_clear.
    ''' </summary>
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_info(ByVal vf As IntPtr, ByVal link As Integer) As IntPtr
    End Function
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_comment(ByVal vf As IntPtr, ByVal link As Integer) As IntPtr
    End Function
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_time_total(ByVal vf As IntPtr, ByVal i As Integer) As Double
    End Function
    ''' <summary>
    ''' s is in seconds as a Double; returns 0 on success.
    ''' </summary>
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_time_seek(ByVal vf As IntPtr, ByVal s As Double) As Integer
    End Function
    ''' <summary>
    ''' length is in bytes; returns the bytes decoded (0 at the end, negative on error).
    ''' </summary>
    <DllImport(VORBISFILE_DLL, CallingConvention:=CallingConvention.Cdecl)> Public Function ov_read(ByVal vf As IntPtr, <Out()> ByVal buffer() As Short, ByVal length As Integer, ByVal bigendianp As byte_packing, ByVal word As word_size, ByVal sgned As Integer, ByRef bitstream As Integer) As Long
    End Function
End Module
