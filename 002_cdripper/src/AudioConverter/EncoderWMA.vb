' Encodes 16-bit PCM into a Windows Media file through the Windows Media Format writer, behind the
' AudioEncoder interface. The constructor gets the profile manager and its codec-information
' interface, which both the listing properties and Init use. Init builds a one-stream profile,
' either by searching codec formats for the requested bitrate or from the selected codec and
' format indexes. It then creates the writer, picks a matching PCM input format, adds tags and
' starts writing. Encode converts float samples and writes them with a running timestamp, and
' Close ends the file and resets per-file state; because Init calls Close first, one instance can
' encode several files in turn.
Namespace AudioConverter
''' <summary>
''' Implements a Windows Media Audio V2 encoder
''' </summary>
Partial Public Class EncoderWMA
    Implements AudioEncoder

#Region "Member variables"
    Private m_clsProfileManager As WinAPI_WMF.IWMProfileManager 'Profile manager interface
    Private m_clsCodecInfo3 As WinAPI_WMF.IWMCodecInfo3 'Codec information interface
    Private m_clsWriter As WinAPI_WMF.IWMWriter 'Main Windows Media Format writer interface
    Private m_clsStreamConfig As WinAPI_WMF.IWMStreamConfig 'Stream configuration interface
    Private m_clsProfile As WinAPI_WMF.IWMProfile 'Profile interface for media encoding
    ''' <summary>
    ''' -1 means nothing is selected; Init in ByIndex mode refuses to run until SelectFormat or
    ''' ConfigString has set both indexes.
    ''' </summary>
    Private m_intSelectedCodec As Integer = -1 'Selected codec (index)
    Private m_intSelectedFormat As Integer = -1 'Selected format (index)
    ''' <summary>
    ''' Target in bits per second for the ByBitrate search in Init.
    ''' </summary>
    Private m_intBitrate As Integer = 128000 'Selected bitrate (if bitrate profile is used)
    Private m_udeEncMode As WMAEncoderProfile = WMAEncoderProfile.ByBitrate 'Encoder profile used
    Private m_blnVBR As Boolean = False 'Variable Bitrate enabled/disabled
    ''' <summary>
    ''' Presentation time of the next sample in 100-nanosecond units; Encode advances it and Close
    ''' resets it to 0.
    ''' </summary>
    Private m_lngTime As Long
    ''' <summary>
    ''' PCM input format of the current file; its nAvgBytesPerSec turns sample counts into time in
    ''' Encode.
    ''' </summary>
    Private m_wfxInput As WinAPI_WinMM.WaveFormatEx
#End Region

    ''' <summary>
    ''' Creates a new instance of this encoder
    ''' </summary>
    Public Sub New()
        Dim n As Integer

        'Create profile manager
        n = WinAPI_WMF.WMCreateProfileManager(m_clsProfileManager)
        ' When the profile manager can't be created, both interfaces stay Nothing; codec counts
        ' then read 0 and Init returns False.
        If n <> 0 Or m_clsProfileManager Is Nothing Then
            'Error creating profile manager
        Else
            ' The profile manager object also exposes the codec-information interface, so this
            ' cast reuses it instead of creating a second object.
            m_clsCodecInfo3 = CType(m_clsProfileManager, WinAPI_WMF.IWMCodecInfo3)
        End If
    End Sub

    ''' <summary>
    ''' Get or set whether Variable Bitrate encoding is enabled
    ''' </summary>
    Public Property VBR() As Boolean
        Get
            Return m_blnVBR
        End Get
        Set(ByVal value As Boolean)
            Dim n As Integer
            Dim guidType As New Guid(WinAPI_WMF.WMMEDIATYPE_Audio)

            m_blnVBR = value

            ' The flag is pushed into every codec's enumeration settings, with one pass, so that
            ' formats listed or fetched afterwards come from the list for that mode. Without the
            ' codec interface, only the flag is stored.
            If Not m_clsCodecInfo3 Is Nothing Then
                'Enumerate codecs
                m_clsCodecInfo3.GetCodecInfoCount(guidType, n)

                For k As Integer = 0 To n - 1
                    SetCodecVBRSettings(m_clsCodecInfo3, guidType, k, m_blnVBR, 1)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set encoding mode
    ''' </summary>
    Public Property Mode() As WMAEncoderProfile
        Get
            Return m_udeEncMode
        End Get
        Set(ByVal value As WMAEncoderProfile)
            m_udeEncMode = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set bitrate (if encoding mode is Bitrate)
    ''' </summary>
    Public Property Bitrate() As Integer
        Get
            Return m_intBitrate
        End Get
        Set(ByVal value As Integer)
            m_intBitrate = value
        End Set
    End Property

