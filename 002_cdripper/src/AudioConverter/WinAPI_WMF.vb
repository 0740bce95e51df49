' Declares the native entry points, COM interfaces, enums, structures and name constants needed to
' drive the Windows Media Format runtime in wmvcore.dll from .NET. The three Declare functions are
' the only way in: they return a profile manager, a writer or a synchronous reader, and every
' other interface is obtained from those objects or from the buffers they hand out. Audio is read
' as INSSBuffer samples from IWMSyncReader and written as INSSBuffer samples to IWMWriter, and
' profile and stream configuration objects describe the output format. The string constants are
' the literal attribute and property names that the header, codec and property-vault methods take.
' The module keeps no state, so any required call order is the runtime's own, such as setting a
' profile on the writer before calling BeginWriting.
Imports System.Runtime.InteropServices

Namespace AudioConverter

''' <summary>
''' Members of a VB Module are shared, so they can be used without qualification by code that
''' imports the AudioConverter namespace.
''' </summary>
Public Module WinAPI_WMF

    'Functions and Interfaces needed for WMF.  

    Declare Function WMCreateWriter Lib "wmvcore.dll" (<MarshalAs(UnmanagedType.IUnknown)> ByVal pUnkCert As Object, ByRef ppWriter As IWMWriter) As Int32
    ''' <summary>
    ''' ppProfileManager is filled only on success. Check the returned HRESULT before using it.
    ''' </summary>
    Declare Function WMCreateProfileManager Lib "wmvcore.dll" (ByRef ppProfileManager As IWMProfileManager) As Int32
    ''' <summary>
    ''' pUnkCert is passed as a raw IntPtr, so IntPtr.Zero passes a null pointer. dwRights is a
    ''' combination of WMT_RIGHTS bits, for example WMT_RIGHT_PLAYBACK.
    ''' </summary>
    Declare Function WMCreateSyncReader Lib "wmvcore.dll" (<[In]()> ByVal pUnkCert As IntPtr, <[In]()> ByVal dwRights As WMT_RIGHTS, <Out()> ByRef ppSyncReader As IWMSyncReader) As Int32

    ''' <summary>
    ''' Bit flags for the rights requested when the sync reader is created. Each member occupies its
    ''' own bit, so members can be combined with Or.
    ''' </summary>
    Enum WMT_RIGHTS
        ''' <summary>
        ''' Combining bits adds their values, for example WMT_RIGHT_PLAYBACK Or WMT_RIGHT_COPY = 1 +
        ''' 128 = 129. No member uses the value 4.
        ''' </summary>
        WMT_RIGHT_PLAYBACK = 1& ' 0x00000001* 
        WMT_RIGHT_COPY_TO_NON_SDMI_DEVICE = 2& ' 0x00000002* 
        WMT_RIGHT_COPY_TO_CD = 8& ' 0x00000008* 
        WMT_RIGHT_COPY_TO_SDMI_DEVICE = 16& ' 0x00000010* 
        WMT_RIGHT_ONE_TIME = 32& ' 0x00000020* 
        WMT_RIGHT_SAVE_STREAM_PROTECTED = 64& ' 0x00000040* 
        WMT_RIGHT_COPY = 128& ' 0x00000080* 
        WMT_RIGHT_COLLABORATIVE_PLAY = 256& ' 0x00000100* 
        ''' <summary>
        ''' The two members starting here sit in the upper 16 bits, well apart from the low-order
        ''' rights above.
        ''' </summary>
        WMT_RIGHT_SDMI_TRIGGER = 65536& ' 0x00010000* 
        WMT_RIGHT_SDMI_NOMORECOPIES = 131072& ' 0x00020000* 
    End Enum

    ''' <summary>
    ''' Tells how a byte buffer returned by an attribute or property getter must be interpreted. The
    ''' buffer arrives untyped, and its length depends on this value.
    ''' </summary>
    Enum WMT_ATTR_DATATYPE
        ''' <summary>
        ''' A DWORD value fills 4 bytes and is read with BitConverter.ToInt32.
        ''' </summary>
        WMT_TYPE_DWORD = 0
        ''' <summary>
        ''' String values are UTF-16 text, two bytes per character, including a terminating null.
        ''' </summary>
        WMT_TYPE_STRING = 1
        WMT_TYPE_BINARY = 2
        ''' <summary>
        ''' BOOL follows the Win32 convention of a 4-byte integer, where 0 is false and anything
        ''' else is true. It is not a single byte.
        ''' </summary>
        WMT_TYPE_BOOL = 3
        ''' <summary>
        ''' QWORD values are 8 bytes. The Duration attribute uses this type.
        ''' </summary>
        WMT_TYPE_QWORD = 4
        WMT_TYPE_WORD = 5
        WMT_TYPE_GUID = 6
    End Enum

    ''' <summary>
    ''' Passed to IWMProfile3.SetStorageFormat to choose the container the writer produces.
    ''' </summary>
    Enum WMT_STORAGE_FORMAT
        WMT_Storage_Format_MP3 = 0
        WMT_Storage_Format_V1 = 1
    End Enum

    ''' <summary>
    ''' Selection state per stream for IWMSyncReader.SetStreamsSelected. WMT_OFF stops samples for
    ''' that stream from being delivered at all.
    ''' </summary>
    Enum WMT_STREAM_SELECTION
        WMT_OFF = 0
        ''' <summary>
        ''' Between OFF and ON, this member delivers only samples at clean points.
        ''' </summary>
        WMT_CLEANPOINT_ONLY = 1
        WMT_ON = 2
    End Enum

    ''' <summary>
    ''' Profile version numbers with the major version in the high 16 bits and the minor version in
    ''' the low 16 bits.
    ''' </summary>
    Enum WMT_VERSION
        ''' <summary>
        ''' For example, &amp;H90000 = 589824, whose high word is 9 and low word is 0, so
        ''' WMT_VER_9_0 stands for 9.0.
        ''' </summary>
        WMT_VER_4_0 = &H40000
        WMT_VER_7_0 = &H70000
        WMT_VER_8_0 = &H80000
        WMT_VER_9_0 = &H90000
    End Enum

    ''' <summary>
    ''' Returned by IWMHeaderInfo2/3.GetCodecInfo to say which kind of stream a codec entry
    ''' describes.
    ''' </summary>
    Enum WMT_CODEC_INFO_TYPE
        WMT_CODECINFO_AUDIO = 0
        WMT_CODECINFO_VIDEO = 1
        ''' <summary>
        ''' -1 marks an entry that is neither audio nor video.
        ''' </summary>
        WMT_CODECINFO_UNKNOWN = -1
    End Enum

    ''' <summary>
    ''' Sequential layout makes the fields marshal in declaration order, so the layout matches the
    ''' native media type structure. On 32-bit the structure is 72 bytes. On 64-bit it is 88 bytes,
    ''' because the two pointers grow to 8 bytes and pUnk is aligned to an 8-byte boundary. Because
    ''' this is a class, marshalling passes it as a pointer to the structure.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class WMMediaType ' AKA, AM_MEDIA_TYPE
        ''' <summary>
        ''' majortype holds the media category GUID, such as the audio value in WMMEDIATYPE_Audio.
        ''' subtype, on the next line, narrows it down, such as PCM.
        ''' </summary>
        Public majortype As Guid
        Public subtype As Guid
        ''' <summary>
        ''' UnmanagedType.Bool marshals each flag as a 4-byte Win32 BOOL, not as a 1-byte value.
        ''' </summary>
        <MarshalAs(UnmanagedType.Bool)> Public bFixedSizeSamples As Boolean
        <MarshalAs(UnmanagedType.Bool)> Public bTemporalCompression As Boolean
        ''' <summary>
        ''' lSampleSize is meaningful only when bFixedSizeSamples is true.
        ''' </summary>
        Public lSampleSize As Int32
        Public formattype As Guid
        ''' <summary>
        ''' pUnk is a raw pointer, so the marshaller does no reference counting on it.
        ''' </summary>
        Public pUnk As System.IntPtr ' AKA, IUnknown* pUnk
        ''' <summary>
        ''' cbFormat is the byte count of the block at pbFormat. Zero means there is no format
        ''' block.
        ''' </summary>
        Public cbFormat As Int32
        ''' <summary>
        ''' When formattype equals WMFORMAT_WaveFormatEx, pbFormat points to a WAVEFORMATEX of
        ''' cbFormat bytes, which can be read with Marshal.PtrToStructure.
        ''' </summary>
        Public pbFormat As System.IntPtr
    End Class

    ''' <summary>
    ''' These GUIDs are kept as strings, so they must be parsed with New Guid(...) before being
    ''' passed to any Guid parameter, such as GetCodecInfoCount's guidType.
    ''' </summary>
    Public Const WMMEDIATYPE_Audio As String = "73647561-0000-0010-8000-00AA00389B71"
    ''' <summary>
    ''' This subtype value goes with the audio major type to describe uncompressed PCM samples.
    ''' </summary>
    Public Const WMMEDIASUBTYPE_PCM As String = "00000001-0000-0010-8000-00AA00389B71"
    ''' <summary>
    ''' This is the formattype value indicating that the media type's format block is a
    ''' WAVEFORMATEX.
    ''' </summary>
    Public Const WMFORMAT_WaveFormatEx As String = "05589f81-c356-11ce-bf01-00aa0055595a"

    ''' <summary>
    ''' Each interface here is IUnknown-based, so the runtime calls its methods by vtable slot in
    ''' declaration order. Reordering, inserting or removing a method makes every later call land on
    ''' the wrong native function. The GUID must also equal the native IID, or QueryInterface fails.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("E1CD3524-03D7-11d2-9EED-006097D2D7CF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface INSSBuffer
        ''' <summary>
        ''' GetLength reports how many bytes currently hold data. That count can be smaller than the
        ''' capacity reported by GetMaxLength.
        ''' </summary>
        Function GetLength(<Out()> ByRef pdwLength As Int32) As Int32
        Function SetLength(<[In]()> ByVal dwLength As Int32) As Int32
        ''' <summary>
        ''' GetMaxLength reports the allocated capacity. SetLength must stay within it: a buffer
        ''' allocated with 4096 bytes that holds 1000 written bytes gets SetLength(1000).
        ''' </summary>
        Function GetMaxLength(<Out()> ByRef pdwMaxLength As Int32) As Int32
        ''' <summary>
        ''' GetBuffer returns a pointer into unmanaged memory owned by the buffer object. Copy in
        ''' and out with Marshal.Copy, and do not use the pointer after the buffer is released.
        ''' </summary>
        Function GetBuffer(<Out()> ByRef ppdwBuffer As IntPtr) As Int32
        ''' <summary>
        ''' This method combines GetBuffer and GetLength in a single call. It is the usual way to
        ''' read a sample returned by GetNextSample.
        ''' </summary>
        Function GetBufferAndLength(<Out()> ByRef ppdwBuffer As IntPtr, <Out()> ByRef pdwLength As Int32) As Int32
    End Interface

    ''' <summary>
    ''' Codecs are enumerated with the count-then-index pattern: GetCodecInfoCount for a major-type
    ''' GUID yields n, and codec indices then run from 0 to n-1.
    ''' </summary>
    <ComImportAttribute(), _
       Guid("A970F41E-34DE-4a98-B3BA-E4B3CA7528F0"), _
       InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMCodecInfo
        ''' <summary>
        ''' guidType uses LPStruct, so the Guid is passed as a pointer to its 16 bytes, which is
        ''' what the native REFGUID expects.
        ''' </summary>
        Function GetCodecInfoCount(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <Out()> ByRef pcCodecs As Int32) As Int32
        Function GetCodecFormatCount(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <Out()> ByRef pcFormat As Int32) As Int32
        ''' <summary>
        ''' Format indices run from 0 to GetCodecFormatCount-1 for the given codec. The stream
        ''' configuration returned can be added to a profile with IWMProfile.AddStream.
        ''' </summary>
        Function GetCodecFormat(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In]()> ByVal dwFormatIndex As Int32, <Out()> ByRef ppIStreamConfig As IWMStreamConfig) As Int32
    End Interface

    ''' <summary>
    ''' The first three methods repeat IWMCodecInfo's methods in the same order, because COM interop
    ''' does not inherit vtable slots from a base interface. Every derived interface in this module
    ''' repeats its base interface's methods this way.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("AA65E273-B686-4056-91EC-DD768D4DF710"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMCodecInfo2
        ''' <summary>
        ''' These slots must stay identical to IWMCodecInfo's, because the native vtable of
        ''' IWMCodecInfo2 begins with them.
        ''' </summary>
        Function GetCodecInfoCount(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <Out()> ByRef pcCodecs As Int32) As Int32
        Function GetCodecFormatCount(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <Out()> ByRef pcFormat As Int32) As Int32
        Function GetCodecFormat(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In]()> ByVal dwFormatIndex As Int32, <Out()> ByRef ppIStreamConfig As IWMStreamConfig) As Int32
        ''' <summary>
        ''' pcchName is an in/out character count, including the terminating null: the caller passes
        ''' the capacity and gets back the length needed.
        ''' </summary>
        Function GetCodecName(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal wszName As String, <[In](), Out()> ByRef pcchName As Int32) As Int32
        Function GetCodecFormatDesc(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In]()> ByVal dwFormatIndex As Int32, <Out()> ByRef ppIStreamConfig As IWMStreamConfig, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal wszDesc As String, <[In](), Out()> ByRef pcchDesc As Int32) As Int32
    End Interface

    ''' <summary>
    ''' This interface extends IWMCodecInfo2 with property access and enumeration settings. The
    ''' first five methods repeat the earlier interfaces' methods for the reason given above.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("7e51f487-4d93-4f98-8ab4-27d0565adc51"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMCodecInfo3

        ''' <summary>
        ''' These first five slots mirror IWMCodecInfo2 exactly. Only the four methods after them
        ''' are new.
        ''' </summary>
        Function GetCodecInfoCount(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <Out()> ByRef pcCodecs As Int32) As Int32
        Function GetCodecFormatCount(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <Out()> ByRef pcFormat As Int32) As Int32
        Function GetCodecFormat(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In]()> ByVal dwFormatIndex As Int32, <Out()> ByRef ppIStreamConfig As IWMStreamConfig) As Int32
        Function GetCodecName(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal wszName As String, <[In](), Out()> ByRef pcchName As Int32) As Int32
        Function GetCodecFormatDesc(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In]()> ByVal dwFormatIndex As Int32, <Out()> ByRef ppIStreamConfig As IWMStreamConfig, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal wszDesc As String, <[In](), Out()> ByRef pcchDesc As Int32) As Int32
        ''' <summary>
        ''' pValue is an unmanaged buffer of pdwSize bytes that the caller allocates. Its contents
        ''' are read according to pType.
        ''' </summary>
        Function GetCodecFormatProp(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In]()> ByVal dwFormatIndex As Int32, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out()> ByVal pValue As IntPtr, <[In](), Out()> ByRef pdwSize As Int32) As Int32
        ''' <summary>
        ''' GetCodecProp uses the same buffer contract as GetCodecFormatProp, but applies to the
        ''' codec as a whole rather than to one format. For example, a DWORD value needs a 4-byte
        ''' buffer, which is read back with Marshal.ReadInt32 once pType reports WMT_TYPE_DWORD.
        ''' </summary>
        Function GetCodecProp(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out()> ByVal pValue As IntPtr, <[In](), Out()> ByRef pdwSize As Int32) As Int32
        ''' <summary>
        ''' Enumeration settings change which formats later GetCodecFormatCount and GetCodecFormat
        ''' calls list for this codec, so they must be set before enumerating. For example,
        ''' _VBRENABLED is passed as WMT_TYPE_BOOL with a 4-byte array and dwSize 4.
        ''' </summary>
        Function SetCodecEnumerationSetting(<MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, ByVal dwCodecIndex As Int32, <MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, ByVal ThisType As WMT_ATTR_DATATYPE, <MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), ByVal dwSize As Int32) As Int32
        ''' <summary>
        ''' pdwSize is in/out: pass the array length, and on return it holds the byte count actually
        ''' used.
        ''' </summary>
        Function GetCodecEnumerationSetting(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidType As Guid, <[In]()> ByVal dwCodecIndex As Int32, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pdwSize As Int32) As Int32

    End Interface

    ''' <summary>
    ''' wStreamNum 0 addresses file-level attributes, and other values address individual streams.
    ''' Lengths in this interface are Int16, so a positive length can be at most 32767 bytes.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BDA-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMHeaderInfo
        ''' <summary>
        ''' pcAttributes gives the upper bound for the indices accepted by GetAttributeByIndex,
        ''' which run from 0 to count-1.
        ''' </summary>
        Function GetAttributeCount(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef pcAttributes As Int16) As Int32
        ''' <summary>
        ''' pwStreamNum is in/out: it selects the stream on entry and reports the attribute's stream
        ''' on return. pcbLength works the same way for the value buffer.
        ''' </summary>
        Function GetAttributeByIndex(<[In]()> ByVal wIndex As Int16, <[In](), Out()> ByRef pwStreamNum As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchNameLen As Int16, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        ''' <summary>
        ''' The usual pattern is two calls: first with pValue Nothing to learn pcbLength, then again
        ''' with an array of that size. pType then tells how to decode the bytes.
        ''' </summary>
        Function GetAttributeByName(<[In](), Out()> ByRef pwStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        ''' <summary>
        ''' pValue must already be encoded for Type. For example, a WMT_TYPE_STRING value is UTF-16
        ''' bytes ending in two zero bytes, and cbLength counts those zero bytes too.
        ''' </summary>
        Function SetAttribute(<[In]()> ByVal wStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <[In]()> ByVal Type As WMT_ATTR_DATATYPE, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal cbLength As Int16) As Int32
        Function GetMarkerCount(<Out()> ByRef pcMarkers As Int16) As Int32
        ''' <summary>
        ''' pcnsMarkerTime is in 100-nanosecond units, so one second equals 10,000,000.
        ''' </summary>
        Function GetMarker(<[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszMarkerName As String, <[In](), Out()> ByRef pcchMarkerNameLen As Int16, <Out()> ByRef pcnsMarkerTime As Long) As Int32
        ''' <summary>
        ''' Marker times use the same 100-nanosecond units, so a marker at 2.5 seconds is
        ''' 25,000,000.
        ''' </summary>
        Function AddMarker(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszMarkerName As String, <[In]()> ByVal cnsMarkerTime As Long) As Int32
        Function RemoveMarker(<[In]()> ByVal wIndex As Int16) As Int32
        Function GetScriptCount(<Out()> ByRef pcScripts As Int16) As Int32
        Function GetScript(<[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszType As String, <[In](), Out()> ByRef pcchTypeLen As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszCommand As String, <[In](), Out()> ByRef pcchCommandLen As Int16, <Out()> ByRef pcnsScriptTime As Long) As Int32
        Function AddScript(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszType As String, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszCommand As String, <[In]()> ByVal cnsScriptTime As Long) As Int32
        Function RemoveScript(<[In]()> ByVal wIndex As Int16) As Int32
    End Interface

    ''' <summary>
    ''' This interface adds codec-information access after the twelve methods it shares with
    ''' IWMHeaderInfo.
    ''' </summary>
    <ComImportAttribute(), _
       Guid("15CF9781-454E-482e-B393-85FAE487A810"), _
       InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMHeaderInfo2
        Function GetAttributeCount(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef pcAttributes As Int16) As Int32
        Function GetAttributeByIndex(<[In]()> ByVal wIndex As Int16, <[In](), Out()> ByRef pwStreamNum As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchNameLen As Int16, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        Function GetAttributeByName(<[In](), Out()> ByRef pwStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        Function SetAttribute(<[In]()> ByVal wStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <[In]()> ByVal Type As WMT_ATTR_DATATYPE, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal cbLength As Int16) As Int32
        Function GetMarkerCount(<Out()> ByRef pcMarkers As Int16) As Int32
        Function GetMarker(<[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszMarkerName As String, <[In](), Out()> ByRef pcchMarkerNameLen As Int16, <Out()> ByRef pcnsMarkerTime As Long) As Int32
        Function AddMarker(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszMarkerName As String, <[In]()> ByVal cnsMarkerTime As Long) As Int32
        Function RemoveMarker(<[In]()> ByVal wIndex As Int16) As Int32
        Function GetScriptCount(<Out()> ByRef pcScripts As Int16) As Int32
        Function GetScript(<[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszType As String, <[In](), Out()> ByRef pcchTypeLen As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszCommand As String, <[In](), Out()> ByRef pcchCommandLen As Int16, <Out()> ByRef pcnsScriptTime As Long) As Int32
        Function AddScript(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszType As String, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszCommand As String, <[In]()> ByVal cnsScriptTime As Long) As Int32
        Function RemoveScript(<[In]()> ByVal wIndex As Int16) As Int32
        ''' <summary>
        ''' GetCodecInfoCount gives the number of codec entries stored in the file's header, which
        ''' GetCodecInfo then reads by index.
        ''' </summary>
        Function GetCodecInfoCount(<Out()> ByRef pcCodecInfos As Int32) As Int32
        ''' <summary>
        ''' The two name lengths and pcbCodecInfo are in/out sizes, so a first call can report how
        ''' much space the strings and the codec data need.
        ''' </summary>
        Function GetCodecInfo(<[In]()> ByVal wIndex As Int32, <[In](), Out()> ByRef pcchName As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchDescription As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String, <Out()> ByRef pCodecType As WMT_CODEC_INFO_TYPE, <[In](), Out()> ByRef pcbCodecInfo As Int16, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pbCodecInfo As Byte()) As Int32
    End Interface

    ''' <summary>
    ''' This interface adds language-aware, Int32-length attribute access after the fourteen
    ''' inherited slots. It suits values such as lyrics or pictures that may exceed the 32767-byte
    ''' limit of the Int16 lengths.
    ''' </summary>
    <ComImportAttribute(), _
       Guid("15CC68E3-27CC-4ecd-B222-3F5D02D80BD5"), _
       InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMHeaderInfo3
        Function GetAttributeCount(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef pcAttributes As Int16) As Int32
        Function GetAttributeByIndex(<[In]()> ByVal wIndex As Int16, <[In](), Out()> ByRef pwStreamNum As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchNameLen As Int16, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        Function GetAttributeByName(<[In](), Out()> ByRef pwStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        Function SetAttribute(<[In]()> ByVal wStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <[In]()> ByVal Type As WMT_ATTR_DATATYPE, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal cbLength As Int16) As Int32
        Function GetMarkerCount(<Out()> ByRef pcMarkers As Int16) As Int32
        Function GetMarker(<[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszMarkerName As String, <[In](), Out()> ByRef pcchMarkerNameLen As Int16, <Out()> ByRef pcnsMarkerTime As Long) As Int32
        Function AddMarker(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszMarkerName As String, <[In]()> ByVal cnsMarkerTime As Long) As Int32
        Function RemoveMarker(<[In]()> ByVal wIndex As Int16) As Int32
        Function GetScriptCount(<Out()> ByRef pcScripts As Int16) As Int32
        Function GetScript(<[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszType As String, <[In](), Out()> ByRef pcchTypeLen As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszCommand As String, <[In](), Out()> ByRef pcchCommandLen As Int16, <Out()> ByRef pcnsScriptTime As Long) As Int32
        Function AddScript(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszType As String, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszCommand As String, <[In]()> ByVal cnsScriptTime As Long) As Int32
        Function RemoveScript(<[In]()> ByVal wIndex As Int16) As Int32
        Function GetCodecInfoCount(<Out()> ByRef pcCodecInfos As Int32) As Int32
        Function GetCodecInfo(<[In]()> ByVal wIndex As Int32, <[In](), Out()> ByRef pcchName As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchDescription As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String, <Out()> ByRef pCodecType As WMT_CODEC_INFO_TYPE, <[In](), Out()> ByRef pcbCodecInfo As Int16, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pbCodecInfo As Byte()) As Int32
        ''' <summary>
        ''' GetAttributeCountEx counts all attributes for the stream, including ones with duplicate
        ''' names or language indices, which the older count may not distinguish.
        ''' </summary>
        Function GetAttributeCountEx(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef pcAttributes As Int16) As Int32
        ''' <summary>
        ''' pwCount is in/out: the capacity of pwIndices goes in, and the number of matching indices
        ''' comes out.
        ''' </summary>
        Function GetAttributeIndices(<[In]()> ByVal wStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In]()> ByRef pwLangIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pwIndices As Int16(), <[In](), Out()> ByRef pwCount As Int16) As Int32
        ''' <summary>
        ''' pdwDataLength is Int32, so a value longer than 32767 bytes can be read here.
        ''' </summary>
        Function GetAttributeByIndexEx(<[In]()> ByVal wStreamNum As Int16, <[In]()> ByVal wIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pwNameLen As Int16, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out()> ByRef pwLangIndex As Int16, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pdwDataLength As Int32) As Int32
        Function ModifyAttribute(<[In]()> ByVal wStreamNum As Int16, <[In]()> ByVal wIndex As Int16, <[In]()> ByVal type As WMT_ATTR_DATATYPE, <[In]()> ByVal wLangIndex As Int16, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal dwLength As Int32) As Int32
        ''' <summary>
        ''' pwIndex returns the new attribute's index, which can then be used by ModifyAttribute or
        ''' DeleteAttribute.
        ''' </summary>
        Function AddAttribute(<[In]()> ByVal wStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pwIndex As Int16, <[In]()> ByVal Type As WMT_ATTR_DATATYPE, <[In]()> ByVal wLangIndex As Int16, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal dwLength As Int32) As Int32
        Function DeleteAttribute(<[In]()> ByVal wStreamNum As Int16, <[In]()> ByVal wIndex As Int16) As Int32
        Function AddCodecInfo(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String, <[In]()> ByVal codecType As WMT_CODEC_INFO_TYPE, <[In]()> ByVal cbCodecInfo As Int16, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pbCodecInfo As Byte()) As Int32
    End Interface

    ''' <summary>
    ''' This interface describes one writer input, as returned by IWMWriter.GetInputProps or
    ''' GetInputFormat. It is changed with SetMediaType and handed back through SetInputProps.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BD5-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMInputMediaProps
        Function GetTypeThis(<Out(), MarshalAs(UnmanagedType.LPStruct)> ByVal pguidType As Guid) As Int32
        ''' <summary>
        ''' GetMediaType follows the two-call size pattern: pass Nothing to get pcbType, then an
        ''' array of that many bytes. The bytes hold a media type laid out like WMMediaType.
        ''' </summary>
        Function GetMediaType(<Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pType As Byte(), <[In](), Out()> ByRef pcbType As Int32) As Int32
        ''' <summary>
        ''' Changes made through SetMediaType reach the writer only after the object is passed back
        ''' to IWMWriter.SetInputProps.
        ''' </summary>
        Function SetMediaType(<[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pType As Byte()) As Int32
        Function GetConnectionName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int16) As Int32
        Function GetGroupName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int16) As Int32
    End Interface

    ''' <summary>
    ''' This interface holds the three methods common to the input and output property interfaces,
    ''' in the same slot order.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BCE-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMMediaProps
        Function GetTypeThis(<Out(), MarshalAs(UnmanagedType.LPStruct)> ByVal pguidType As Guid) As Int32
        Function GetMediaType(<Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pType As Byte(), <[In](), Out()> ByRef pcbType As Int32) As Int32
        Function SetMediaType(<[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pType As Byte()) As Int32
    End Interface

    ''' <summary>
    ''' This interface describes one reader output, as returned by IWMSyncReader.GetOutputProps or
    ''' GetOutputFormat. A chosen format takes effect after SetOutputProps.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BD7-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMOutputMediaProps
        Function GetTypeThis(<Out(), MarshalAs(UnmanagedType.LPStruct)> ByVal pguidType As Guid) As Int32
        ''' <summary>
        ''' GetMediaType uses the same two-call size pattern as the input properties.
        ''' </summary>
        Function GetMediaType(<Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pType As Byte(), <[In](), Out()> ByRef pcbType As Int32) As Int32
        Function SetMediaType(<[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pType As Byte()) As Int32
        Function GetStreamGroupName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int16) As Int32
        Function GetConnectionName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int16) As Int32
    End Interface

    ''' <summary>
    ''' A profile lists the output streams and their settings. A writer uses it after
    ''' IWMWriter.SetProfile.
    ''' </summary>
    <ComImportAttribute(), _
    Guid("96406BDB-2B2B-11d3-B36B-00C04F6108FF"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMProfile
        Function GetVersion(<Out()> ByRef pdwVersion As WMT_VERSION) As Int32
        Function GetName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int32) As Int32
        Function SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String) As Int32
        Function GetDescription(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String, <[In](), Out()> ByRef pcchDescription As Int32) As Int32
        Function SetDescription(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String) As Int32
        ''' <summary>
        ''' Stream indices for GetStream run from 0 to count-1. Stream numbers are a separate
        ''' identifier, used by GetStreamByNumber.
        ''' </summary>
        Function GetStreamCount(<Out()> ByRef pcStreams As Int32) As Int32
        ''' <summary>
        ''' GetStream returns the configuration for this index. Changes to it are applied to the
        ''' profile through ReconfigStream.
        ''' </summary>
        Function GetStream(<[In]()> ByVal dwStreamIndex As Int32, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        ''' <summary>
        ''' wStreamNum is the stream number set with SetStreamNumber, not the position in the stream
        ''' list.
        ''' </summary>
        Function GetStreamByNumber(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function RemoveStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function RemoveStreamByNumber(<[In]()> ByVal wStreamNum As Int16) As Int32
        Function AddStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        ''' <summary>
        ''' ReconfigStream matches the configuration to a profile stream by its stream number, so
        ''' the number must not be changed before this call.
        ''' </summary>
        Function ReconfigStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        ''' <summary>
        ''' For an audio stream, guidStreamType is the audio major type GUID, parsed from
        ''' WMMEDIATYPE_Audio.
        ''' </summary>
        Function CreateNewStream(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidStreamType As Guid, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function GetMutualExclusionCount(<Out()> ByRef pcMe As Int32) As Int32
        Function GetMutualExclusion(<[In]()> ByVal dwMEIndex As Int32, <Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppME As Object) As Int32
        Function RemoveMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pME As Object) As Int32
        Function AddMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pME As Object) As Int32
        Function CreateNewMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByRef ppME As Object) As Int32
    End Interface

    ''' <summary>
    ''' This interface repeats IWMProfile's seventeen slots and adds GetProfileID at the end.
    ''' </summary>
    <ComImportAttribute(), _
      Guid("07E72D33-D94E-4be7-8843-60AE5FF7E5F5"), _
      InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMProfile2
        Function GetVersion(<Out()> ByRef pdwVersion As WMT_VERSION) As Int32
        Function GetName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int32) As Int32
        Function SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String) As Int32
        Function GetDescription(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String, <[In](), Out()> ByRef pcchDescription As Int32) As Int32
        Function SetDescription(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String) As Int32
        Function GetStreamCount(<Out()> ByRef pcStreams As Int32) As Int32
        Function GetStream(<[In]()> ByVal dwStreamIndex As Int32, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function GetStreamByNumber(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function RemoveStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function RemoveStreamByNumber(<[In]()> ByVal wStreamNum As Int16) As Int32
        Function AddStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function ReconfigStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function CreateNewStream(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidStreamType As Guid, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function GetMutualExclusionCount(<Out()> ByRef pcMe As Int32) As Int32
        Function GetMutualExclusion(<[In]()> ByVal dwMEIndex As Int32, <Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppME As Object) As Int32
        Function RemoveMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pME As Object) As Int32
        Function AddMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pME As Object) As Int32
        Function CreateNewMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByRef ppME As Object) As Int32
        Function GetProfileID(<Out(), MarshalAs(UnmanagedType.LPStruct)> ByVal pguidID As Guid) As Int32
    End Interface

    ''' <summary>
    ''' This interface repeats IWMProfile2's eighteen slots, then adds storage format, bandwidth
    ''' sharing, prioritization and packet-count methods.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("00EF96CC-A461-4546-8BCD-C9A28F0E06F5"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMProfile3
        Function GetVersion(<Out()> ByRef pdwVersion As WMT_VERSION) As Int32
        Function GetName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String, <[In](), Out()> ByRef pcchName As Int32) As Int32
        Function SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszName As String) As Int32
        Function GetDescription(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String, <[In](), Out()> ByRef pcchDescription As Int32) As Int32
        Function SetDescription(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszDescription As String) As Int32
        Function GetStreamCount(<Out()> ByRef pcStreams As Int32) As Int32
        Function GetStream(<[In]()> ByVal dwStreamIndex As Int32, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function GetStreamByNumber(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function RemoveStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function RemoveStreamByNumber(<[In]()> ByVal wStreamNum As Int16) As Int32
        Function AddStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function ReconfigStream(<[In]()> ByVal pConfig As IWMStreamConfig) As Int32
        Function CreateNewStream(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidStreamType As Guid, <Out()> ByRef ppConfig As IWMStreamConfig) As Int32
        Function GetMutualExclusionCount(<Out()> ByRef pcMe As Int32) As Int32
        Function GetMutualExclusion(<[In]()> ByVal dwMEIndex As Int32, <Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppME As Object) As Int32
        Function RemoveMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pME As Object) As Int32
        Function AddMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pME As Object) As Int32
        Function CreateNewMutualExclusion(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByRef ppME As Object) As Int32
        Function GetProfileID(<Out(), MarshalAs(UnmanagedType.LPStruct)> ByVal pguidID As Guid) As Int32
        ''' <summary>
        ''' GetStorageFormat and SetStorageFormat use WMT_STORAGE_FORMAT to choose the container
        ''' written for this profile.
        ''' </summary>
        Function GetStorageFormat(<Out()> ByRef pnStorageFormat As WMT_STORAGE_FORMAT) As Int32
        Function SetStorageFormat(<[In]()> ByVal nStorageFormat As WMT_STORAGE_FORMAT) As Int32
        Function GetBandwidthSharingCount(<Out()> ByRef pcBS As Int32) As Int32
        Function GetBandwidthSharing(<[In]()> ByVal wBSIndex As Int32, <Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppBS As Object) As Int32
        Function RemoveBandwidthSharing(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pBS As Object) As Int32
        Function AddBandwidthSharing(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pBS As Object) As Int32
        Function CreateNewBandwidthSharing(<Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppBS As Object) As Int32
        Function GetStreamPrioritization(<Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppSP As Object) As Int32
        Function SetStreamPrioritization(<[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pSP As Object) As Int32
        Function RemoveStreamPrioritization() As Int32
        Function CreateNewStreamPrioritization(<Out(), MarshalAs(UnmanagedType.IUnknown)> ByRef ppSP As Object) As Int32
        ''' <summary>
        ''' msDuration is in milliseconds, unlike the 100-nanosecond times used elsewhere.
        ''' </summary>
        Function GetExpectedPacketCount(<[In]()> ByVal msDuration As Long, <Out()> ByRef pcPackets As Long) As Int32
    End Interface

    ''' <summary>
    ''' The profile manager is created by WMCreateProfileManager. It is the source of IWMProfile
    ''' objects, whether empty, built-in or loaded from saved text.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("d16679f2-6ca0-472d-8d31-2f5d55aee155"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMProfileManager

        ''' <summary>
        ''' dwVersion is one of the WMT_VERSION values, for example WMT_VER_8_0 = &amp;H80000.
        ''' </summary>
        Function CreateEmptyProfile(<[In]()> ByVal dwVersion As WMT_VERSION, <Out()> ByRef ppProfile As IWMProfile) As Int32
        ''' <summary>
        ''' guidProfile can be New Guid(WMProfile_V80_32StereoAudio), one of the constants declared
        ''' below.
        ''' </summary>
        Function LoadProfileByID(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidProfile As Guid, <Out()> ByRef ppProfile As IWMProfile) As Int32
        ''' <summary>
        ''' LoadProfileByData rebuilds a profile from the text that SaveProfile produces.
        ''' </summary>
        Function LoadProfileByData(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszProfile As String, <Out()> ByRef ppProfile As IWMProfile) As Int32
        Function SaveProfile(<[In]()> ByVal pIWMProfile As IWMProfile, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszProfile As String, <[In](), Out()> ByRef pdwLength As Int32) As Int32
        ''' <summary>
        ''' System profile indices run from 0 to pcProfiles-1 for LoadSystemProfile.
        ''' </summary>
        Function GetSystemProfileCount(<Out()> ByRef pcProfiles As Int32) As Int32
        Function LoadSystemProfile(<[In]()> ByVal dwProfileIndex As Int32, <Out()> ByRef ppProfile As IWMProfile) As Int32

    End Interface


    ''' <summary>
    ''' A property vault is a name/value store in which each value is typed by WMT_ATTR_DATATYPE.
    ''' The VBR names declared below are examples of property names.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("72995A79-5090-42a4-9C8C-D9D0B6D34BE5"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMPropertyVault
        Function GetPropertyCount(<[In]()> ByRef pdwCount As Int32) As Int32
        Function GetPropertyByName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszname As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pdwSize As Int32) As Int32
        ''' <summary>
        ''' pValue must contain dwSize bytes encoded for pType. For example, _PASSESUSED as
        ''' WMT_TYPE_DWORD takes 4 bytes from BitConverter.GetBytes.
        ''' </summary>
        Function SetProperty(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <[In]()> ByVal pType As WMT_ATTR_DATATYPE, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal dwSize As Int32) As Int32
        Function GetPropertyByIndex(<[In]()> ByVal dwIndex As Int32, <Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <[In](), Out()> ByRef pdwNameLen As Int32, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pdwSize As Int32) As Int32
        Function CopyPropertiesFrom(<[In]()> ByVal pIWMPropertyVault As IWMPropertyVault) As Int32
        Function Clear() As Int32
    End Interface

    ''' <summary>
    ''' This interface configures one stream of a profile. It is obtained from IWMProfile or
    ''' IWMCodecInfo.GetCodecFormat.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BDC-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMStreamConfig
        Function GetStreamType(<Out(), MarshalAs(UnmanagedType.LPStruct)> ByVal pguidStreamType As Guid) As Int32
        ''' <summary>
        ''' Stream numbers identify a stream in the profile and in the reader methods that take
        ''' wStreamNum.
        ''' </summary>
        Function GetStreamNumber(<Out()> ByRef pwStreamNum As Int16) As Int32
        Function SetStreamNumber(<[In]()> ByVal wStreamNum As Int16) As Int32
        Function GetStreamName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszStreamName As String, <[In](), Out()> ByRef pcchStreamName As Int16) As Int32
        Function SetStreamName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszStreamName As String) As Int32
        Function GetConnectionName(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszInputName As String, <[In](), Out()> ByRef pcchInputName As Int16) As Int32
        Function SetConnectionName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszInputName As String) As Int32
        ''' <summary>
        ''' The bitrate is in bits per second, so 128 kbps is 128000.
        ''' </summary>
        Function GetBitrate(<Out()> ByRef pdwBitrate As Int32) As Int32
        Function SetBitrate(<[In]()> ByVal dwBitrate As Int32) As Int32
        ''' <summary>
        ''' The buffer window is in milliseconds, so 3000 means three seconds.
        ''' </summary>
        Function GetBufferWindow(<Out()> ByRef pmsBufferWindow As Int32) As Int32
        Function SetBufferWindow(<[In]()> ByVal msBufferWindow As Int32) As Int32
    End Interface

    ''' <summary>
    ''' The sync reader pulls samples on the caller's thread. The caller opens a file or stream,
    ''' optionally picks outputs, formats and ranges, then loops over GetNextSample until the reader
    ''' reports no more samples, and finally calls Close.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("9397F121-7705-4dc9-B049-98B698188414"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMSyncReader
        ''' <summary>
        ''' Open takes the path of a media file to read. OpenStream is the alternative for reading
        ''' from an IStream.
        ''' </summary>
        Function Open(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszFilename As String) As Int32
        Function Close() As Int32
        ''' <summary>
        ''' Both times are in 100-nanosecond units. For example, starting at 10 seconds means
        ''' cnsStartTime = 100,000,000.
        ''' </summary>
        Function SetRange(<[In]()> ByVal cnsStartTime As Long, <[In]()> ByVal cnsDuration As Long) As Int32
        Function SetRangeByFrame(<[In]()> ByVal wStreamNum As Int16, <[In]()> ByVal qwFrameNumber As Long, <[In]()> ByVal cFramesToRead As Long) As Int32
        ''' <summary>
        ''' Passing 0 for wStreamNum reads from any selected stream. pwStreamNum and pdwOutputNum
        ''' then report where the sample came from, and pcnsSampleTime and pcnsDuration are in
        ''' 100-nanosecond units.
        ''' </summary>
        Function GetNextSample(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef ppSample As INSSBuffer, <Out()> ByRef pcnsSampleTime As Long, <Out()> ByRef pcnsDuration As Long, <Out()> ByRef pdwFlags As Int32, <Out()> ByRef pdwOutputNum As Int32, <Out()> ByRef pwStreamNum As Int16) As Int32
        ''' <summary>
        ''' As declared, each ByRef argument addresses a single value, which matches a cStreamCount
        ''' of 1: one stream number and one selection.
        ''' </summary>
        Function SetStreamsSelected(<[In]()> ByVal cStreamCount As Int16, <[In]()> ByRef pwStreamNumbers As Int16, <[In]()> ByRef pSelections As WMT_STREAM_SELECTION) As Int32
        Function GetStreamSelected(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef pSelection As WMT_STREAM_SELECTION) As Int32
        ''' <summary>
        ''' fCompressed False makes GetNextSample deliver decoded samples in the output's format.
        ''' True delivers the stream's stored compressed data.
        ''' </summary>
        Function SetReadStreamSamples(<[In]()> ByVal wStreamNum As Int16, <[In](), MarshalAs(UnmanagedType.Bool)> ByVal fCompressed As Boolean) As Int32
        Function GetReadStreamSamples(<[In]()> ByVal wStreamNum As Int16, <Out(), MarshalAs(UnmanagedType.Bool)> ByRef pfCompressed As Boolean) As Int32
        Function GetOutputSetting(<[In]()> ByVal dwOutputnum As Int32, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <Out()> ByRef pType As WMT_ATTR_DATATYPE, <Out(), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In](), Out()> ByRef pcbLength As Int16) As Int32
        Function SetOutputSetting(<[In]()> ByVal dwOutputNum As Int32, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String, <[In]()> ByVal Type As WMT_ATTR_DATATYPE, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal pValue As Byte(), <[In]()> ByVal cbLength As Int16) As Int32
        Function GetOutputCount(<Out()> ByRef pcOutputs As Int32) As Int32
        Function GetOutputProps(<[In]()> ByVal dwOutputNum As Int32, <Out()> ByRef ppOutput As IWMOutputMediaProps) As Int32
        Function SetOutputProps(<[In]()> ByVal dwOutputNum As Int32, <[In]()> ByVal pOutput As IWMOutputMediaProps) As Int32
        ''' <summary>
        ''' Output format indices run from 0 to pcFormats-1. A format returned by GetOutputFormat is
        ''' applied with SetOutputProps.
        ''' </summary>
        Function GetOutputFormatCount(<[In]()> ByVal dwOutputNum As Int32, <Out()> ByRef pcFormats As Int32) As Int32
        ''' <summary>
        ''' ppProps can be inspected with GetMediaType, for example to find a WMMEDIASUBTYPE_PCM
        ''' format, before being passed to SetOutputProps.
        ''' </summary>
        Function GetOutputFormat(<[In]()> ByVal dwOutputNum As Int32, <[In]()> ByVal dwFormatNum As Int32, <Out()> ByRef ppProps As IWMOutputMediaProps) As Int32
        Function GetOutputNumberForStreams(<[In]()> ByVal wStreamNum As Int16, <Out()> ByRef pdwOutputNum As Int32) As Int32
        Function GetStreamNumberForOutput(<[In]()> ByVal dwOutputNum As Int32, <Out()> ByRef pdwStreamNum As Int16) As Int32
        ''' <summary>
        ''' pcbMax is the largest sample the output can produce, so it is a suitable size for a
        ''' reusable copy buffer.
        ''' </summary>
        Function GetMaxOutputSampleSize(<[In]()> ByVal dwOutput As Int32, <Out()> ByRef pcbMax As Int32) As Int32
        Function GetMaxStreamSampleSize(<[In]()> ByVal wStream As Int16, <Out()> ByRef pcbMax As Int32) As Int32
        ''' <summary>
        ''' pStream is the standard ComTypes.IStream, so any object that implements it can serve as
        ''' the source instead of a file.
        ''' </summary>
        Function OpenStream(<[In]()> ByVal pStream As System.Runtime.InteropServices.ComTypes.IStream) As Int32
    End Interface

    ''' <summary>
    ''' The writer works in a fixed order: SetProfile or SetProfileByID, SetOutputFilename,
    ''' optionally adjust inputs, then BeginWriting. Samples are written with AllocateSample, filled
    ''' and passed to WriteSample, and EndWriting finishes the file.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BD4-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMWriter
        ''' <summary>
        ''' SetProfileByID takes the same profile GUIDs as IWMProfileManager.LoadProfileByID.
        ''' </summary>
        Function SetProfileByID(<[In](), MarshalAs(UnmanagedType.LPStruct)> ByVal guidProfile As Guid) As Int32
        Function SetProfile(<[In]()> ByVal pProfile As IWMProfile) As Int32
        ''' <summary>
        ''' SetOutputFilename takes the path of the file the writer creates.
        ''' </summary>
        Function SetOutputFilename(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pwszFilename As String) As Int32
        Function GetInputCount(<Out()> ByRef pcInputs As Int32) As Int32
        ''' <summary>
        ''' Input numbers run from 0 to GetInputCount-1. The inputs come from the profile, so a
        ''' profile must be set first.
        ''' </summary>
        Function GetInputProps(<[In]()> ByVal dwInputNum As Int32, <Out()> ByRef ppInput As IWMInputMediaProps) As Int32
        Function SetInputProps(<[In]()> ByVal dwInputNum As Int32, <[In]()> ByVal pInput As IWMInputMediaProps) As Int32
        Function GetInputFormatCount(<[In]()> ByVal dwInputNumber As Int32, <Out()> ByRef pcFormats As Int32) As Int32
        Function GetInputFormat(<[In]()> ByVal dwInputNumber As Int32, <[In]()> ByVal dwFormatNumber As Int32, <Out()> ByRef pProps As IWMInputMediaProps) As Int32
        ''' <summary>
        ''' After BeginWriting, input and profile settings are fixed and WriteSample may be called.
        ''' </summary>
        Function BeginWriting() As Int32
        Function EndWriting() As Int32
        ''' <summary>
        ''' The buffer returned has capacity dwSampleSize. Fill it through GetBuffer and then call
        ''' SetLength with the bytes actually written.
        ''' </summary>
        Function AllocateSample(<[In]()> ByVal dwSampleSize As Int32, <Out()> ByRef ppSample As INSSBuffer) As Int32
        ''' <summary>
        ''' cnsSampleTime is in 100-nanosecond units. For PCM at 44100 Hz, a sample starting after
        ''' 44100 frames has time 10,000,000.
        ''' </summary>
        Function WriteSample(<[In]()> ByVal dwInputNum As Int32, <[In]()> ByVal cnsSampleTime As Long, <[In]()> ByVal dwFlags As Int32, <[In]()> ByVal pSample As INSSBuffer) As Int32
        Function Flush() As Int32

    End Interface

    ''' <summary>
    ''' A writer sink receives the header and data units the writer produces. Sinks are attached
    ''' through IWMWriterAdvanced.AddSink.
    ''' </summary>
    <ComImportAttribute(), _
       Guid("96406BE4-2B2B-11d3-B36B-00C04F6108FF"), _
       InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMWriterSink
        Function OnHeader(<[In]()> ByVal pHeader As INSSBuffer) As Int32
        Function IsRealTime(<Out(), MarshalAs(UnmanagedType.Bool)> ByRef pfRealTime As Boolean) As Int32
        Function AllocateDataUnit(<[In]()> ByVal cbDataUnit As Int32, <Out()> ByRef ppDataUnit As INSSBuffer) As Int32
        Function OnDataUnit(<[In]()> ByVal pDataUnit As INSSBuffer) As Int32
        Function OnEndWriting() As Int32
    End Interface

    ''' <summary>
    ''' This interface is reached from the writer by casting it, which performs QueryInterface. It
    ''' manages sinks and writes samples addressed by stream number rather than by input number.
    ''' </summary>
    <ComImportAttribute(), _
        Guid("96406BE3-2B2B-11d3-B36B-00C04F6108FF"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComVisibleAttribute(True)> _
    Public Interface IWMWriterAdvanced
        Function GetSinkCount(<Out()> ByRef pcSinks As Int32) As Int32
        Function GetSink(<[In]()> ByVal dwSinkNum As Int32, <Out()> ByRef ppSink As IWMWriterSink) As Int32
        Function AddSink(<[In]()> ByVal pSink As IWMWriterSink) As Int32
        Function RemoveSink(<[In]()> ByVal pSink As IWMWriterSink) As Int32
        ''' <summary>
        ''' msSampleSendTime is in milliseconds, while cnsSampleTime and cnsSampleDuration are in
        ''' 100-nanosecond units.
        ''' </summary>
        Function WriteSample(<[In]()> ByVal wStreamNum As Int16, <[In]()> ByVal cnsSampleTime As Long, <[In]()> ByVal msSampleSendTime As Int32, <[In]()> ByVal cnsSampleDuration As Long, <[In]()> ByVal dwFlags As Int32, <[In]()> ByVal pSample As INSSBuffer) As Int32
        ''' <summary>
        ''' Marking the source as live tells the writer that samples arrive in real time.
        ''' </summary>
        Function SetLiveSource(<[In](), MarshalAs(UnmanagedType.Bool)> ByVal fIsLiveSource As Boolean) As Int32
        Function IsRealTime(<Out(), MarshalAs(UnmanagedType.Bool)> ByRef pfRealTime As Boolean) As Int32
        Function GetWriteTime(<Out()> ByRef pcnsCurrentTime As Long) As Int32
        ''' <summary>
        ''' pStats is a class, so it is marshalled as a pointer. The Out attribute copies the native
        ''' values back into the instance, so a non-Nothing WM_WRITER_STATISTICS must be passed.
        ''' </summary>
        Function GetStatistics(<[In]()> ByVal wStreamNum As Int16, <Out()> ByVal pStats As WM_WRITER_STATISTICS) As Int32
        Function SetSyncTolerance(<[In]()> ByVal msWindow As Int32) As Int32
        Function GetSyncTolerance(<Out()> ByRef pmsWindow As Int32) As Int32
    End Interface

    ''' <summary>
    ''' Sequential layout mirrors the native statistics structure, 4 × 8 + 6 × 4 = 56 bytes, which
    ''' GetStatistics fills in.
    ''' </summary>
    <Runtime.InteropServices.ComVisibleAttribute(True)> _
    <StructLayout(LayoutKind.Sequential)> _
    Public Class WM_WRITER_STATISTICS
        ''' <summary>
        ''' The 64-bit Long fields hold the native QWORD counters.
        ''' </summary>
        Public qwSampleCount As Long
        Public qwByteCount As Long
        Public qwDroppedSampleCount As Long
        Public qwDroppedByteCount As Long
        ''' <summary>
        ''' The bitrate fields are in bits per second, and the sample-rate fields are Int32 DWORDs.
        ''' </summary>
        Public dwCurrentBitrate As Int32
        Public dwAverageBitrate As Int32
        Public dwExpectedBitrate As Int32
        Public dwCurrentSampleRate As Int32
        Public dwAverageSampleRate As Int32
        Public dwExpectedSampleRate As Int32
    End Class

    ' Codec Profiles for use with profile manager
    Public Const WMProfile_V80_32StereoAudio As String = "60907F9F-B352-47e5-B210-0EF1F47E9F9D"

    ' WM Media Attributes, specific data about the Windows Media file and its codec and format
    Public Const attr_WMDuration As String = "Duration"
    ''' <summary>
    ''' These are the exact names the header-info methods expect. Matching is by string, so spelling
    ''' and case must be kept.
    ''' </summary>
    Public Const attr_WMBitrate As String = "Bitrate"
    ''' <summary>
    ''' Seekable, like the flags after it, is read as WMT_TYPE_BOOL, a 4-byte value in which nonzero
    ''' means true.
    ''' </summary>
    Public Const attr_WMSeekable As String = "Seekable"
    Public Const attr_WMStridable As String = "Stridable"
    Public Const attr_WMBroadcast As String = "Broadcast"
    ''' <summary>
    ''' Is_Protected reports whether the content is protected, which affects the rights needed when
    ''' opening it with WMCreateSyncReader.
    ''' </summary>
    Public Const attr_WMProtected As String = "Is_Protected"
    Public Const attr_WMTrusted As String = "Is_Trusted"
    Public Const attr_WMSigName As String = "Signature_Name"
    Public Const attr_WMHasAudio As String = "HasAudio"
    Public Const attr_WMHasImage As String = "HasImage"
    Public Const attr_WMHasScript As String = "HasScript"
    Public Const attr_WMHasVideo As String = "HasVideo"
    Public Const attr_WMCurBitrate As String = "CurrentBitrate"
    Public Const attr_WMOptBitrate As String = "OptimalBitrate"
    Public Const attr_WMSkipBackw As String = "Can_Skip_Backward"
    Public Const attr_WMSkipForw As String = "Can_Skip_Forward"
    Public Const attr_WMNumFrames As String = "NumberOfFrames"
    Public Const attr_WMFileSize As String = "FileSize"


    ' WM Content Description Attributes
    Public Const attr_WMTitle As String = "Title"
    ''' <summary>
    ''' These content-description names are string attributes, so their values are read and written
    ''' as UTF-16 with a terminating null.
    ''' </summary>
    Public Const attr_WMAuthor As String = "Author"
    Public Const attr_WMDescript As String = "Description"
    Public Const attr_WMRating As String = "Rating"
    Public Const attr_WMCopyright As String = "Copyright"

    ' WM Extended Description Attributes
    Public Const attr_WMAlbumTitle As String = "WM/AlbumTitle"
    ''' <summary>
    ''' The "WM/" names are extended attributes, looked up the same way through GetAttributeByName
    ''' or the IWMHeaderInfo3 methods.
    ''' </summary>
    Public Const attr_WMAlbumArtist As String = "WM/AlbumArtist"
    ''' <summary>
    ''' WM/Track is zero-based, whereas WM/TrackNumber, a few lines below, is one-based.
    ''' </summary>
    Public Const attr_WMTrack As String = "WM/Track"
    Public Const attr_WMGenre As String = "WM/Genre"
    Public Const attr_WMYear As String = "WM/Year"
    Public Const attr_WMGenreID As String = "WM/GenreID"
    Public Const attr_WMMCDI As String = "WM/MCDI"
    Public Const attr_WMComposer As String = "WM/Composer"
    Public Const attr_WMLyrics As String = "WM/Lyrics"
    ''' <summary>
    ''' WM/TrackNumber is one-based, so the first track is 1.
    ''' </summary>
    Public Const attr_WMTrackNumber As String = "WM/TrackNumber"
    ''' <summary>
    ''' IsVBR is read as a BOOL, a 4-byte value.
    ''' </summary>
    Public Const attr_WMIsVBR As String = "IsVBR"

    ' WMFormat VBR attributes
    Public Const g_wszVBREnabled As String = "_VBRENABLED"
    ''' <summary>
    ''' These names are passed to SetCodecEnumerationSetting, GetCodecFormatProp or a property
    ''' vault. _VBRQUALITY is a DWORD quality level that applies when VBR is enabled.
    ''' </summary>
    Public Const g_wszVBRQuality As String = "_VBRQUALITY"
    ''' <summary>
    ''' _RMAX and _BMAX, on the next line, give the peak bitrate and peak buffer window limits for
    ''' constrained VBR.
    ''' </summary>
    Public Const g_wszVBRBitrateMax As String = "_RMAX"
    Public Const g_wszVBRBufferWindowMax As String = "_BMAX"
    ''' <summary>
    ''' _PASSESUSED is a DWORD giving the number of encoding passes, for example 1 or 2.
    ''' </summary>
    Public Const g_wszNumPasses As String = "_PASSESUSED"


End Module

End Namespace
