' Binds the cdecl exports of the LAME MP3 encoder, along with enums for its mode, preset and error
' values. Every call after lame_init takes the handle it returned as lgf. The setters configure
' format, bitrate and VBR behaviour, lame_init_params validates and fixes them, and the encode
' calls are then made repeatedly, each writing MP3 bytes into an unmanaged buffer the caller owns.
' A flush emits the last frames, and lame_close releases the handle, which must not be used
' afterwards.
Imports System.Runtime.InteropServices

Namespace AudioConverter
Public Module WinAPI_Lame

    Private Const LAME_DLL As String = "lame_enc_vb.dll"

    ''' <summary>
    ''' vbr_default shares the value 2 with vbr_rh, so a value read back from lame_get_VBR cannot
    ''' tell the two names apart.
    ''' </summary>
    Enum VBR_mode
        vbr_off = 0
        vbr_mt = 1
        vbr_rh = 2
        vbr_abr = 3
        vbr_mtrh = 4
        vbr_max_indicator = 5
        vbr_default = 2             ' default mode should be changed when vbr code gets better
    End Enum

    ''' <summary>
    ''' Passed by value to lame_set_mode as a 32-bit int; MODE_NOT_SET leaves the choice to LAME.
    ''' </summary>
    Enum MPEG_mode
        MODE_STEREO = 0
        MODE_JOINT_STEREO = 1
        MODE_DUAL_CHANNEL = 2
        MODE_MONO = 3
        MODE_NOT_SET = 4
        MODE_FORCE_JOINT_STEREO = 5
    End Enum

    Enum asm_optimizations
        ASM_OPT_MMX = 1
        ASM_OPT_3DNOW = 2
        ASM_OPT_SSE = 3
    End Enum

    Enum padding_type
        PAD_NO = 0
        PAD_ALL = 1
        PAD_ADJUST = 2
    End Enum

    ''' <summary>
    ''' LAME_OKAY and LAME_NOERROR are both 0; the calls report failure with a negative value.
    ''' </summary>
    Enum lame_errorcodes
        LAME_OKAY = 0
        LAME_NOERROR = 0
        LAME_GENERICERROR = -1
        LAME_NOMEM = -10
        LAME_BADBITRATE = -11
        LAME_BADSAMPFREQ = -12
        LAME_INTERNALERROR = -13
    End Enum

    Enum short_block
        short_block_not_set = -1            ' allow LAME to decide
        short_block_allowed = 0             ' LAME may use them, even different block types for L/R
        short_block_coupled = 1             ' LAME may use them, but always same block types in L/R
        short_block_dispensed = 2           ' LAME will not use short blocks, long blocks only
        short_block_forced = 3              ' LAME will not use long blocks, short blocks only
    End Enum

    Enum psycho_model
        PSY_GPSYCHO = 1
        PSY_NSPSYTUNE = 2
    End Enum

    ''' <summary>
    ''' The V9 to V0 names and the VBR_10 to VBR_100 names are aliases on the same values, 410 to
    ''' 500 in steps of 10, so V0 and VBR_100 are both 500; ABR_8 and ABR_320 sit below that range
    ''' and the named presets start at 1000.
    ''' </summary>
    Enum preset_mode
        ABR_8 = 8
        ABR_320 = 320
        V9 = 410
        VBR_10 = 410
        V8 = 420
        VBR_20 = 420
        V7 = 430
        VBR_30 = 430
        V6 = 440
        VBR_40 = 440
        V5 = 450
        VBR_50 = 450
        V4 = 460
        VBR_60 = 460
        V3 = 470
        VBR_70 = 470
        V2 = 480
        VBR_80 = 480
        V1 = 490
        VBR_90 = 490
        V0 = 500
        VBR_100 = 500
        R3MIX = 1000
        STANDARD = 1001
        EXTREME = 1002
        INSANE = 1003
        STANDARD_FAST = 1004
        EXTREME_FAST = 1005
        MEDIUM = 1006
        MEDIUM_FAST = 1007
    End Enum

    ''' <summary>
    ''' Takes the output file as an ANSI path string, where lame_mp3_tags_fid below takes a native
    ''' pointer.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub lame_mp3_tags_fid_ex(ByVal lgf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal fid As String)
    End Sub
    ''' <summary>
    ''' Writes the VBR tag into the first frame of the finished file; call it after the final flush
    ''' and only when lame_get_bWriteVbrTag is nonzero, since otherwise no frame was reserved for
    ''' it.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Sub lame_mp3_tags_fid(ByVal lgf As IntPtr, ByVal fid As IntPtr)
    End Sub
    ''' <summary>
    ''' Must match the sample rate of the PCM passed to the encode calls and be set before
    ''' lame_init_params.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_in_samplerate(ByVal lgf As IntPtr, ByVal samplerate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_in_samplerate(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' 1 or 2; with 1, lame_encode_buffer reads only pcm_l.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_num_channels(ByVal lgf As IntPtr, ByVal NumChannels As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_num_channels(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' pcm holds left and right samples alternating, and num_samples counts per channel, so 1152
    ''' stereo frames are 2304 Shorts with num_samples 1152. mp3buf must hold at least 1.25 ×
    ''' num_samples + 7200 bytes, 8640 here; the return is the bytes written, possibly 0 while LAME
    ''' buffers input, or -1 if mp3buf was too small.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_encode_buffer_interleaved(ByVal lgf As IntPtr, <MarshalAs(UnmanagedType.LPArray)> ByVal pcm As Short(), ByVal num_samples As Integer, ByVal mp3buf As IntPtr, ByVal mp3buf_size As Integer) As Integer
    End Function
    ''' <summary>
    ''' Same as the interleaved call but with one array per channel, each holding nsamples values.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_encode_buffer(ByVal lgf As IntPtr, <MarshalAs(UnmanagedType.LPArray)> ByVal pcm_l As Short(), <MarshalAs(UnmanagedType.LPArray)> ByVal pcm_r As Short(), ByVal nsamples As Integer, ByVal mp3buf As IntPtr, ByVal mp3buf_size As Integer) As Integer
    End Function
    ''' <summary>
    ''' Flushes the buffered samples but keeps the stream going, so the same handle can encode the
    ''' next track without a gap; mp3buf should hold at least 7200 bytes.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_encode_flush_nogap(ByVal lgf As IntPtr, ByVal mp3buf As IntPtr, ByVal mp3buf_size As Integer) As Integer
    End Function
    ''' <summary>
    ''' Encodes the samples still buffered, padded to a whole frame, and emits the last frames.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_encode_flush(ByVal lgf As IntPtr, ByVal mp3buf As IntPtr, ByVal mp3buf_size As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_bWriteVbrTag(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Nonzero, the LAME default, reserves the first frame for a VBR tag; set it before
    ''' lame_init_params.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_bWriteVbrTag(ByVal lgf As IntPtr, ByVal setvbrtag As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_close(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Returns IntPtr.Zero if the encoder state could not be allocated.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_init() As IntPtr
    End Function
    ''' <summary>
    ''' 0 lets LAME choose; a rate different from the input rate makes LAME resample.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_out_samplerate(ByVal lgf As IntPtr, ByVal intSamplerate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_out_samplerate(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_mode(ByVal lgf As IntPtr, ByVal udeMode As MPEG_mode) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_mode(ByVal lgf As IntPtr) As MPEG_mode
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_force_ms(ByVal lgf As IntPtr, ByVal intForce As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_force_ms(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Bitrate in kbps for constant bitrate encoding, e.g. 128.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_brate(ByVal lgf As IntPtr, ByVal intBitrate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_brate(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' 0 is the slowest and best algorithm choice, 9 the fastest.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_quality(ByVal lgf As IntPtr, ByVal intQuality As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_quality(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_VBR(ByVal lgf As IntPtr, ByVal udeMode As VBR_mode) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_VBR(ByVal lgf As IntPtr) As VBR_mode
    End Function
    ''' <summary>
    ''' 0 is the highest VBR quality and largest file, 9 the lowest.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_VBR_q(ByVal lgf As IntPtr, ByVal intQuality As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_VBR_q(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Limits in kbps for VBR; the mean setting is the target for vbr_abr.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_VBR_max_bitrate_kbps(ByVal lgf As IntPtr, ByVal intBitrate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_VBR_max_bitrate_kbps(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_VBR_min_bitrate_kbps(ByVal lgf As IntPtr, ByVal intBitrate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_VBR_min_bitrate_kbps(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_VBR_mean_bitrate_kbps(ByVal lgf As IntPtr, ByVal intBitrate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_VBR_mean_bitrate_kbps(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Nonzero enforces the VBR minimum bitrate even for digital silence.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_VBR_hard_min(ByVal lgf As IntPtr, ByVal intBitrate As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_VBR_hard_min(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_strict_ISO(ByVal lgf As IntPtr, ByVal intBln As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_strict_ISO(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Nonzero adds a 16-bit CRC to each frame, taking two bytes of its payload.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_error_protection(ByVal lgf As IntPtr, ByVal intBln As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_error_protection(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_copyright(ByVal lgf As IntPtr, ByVal intBln As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_copyright(ByVal lgf As IntPtr) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_set_original(ByVal lgf As IntPtr, ByVal intBln As Integer) As Integer
    End Function
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_get_original(ByVal lgf As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Validates and fixes the settings; call it after all setters and before the first encode
    ''' call, and treat a negative return as a failed setup.
    ''' </summary>
    <DllImport(LAME_DLL, CallingConvention:=CallingConvention.Cdecl)>
    Public Function lame_init_params(ByVal lgf As IntPtr) As Integer
    End Function

End Module
End Namespace