#Region "WMA routines"
    ''' <summary>
    ''' Creates a new media stream
    ''' </summary>
    Private Function CreateAudioStream(ByRef ppStreamConfig As WinAPI_WMF.IWMStreamConfig, ByVal pCodecInfo3 As WinAPI_WMF.IWMCodecInfo3, ByVal pProfile As WinAPI_WMF.IWMProfile, ByVal dwBufferWindow As Integer, ByVal dwCodecIndex As Integer, ByVal dwFormatIndex As Integer, ByVal fIsVBR As Boolean, ByVal dwNumberOfPasses As Integer) As Integer
        'Initialize variables
        Dim pStream As WinAPI_WMF.IWMStreamConfig = Nothing
        Dim pStreamConfig As WinAPI_WMF.IWMStreamConfig = Nothing
        Dim dwAvgBitrate As Integer
        Dim pVault As WinAPI_WMF.IWMPropertyVault = Nothing
        Dim ex1, ex2, ex3 As Exception
        Dim mt As New WinAPI_WMF.WMMediaType
        Dim pMediaProps As WinAPI_WMF.IWMMediaProps = Nothing

        ' Builds a new audio stream on the profile, not yet added to it, and copies into it the
        ' bitrate and full media type of the chosen codec format. Returns 0 on success and 1 on
        ' any failure, and hands the stream back through ppStreamConfig only on success. The
        ' caller still sets the stream number and adds the stream.
        pProfile.CreateNewStream(New Guid(WinAPI_WMF.WMMEDIATYPE_Audio), pStream)
        ' The VBR enumeration settings are applied before the format is fetched, so dwFormatIndex
        ' is read from the list for that mode.
        If Me.CreateMediatypeForFormatVBR(mt, pCodecInfo3, pStreamConfig, New Guid(WinAPI_WMF.WMMEDIATYPE_Audio), dwCodecIndex, dwFormatIndex, fIsVBR, dwNumberOfPasses) <> 0 Then
            Return 1
        Else
            'Set media props
            Try
                ' The new stream takes the bitrate advertised by the chosen format; Init always
                ' passes 0 as the buffer window.
                pStreamConfig.GetBitrate(dwAvgBitrate)
                pStream.SetBitrate(dwAvgBitrate)
                pStream.SetBufferWindow(dwBufferWindow)
            Catch ex1
                Return 1
            End Try

            'Set vbr
            pMediaProps = TryCast(pStream, WinAPI_WMF.IWMMediaProps)
            If pMediaProps Is Nothing Then
                Return 1
            Else
                ' SetMediaType takes bytes: the chosen format's whole media type, its format block
                ' included, stays pinned from the call that fills it until it is set, so its
                ' pbFormat still points into it.
                Dim intLen As Integer
                ' First call gets only the byte size; the second fills the array allocated for it.
                CType(pStreamConfig, WinAPI_WMF.IWMMediaProps).GetMediaType(Nothing, intLen)
                Dim ar(0 To intLen - 1) As Byte
                Dim intHandle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(ar, Runtime.InteropServices.GCHandleType.Pinned)
                CType(pStreamConfig, WinAPI_WMF.IWMMediaProps).GetMediaType(ar, intLen)

                Try
                    pMediaProps.SetMediaType(ar)
                Catch ex2
                    Return 1
                Finally
                    intHandle.Free()
                End Try

                pVault = TryCast(pStream, WinAPI_WMF.IWMPropertyVault)
                If pVault Is Nothing Then
                    Return 1
                Else
                    Try
                        ' BOOL is sent as 4 little-endian bytes; CInt(True) is -1, so Math.Abs
                        ' gives 1, and False gives 0.
                        pVault.SetProperty(WinAPI_WMF.g_wszVBREnabled, WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_BOOL, New Byte() {Math.Abs(CInt(fIsVBR)), 0, 0, 0}, 4)
                    Catch ex3
                        Return 1
                    End Try

                    ppStreamConfig = pStream
                    Return 0
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Set VBR settings
    ''' </summary>
    Private Function CreateMediatypeForFormatVBR(ByRef ppmtDestination As WinAPI_WMF.WMMediaType, ByVal pCodecInfo3 As WinAPI_WMF.IWMCodecInfo3, ByRef ppFormatConfig As WinAPI_WMF.IWMStreamConfig, ByVal guidCodecType As Guid, ByVal dwCodecIndex As Integer, ByVal dwFormatIndex As Integer, ByVal fIsVBR As Boolean, ByVal dwVBRPasses As Integer) As Integer
        ' Returns 1 if either step fails, otherwise 0; the format config comes back through
        ' ppFormatConfig.
        If Me.SetCodecVBRSettings(pCodecInfo3, guidCodecType, dwCodecIndex, fIsVBR, dwVBRPasses) <> 0 Then
            Return 1
        Else
            If Me.CreateMediatypeForFormat(ppmtDestination, pCodecInfo3, ppFormatConfig, guidCodecType, dwCodecIndex, dwFormatIndex) <> 0 Then
                Return 1
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Create a media type for specified format properties
    ''' </summary>
    Private Function CreateMediatypeForFormat(ByRef ppmtDestination As WinAPI_WMF.WMMediaType, ByVal pCodecInfo3 As WinAPI_WMF.IWMCodecInfo3, ByRef ppFormatConfig As WinAPI_WMF.IWMStreamConfig, ByVal guidCodecType As Guid, ByVal dwCodecIndex As Integer, ByVal dwFormatIndex As Integer) As Integer
        Dim pFormatConfig As WinAPI_WMF.IWMStreamConfig = Nothing
        Dim pMediaProps As WinAPI_WMF.IWMMediaProps = Nothing
        Dim dwMediaTypeSize As Integer

        ' Fetches the codec format's stream config, then reads its media type in two calls: size
        ' first, then bytes.
        pCodecInfo3.GetCodecFormat(guidCodecType, dwCodecIndex, dwFormatIndex, pFormatConfig)
        pMediaProps = CType(pFormatConfig, WinAPI_WMF.IWMMediaProps)
        pMediaProps.GetMediaType(Nothing, dwMediaTypeSize)
        Dim pbMediaType(0 To dwMediaTypeSize - 1) As Byte
        pMediaProps.GetMediaType(pbMediaType, dwMediaTypeSize)

        ppmtDestination = New WinAPI_WMF.WMMediaType()
        Dim intHandle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(pbMediaType, Runtime.InteropServices.GCHandleType.Pinned)
        ' Copies the leading bytes into the WMMediaType structure; the array is pinned only for
        ' this copy.
        System.Runtime.InteropServices.Marshal.PtrToStructure(intHandle.AddrOfPinnedObject(), ppmtDestination)
        intHandle.Free()

        ppFormatConfig = pFormatConfig

        Return 0
    End Function
    ''' <summary>
    ''' Sets the VBR enumeration settings of a codec
    ''' </summary>
    Private Function SetCodecVBRSettings(ByVal pCodecInfo3 As WinAPI_WMF.IWMCodecInfo3, ByVal guidCodecType As Guid, ByVal dwCodecIndex As Integer, ByVal fIsVBR As Boolean, ByVal dwVBRPasses As Integer) As Integer
        Dim pbPass(0 To 3) As Byte
        Dim ex1, ex2 As Exception

        Try
            ' Only the first of the 4 bytes is set, giving a little-endian BOOL of 1 or 0.
            pbPass(0) = Math.Abs(CInt(fIsVBR))
            pCodecInfo3.SetCodecEnumerationSetting(guidCodecType, dwCodecIndex, WinAPI_WMF.g_wszVBREnabled, WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_BOOL, pbPass, 4)
        Catch ex1
            ' A codec that rejects the VBR setting is still usable when VBR is off, so only a
            ' failed request to turn VBR on reports 1.
            If fIsVBR = False Then
                Return 0
            Else
                Return 1
            End If
        End Try
        ' With VBR on, the pass count goes in as a little-endian DWORD built from the same buffer,
        ' and a count above 255 throws on the Byte conversion and reports 1. With VBR off,
        ' execution runs to the end of the function, which returns Integer's default 0.
        If fIsVBR = True Then
            Try
                pbPass(0) = dwVBRPasses
                pCodecInfo3.SetCodecEnumerationSetting(guidCodecType, dwCodecIndex, WinAPI_WMF.g_wszNumPasses, WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_DWORD, pbPass, 4)
            Catch ex2
                Return 1
            End Try
            Return 0
        End If

    End Function

