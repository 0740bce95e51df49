' Declares the msacm32 Audio Compression Manager calls and structures for converting audio between
' two wave formats through a stream. acmStreamOpen opens a stream from source and destination
' WaveFormatEx pointers, and acmStreamSize turns a buffer size on one side into the size needed on
' the other. Each AcmStreamHeader is prepared, passed to acmStreamConvert one or more times and
' unprepared before the stream is closed. The header goes to these calls as an IntPtr, so it must
' live in unmanaged memory and keep that address from prepare until unprepare.
Imports System.Runtime.InteropServices

Namespace AudioConverter
''' <summary>
''' The stream calls take the handle and buffer pointers at pointer width; acmStreamReset and
''' AcmFormatChooseA, which nothing calls, still hold handles as 32-bit Integers.
''' </summary>
Public Module WinAPI_ACM
    ' from ACMHeader.h
    Public Enum ACM_STREAMSIZEF As Integer
        ACM_STREAMSIZEF_DESTINATION = 1
        ACM_STREAMSIZEF_SOURCE = 0
        ACM_STREAMSIZEF_QUERYMASK = &HF
    End Enum
    ''' <summary>
    ''' BLOCKALIGN converts only whole destination blocks and leaves the rest for a later call,
    ''' START marks the first call on a stream, and END flushes what the driver still holds; the
    ''' bits combine with Or.
    ''' </summary>
    Public Enum ACM_STREAMCONVERTF As Integer
        ACM_STREAMCONVERTF_BLOCKALIGN = &H4
        ACM_STREAMCONVERTF_START = &H10
        ACM_STREAMCONVERTF_END = &H20
    End Enum
    ''' <summary>
    ''' The same flag values as plain Integer constants, matching the Integer fdwConvert argument.
    ''' </summary>
    Public Const ACM_STREAMCONVERTF_BLOCKALIGN As Integer = ACM_STREAMCONVERTF.ACM_STREAMCONVERTF_BLOCKALIGN
    Public Const ACM_STREAMCONVERTF_START As Integer = ACM_STREAMCONVERTF.ACM_STREAMCONVERTF_START
    Public Const ACM_STREAMCONVERTF_END As Integer = ACM_STREAMCONVERTF.ACM_STREAMCONVERTF_END
    ''' <summary>
    ''' Widths in characters, used as the inline string sizes in AcmFormatChooseA.
    ''' </summary>
    Public Const ACMFORMATDETAILS_FORMAT_CHARS As Integer = 128
    Public Const ACMFORMATTAGDETAILS_FORMATTAG_CHARS As Integer = 48
    Public Const ACM_FORMATENUMF_CONVERT As Integer = &H100000
    Public Const MM_ACM_FORMATCHOOSE As Integer = &H8000
    Public Const FORMATCHOOSE_MESSAGE As Integer = 0
    Public Const FORMATCHOOSE_FORMATTAG_VERIFY As Integer = 0
    Public Const FORMATCHOOSE_FORMAT_VERIFY As Integer = 1
    Public Const FORMATCHOOSE_CUSTOM_VERIFY As Integer = 2
    Public Const ACMFORMATCHOOSE_STYLEF_SHOWHELP As Integer = 4
    Public Const ACMFORMATCHOOSE_STYLEF_ENABLEHOOK As Integer = 8
    Public Const ACMFORMATCHOOSE_STYLEF_ENABLETEMPLATE As Integer = &H10
    Public Const ACMFORMATCHOOSE_STYLEF_ENABLETEMPLATEHANDLE As Integer = &H20
    Public Const ACMFORMATCHOOSE_STYLEF_INITTOWFXSTRUCT As Integer = &H40
    Public Const ACMFORMATCHOOSE_STYLEF_CONTEXTHELP As Integer = &H80

    ''' <summary>
    ''' Mirrors the ACMSTREAMHEADER layout field for field; after acmStreamConvert, cbSrcLengthUsed
    ''' and cbDstLengthUsed give the source bytes consumed and the destination bytes produced, and
    ''' any source bytes past cbSrcLengthUsed have to be submitted again.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
        Public Class AcmStreamHeader
        ''' <summary>
        ''' Set to the marshaled size: 104 bytes in a 64-bit process, where the pointers take 8.
        ''' </summary>
        Public cbStruct As Integer
        Public fdwStatus As Integer
        Public dwUser As Integer
        Public pbSrc As IntPtr
        Public cbSrcLength As Integer
        Public cbSrcLengthUsed As Integer
        Public dwSrcUser As Integer
        Public pbDst As IntPtr
        Public cbDstLength As Integer
        Public cbDstLengthUsed As Integer
        Public dwDstUser As Integer
        ' Don't remove! Needed to keep 32 byte alignment
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)> Public dwRsvdDriver As Integer()
    End Class
    ''' <summary>
    ''' With ACM_STREAMSIZEF_SOURCE, cbInput is a source byte count and pdwOutputBytes receives the
    ''' destination bytes needed for it; with DESTINATION the question runs the other way.
    ''' </summary>
    Public Declare Function acmStreamSize Lib "msacm32" (ByVal has As IntPtr, ByVal cbInput As Integer, ByRef pdwOutputBytes As Integer, ByVal fdwSize As Integer) As Integer
    Public Declare Function acmStreamPrepareHeader Lib "msacm32" Alias "acmStreamPrepareHeader" (ByVal has As IntPtr, ByVal pAsh As IntPtr, ByVal dwPrepare As Integer) As Integer
    Public Declare Function acmStreamUnprepareHeader Lib "msacm32" Alias "acmStreamUnprepareHeader" (ByVal has As IntPtr, ByVal pAsh As IntPtr, ByVal fdwUnprepare As Integer) As Integer
    ''' <summary>
    ''' pHas receives the new stream handle; had, pwfltr, dwCallback and dwInstance may be
    ''' IntPtr.Zero to let ACM pick a driver and run without a filter or callback; 0 means success.
    ''' </summary>
    Public Declare Function acmStreamOpen Lib "msacm32" Alias "acmStreamOpen" (ByRef pHas As IntPtr, ByVal had As IntPtr, ByVal pwfxSrc As IntPtr, ByVal pwfxDst As IntPtr, ByVal pwfltr As IntPtr, ByVal dwCallback As IntPtr, ByVal dwInstance As IntPtr, ByVal fdwOpen As Integer) As Integer
    Public Declare Function acmStreamConvert Lib "msacm32" Alias "acmStreamConvert" (ByVal has As IntPtr, ByVal pAsh As IntPtr, ByVal fdwConvert As Integer) As Integer
    Public Declare Function acmStreamReset Lib "msacm32" Alias "acmStreamReset" (ByVal has As Integer, ByVal fdwReset As Integer) As Integer
    Public Declare Function acmStreamClose Lib "msacm32" Alias "acmStreamClose" (ByVal has As IntPtr, ByVal fdwClose As Integer) As Integer

    <StructLayout(LayoutKind.Sequential)>
    Public Class AcmFormatChooseA
        Public cbStruct As Integer
        Public fdwStyle As Integer
        Public hwndOwner As IntPtr
        Public pWfx As IntPtr
        Public cbWfx As Integer
        <MarshalAs(UnmanagedType.LPStr)>
        Public pszTitle As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=ACMFORMATTAGDETAILS_FORMATTAG_CHARS)>
        Public szFormatTag As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=ACMFORMATDETAILS_FORMAT_CHARS)>
        Public szFormat As String
        <MarshalAs(UnmanagedType.LPStr)>
        Public pszName As String
        Public cchName As Integer
        Public fdwEnum As Integer
        Public pWfxEnum As IntPtr
        Public hInstance As Integer
        <MarshalAs(UnmanagedType.LPStr)>
        Public pszTemplateName As String
        Public lCustData As Integer
        Public pfnHook As IntPtr
    End Class

    ''' <summary>
    ''' Shows the format chooser dialog; on a return of 0, pWfx holds the chosen format, which must
    ''' fit in the cbWfx bytes it points to.
    ''' </summary>
    Public Declare Function acmFormatChoose Lib "msacm32" (<MarshalAs(UnmanagedType.LPStruct)> ByVal pfmtc As AcmFormatChooseA) As Integer
End Module
End Namespace