#End Region

    ''' <summary>
    ''' Select codec and format to use
    ''' </summary>
    Public Function SelectFormat(ByVal codec As Integer, ByVal codec_format As Integer) As Boolean
        'Check parameters passed
        If codec < 0 Or codec >= Me.CodecCount Then
            Return False
        End If
        ' Counts are queried live, so they follow the current VBR enumeration setting. Example:
        ' with 3 codecs, and codec 1 having 4 formats, (1, 3) is accepted, while (1, 4) or (3, 0)
        ' return False and leave the selection unchanged.
        If Me.CodecFormatCount(codec) = 0 Then
            Return False
        End If
        If codec_format < 0 Or codec_format >= Me.CodecFormatCount(codec) Then
            Return False
        End If

        ' Both indexes are stored together, and only after every check has passed.
        m_intSelectedCodec = codec
        m_intSelectedFormat = codec_format

        Return True
    End Function

    ''' <summary>
    ''' Default parameterized property
    ''' Get Codec name
    ''' </summary>
    Default Public ReadOnly Property CodecName(ByVal index As Integer) As String
        Get
            ' The index goes straight to the codec interface without a range check.
            Return GetCodecName(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of available codecs
    ''' </summary>
    Public ReadOnly Property CodecCount() As Integer
        Get
            Return GetCodecsCount()
        End Get
    End Property

    ''' <summary>
    ''' Get number of formats for selected codec
    ''' </summary>
    Public ReadOnly Property CodecFormatCount(ByVal codec As Integer) As Integer
        Get
            Return GetCodecFormatCount(codec)
        End Get
    End Property

    ''' <summary>
    ''' Get the name of the specified codec format
    ''' </summary>
    Public ReadOnly Property CodecFormatName(ByVal codec As Integer, ByVal format As Integer) As String
        Get
            Return GetCodecFormatName(codec, format)
        End Get
    End Property

    ''' <summary>
    ''' Stays -1 until a format is selected by SelectFormat or ConfigString.
    ''' </summary>
    Public ReadOnly Property SelectedCodec() As Integer
        Get
            Return m_intSelectedCodec
        End Get
    End Property

    Public ReadOnly Property SelectedFormat() As Integer
        Get
            Return m_intSelectedFormat
        End Get
    End Property

    Public Function Init(ByVal intSamplerate As Integer, ByVal intChannels As Short, ByVal strFile As String, ByVal lstTags As System.Collections.Generic.List(Of TagItem)) As Boolean Implements AudioEncoder.Init
        Dim pbData() As Byte
        Dim intLen As Integer
        Dim ppInputProps As WinAPI_WMF.IWMInputMediaProps = Nothing
        Dim pMediaProps As WinAPI_WMF.IWMMediaProps = Nothing
        Dim intBitrate, intCurValue, intCurStreamConfig, intNumInputs, i, j As Integer
        Dim mt As New WinAPI_WMF.WMMediaType
        Dim guidType As New Guid(WinAPI_WMF.WMMEDIATYPE_Audio)
        Dim wfx As New WinAPI_WinMM.WaveFormatEx, bSuccess As Boolean, bVBR As Boolean

        ' Finishes any file still open from an earlier Init before anything else; the False that
        ' Close returns when nothing was open is ignored.
        Me.Close()

        'Check samperate, and channels
        If intSamplerate < 2 Then Return False
        ' Only mono or stereo input is accepted; the sample-rate check only rejects values below
        ' 2.
        If intChannels < 1 Or intChannels > 2 Then Return False
        If strFile = "" Then Return False
        If m_clsProfileManager Is Nothing Then Return False
        ' Version 9 profile; exactly one stream, numbered 1, is added to it below.
        m_clsProfileManager.CreateEmptyProfile(WinAPI_WMF.WMT_VERSION.WMT_VER_9_0, m_clsProfile)

        'Add a stream to the profile based on selected configuration
        If m_udeEncMode = WMAEncoderProfile.ByBitrate Then
            ' VBR is switched off for the search so that every codec lists its constant-bitrate
            ' formats; the caller's setting is restored once the search ends.
            bVBR = Me.VBR
            Me.VBR = False
            ' Codecs are tried in order, and the search stops at the first codec that yields a
            ' stream.
            For i = 0 To GetCodecsCount() - 1
                ' Because intCurValue starts at 100000, only a format less than 100000 bps above
                ' the target can become the fallback; intCurStreamConfig -1 means none has been
                ' found yet for this codec.
                intCurValue = 100000
                intCurStreamConfig = -1
                For j = 0 To GetCodecFormatCount(i) - 1
                    m_clsCodecInfo3.GetCodecFormat(guidType, i, j, m_clsStreamConfig)
                    pMediaProps = CType(m_clsStreamConfig, WinAPI_WMF.IWMMediaProps)
                    pMediaProps.GetMediaType(Nothing, intLen)
                    ReDim pbData(intLen - 1)
                    pMediaProps.GetMediaType(pbData, intLen)

                    ' Pinned just long enough to copy the header into mt for the type checks.
                    Dim intFormatHandle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(pbData, Runtime.InteropServices.GCHandleType.Pinned)
                    System.Runtime.InteropServices.Marshal.PtrToStructure(intFormatHandle.AddrOfPinnedObject(), mt)
                    intFormatHandle.Free()

                    ' Only audio formats with one of the two subtypes given here are candidates.
                    If mt.majortype = guidType Then
                        If mt.subtype = New Guid("00000162-0000-0010-8000-00AA00389B71") Or mt.subtype = New Guid("00000161-0000-0010-8000-00AA00389B71") Then
                            m_clsStreamConfig.GetBitrate(intBitrate)
                            'Remember the nearest bitrate above the requested one
                            If intBitrate >= m_intBitrate Then
                                ' The strict comparison keeps the earlier format on a tie.
                                If intBitrate - m_intBitrate < intCurValue Then
                                    intCurValue = intBitrate - m_intBitrate
                                    intCurStreamConfig = j
                                End If
                            End If
                            'Take a format that is close enough right away
                            If intBitrate >= m_intBitrate Then
                                ' The first format at most 10000 bps above the target is taken at
                                ' once, even if a later one is closer. Example: a target of 128000
                                ' with formats 135000 and then 128000 picks 135000.
                                If intBitrate - m_intBitrate <= 10000 Then
                                    CreateAudioStream(m_clsStreamConfig, m_clsCodecInfo3, m_clsProfile, 0, i, j, False, 1)
                                    m_clsStreamConfig.SetStreamNumber(1)
                                    m_clsProfile.AddStream(m_clsStreamConfig)
                                    bSuccess = True
                                End If
                            End If
                        End If
                    End If
                    If bSuccess Then Exit For
                Next
                ' Otherwise the nearest format above the target for this codec is used. Example:
                ' for a target of 128000 with formats 96000, 160000 and 192000, 96000 is below it
                ' and 160000 (32000 above) beats 192000, so 160000 is taken.
                If bSuccess = False Then
                    If intCurStreamConfig > -1 Then
                        CreateAudioStream(m_clsStreamConfig, m_clsCodecInfo3, m_clsProfile, 0, i, intCurStreamConfig, False, 1)
                        m_clsStreamConfig.SetStreamNumber(1)
                        m_clsProfile.AddStream(m_clsStreamConfig)
                        bSuccess = True
                    End If
                End If
                If bSuccess Then Exit For
            Next
            ' Setting VBR again re-applies its enumeration setting to every codec.
            Me.VBR = bVBR
            If bSuccess = False Then
                'No matching profile was found!
                Return False
            End If
        Else
            ' ByIndex mode takes the format config as listed under the current VBR setting and
            ' adds it directly, without going through CreateAudioStream.
            If m_intSelectedCodec = -1 Or m_intSelectedFormat = -1 Then
                Return False
            End If
            m_clsCodecInfo3.GetCodecFormat(guidType, m_intSelectedCodec, m_intSelectedFormat, m_clsStreamConfig)
            m_clsStreamConfig.SetStreamNumber(1)
            m_clsProfile.AddStream(m_clsStreamConfig)
        End If

        ' Any non-zero HRESULT in these steps ends Init with False.
        If Not WinAPI_WMF.WMCreateWriter(Nothing, m_clsWriter) = 0 Then Return False

        If Not m_clsWriter.SetProfile(m_clsProfile) = 0 Then Return False
        If Not m_clsWriter.SetOutputFilename(strFile) = 0 Then Return False

        'Create a standard WAVE format
        m_wfxInput = Helpers.CreateWFX(intSamplerate, intChannels, 16)

        'Add a fake input-stream
        m_clsWriter.GetInputFormatCount(0, intNumInputs)
        ' Scans the formats offered for input 0 for uncompressed PCM that matches the requested
        ' rate and channel count at 16 bits; the first match is used.
        For i = 0 To intNumInputs - 1
            If Not m_clsWriter.GetInputFormat(0, i, ppInputProps) = 0 Then Continue For

            ppInputProps.GetMediaType(Nothing, intLen)
            ReDim pbData(intLen - 1)
            ' Pinned from the call that fills it until its pbFormat, which points into it, has
            ' been read and the bytes set.
            Dim intHandle As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(pbData, Runtime.InteropServices.GCHandleType.Pinned)
            ppInputProps.GetMediaType(pbData, intLen)

            ' The header is copied to read the subtype and the pbFormat pointer, which points into
            ' pbData while it stays pinned.
            System.Runtime.InteropServices.Marshal.PtrToStructure(intHandle.AddrOfPinnedObject(), mt)

            If mt.subtype = New Guid(WinAPI_WMF.WMMEDIASUBTYPE_PCM) Then
                System.Runtime.InteropServices.Marshal.PtrToStructure(mt.pbFormat, wfx)
                If wfx.nSamplesPerSec = intSamplerate Then
                    If wfx.nChannels = intChannels Then
                        If wfx.wBitsPerSample = 16 Then
                            ppInputProps.SetMediaType(pbData)
                            ' Freed here once the bytes are set; IsAllocated below is then False,
                            ' so the handle is never freed twice.
                            intHandle.Free()
                            'Add stream to writer object
                            m_clsWriter.SetInputProps(0, ppInputProps)

                            'Set some tags
                            If Not lstTags Is Nothing Then
                                For Each t As TagItem In lstTags
                                    ' Tag names are matched case-insensitively; artist fills three
                                    ' attributes and tracknumber two, and any other name is
                                    ' ignored.
                                    Select Case t.Name.ToLower
                                        Case "artist"
                                            AddTag("WM/AlbumArtist", t.Value)
                                            AddTag("Author", t.Value)
                                            AddTag("WM/Artist", t.Value)
                                        Case "album"
                                            AddTag("WM/AlbumTitle", t.Value)
                                        Case "title"
                                            AddTag("Title", t.Value)
                                        Case "comment"
                                            AddTag("Description", t.Value)
                                        Case "tracknumber"
                                            AddTag("WM/TrackNumber", t.Value)
                                            AddTag("WM/Track", t.Value)
                                        Case "genre"
                                            AddTag("WM/Genre", t.Value)
                                        Case "year"
                                            AddTag("WM/Year", t.Value)
                                    End Select
                                Next
                            End If


                            'Begin the writer process
                            If m_clsWriter.BeginWriting() = 0 Then Return True
                        End If
                    End If
                End If
            End If
            If intHandle.IsAllocated Then intHandle.Free()
        Next

        ' Reached when no offered input format matched or writing could not start.
        Return False
    End Function

    Public Function Encode(ByVal buffer_samples() As Single, ByVal buffer_len As Integer, ByRef buffer_used As Integer) As Boolean Implements AudioEncoder.Encode
        'Initialize variables
        Dim pSample As WinAPI_WMF.INSSBuffer = Nothing 'Interface for buffer sample
        Dim pdwLength As Integer 'Length of buffer sample data
        Dim ppBuffer As IntPtr 'Buffer containing sample data
        Dim ar() As Short
        ' buffer_len counts 16-bit samples across all channels, so the sample size in bytes is
        ' buffer_len*2.
        ReDim ar(0 To buffer_len - 1)

        buffer_used = 0

        For i As Integer = 0 To buffer_len - 1
            ' Scales floats in -1..1 to 16 bits. CShort rounds halves to even, so 0.5 becomes
            ' 16383.5 and then 16384. A value that falls outside the Short range after scaling,
            ' such as 1.0001, makes CShort throw OverflowException.
            ar(i) = CShort(buffer_samples(i) * 32767.0)
        Next

        'Allocate a sample
        If Not m_clsWriter.AllocateSample(buffer_len * 2, pSample) = 0 Then Return False

        'Store memory addresses
        pSample.GetBufferAndLength(ppBuffer, pdwLength)

        'Copy memory directly
        Runtime.InteropServices.Marshal.Copy(ar, 0, ppBuffer, buffer_len)

        'Add sample to buffer
        If Not m_clsWriter.WriteSample(0, m_lngTime, 0, pSample) = 0 Then Return False

        ' buffer_used reports the whole buffer only after WriteSample succeeds; every failure
        ' leaves it at 0.
        buffer_used = buffer_len

        ' Advances the timestamp in 100-ns units by the buffer's playing time. Example: 8192
        ' samples of stereo 44100 Hz input, whose nAvgBytesPerSec is 176400, add 16384/176400 s,
        ' about 928798 units.
        m_lngTime += CLng(((buffer_len * 2) / m_wfxInput.nAvgBytesPerSec) * 10000000)

        Return True
    End Function

    Public Function Close() As Boolean Implements AudioEncoder.Close
        ' Returns False when no file is open; Init calls this first and ignores that result.
        If m_clsWriter Is Nothing Then Return False
        'End writing process
        m_clsWriter.EndWriting()
        ' Dropping the writer, profile and stream config and zeroing the time lets the next Init
        ' start a new file at time 0, while the profile manager and codec interface are kept.
        m_clsWriter = Nothing
        m_clsProfile = Nothing
        m_clsStreamConfig = Nothing
        m_lngTime = 0
        m_wfxInput = New WinAPI_WinMM.WaveFormatEx

        Return True
    End Function

    ''' <summary>
    ''' Encoder profile used
    ''' </summary>
    Public Enum WMAEncoderProfile
        ByIndex = 0 'Use codec and format as defined by the indexes
        ByBitrate = 1 'Search for suitable codec and format by bitrate
    End Enum

#Region "Interface implementation"

    ''' <summary>
    ''' Get list of extensions for output files (no dot!)
    ''' </summary>
    Public ReadOnly Property Extensions() As String() Implements AudioEncoder.Extensions
        Get
            Dim str(0) As String
            str(0) = "wma"
            Return str
        End Get
    End Property

    ''' <summary>
    ''' Get or set configuration string used to store this encoder's settings
    ''' </summary>
    Public Property ConfigString() As String Implements AudioEncoder.ConfigString
        Get
            ' Only the codec and format indexes are saved, for example "WMACFG 1 3"; Mode, Bitrate
            ' and VBR are not part of the string.
            Return "WMACFG " & m_intSelectedCodec & " " & m_intSelectedFormat
        End Get
        Set(ByVal value As String)
            Dim ar() As String

            ' A value without a space, or with a different first token, is ignored. Otherwise
            ' tokens 1 and 2 are stored as indexes without the range checks SelectFormat makes.
            If InStr(value, " ") < 1 Then Exit Property

            ar = Split(value, " ")

            If Not ar(0) = "WMACFG" Then Exit Property

            m_intSelectedCodec = CInt(ar(1))
            m_intSelectedFormat = CInt(ar(2))
        End Set
    End Property

    ''' <summary>
    ''' Get the optimal buffer size (in samples)
    ''' </summary>
    Public ReadOnly Property OptimalBufferSize() As Integer Implements AudioEncoder.OptimalBufferSize
        Get
            ' At this size, Encode allocates 16384-byte samples.
            Return 8192
        End Get
    End Property
#End Region

End Class
End Namespace
