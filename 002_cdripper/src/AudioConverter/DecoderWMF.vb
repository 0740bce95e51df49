' Decodes Windows Media files into interleaved floating-point samples through a Windows Media
' Format synchronous reader. Open resets any earlier file, creates the reader and opens the file,
' then has GetOutputFormat pick a 16-bit PCM audio output and GetAttributes read the header.
' GetAttributes sets the duration, bitrate and seekable flag and builds the tag list. Read then
' pulls samples on demand through FillBuffer, which converts each reader sample into a shared
' float buffer that Read drains. Seek and Close reset the same buffer counters and end-of-stream
' flag, so the next Read starts from a fresh reader sample.
Namespace AudioConverter
Public Class DecoderWMF
    Implements AudioDecoder

    ''' <summary>
    ''' Created anew by each Open and used by every reading, seeking and header call.
    ''' </summary>
    Private m_clsReader As WinAPI_WMF.IWMSyncReader

    ''' <summary>
    ''' After GetOutputFormat succeeds, holds the properties of the chosen 16-bit PCM format, which
    ''' are passed to SetOutputProps.
    ''' </summary>
    Private m_clsOutputProps As WinAPI_WMF.IWMOutputMediaProps
    Private m_clsHeaderInfo As WinAPI_WMF.IWMHeaderInfo3

    ''' <summary>
    ''' Wave format of the chosen output, the source of BitsPerSample, Channels and Samplerate.
    ''' </summary>
    Private m_wfxOut As New WinAPI_WinMM.WaveFormatEx

    ''' <summary>
    ''' Duration and position are in 100-nanosecond units; Length and Position divide by 10,000 to
    ''' give milliseconds.
    ''' </summary>
    Private m_lngDuration As Long
    Private m_lngBitrate As Long
    ''' <summary>
    ''' Set by GetNextSample to the time of the last sample fetched, and by Seek to the target time.
    ''' </summary>
    Private m_lngPosition As Long

    Private m_blnSeekable As Boolean
    Private m_blnEOS As Boolean

    ''' <summary>
    ''' Holds one converted reader sample; m_intBufferData counts its valid values and
    ''' m_intPosInBuffer is the next one Read will copy, so zero data means a refill is due.
    ''' </summary>
    Private m_sngBuffer() As Single
    Private m_intBufferData As Integer
    Private m_intPosInBuffer As Integer

    Private Delegate Function FillBufferCB() As Boolean

    ''' <summary>
    ''' Lets Close do nothing and return False when no file is open, as on the first Open.
    ''' </summary>
    Private m_blnFileOpen As Boolean

    Private m_clsTags As List(Of TagItem)


    ''' <summary>
    ''' Fetches the next sample from output 0 and replaces the float buffer with it, returning False
    ''' at end of stream or on error.
    ''' </summary>
    Private Function FillBuffer() As Boolean
        Dim clsBuffer As WinAPI_WMF.INSSBuffer = Nothing
        Dim intBufferLength As Integer
        Dim lngSampleDuration As Long

        Dim pBuffer As IntPtr
        Dim shBuffer() As Short

        Dim intFlags As Integer
        Dim intOutputNum As Integer
        Dim shtStreamNum As Short

        Dim i As Integer

        Try
            If (m_blnEOS) Then
                Return False
            End If

            ' A thrown error, such as the reader having no more samples, is taken as end of stream
            ' and empties the buffer.
            Call m_clsReader.GetNextSample(0, clsBuffer, m_lngPosition, lngSampleDuration, _
                                           intFlags, intOutputNum, shtStreamNum)

        Catch
            m_intBufferData = 0
            m_intPosInBuffer = 0
            m_blnEOS = True

            Return False
        End Try

        'New Samples in Buffer
        If (clsBuffer.GetBufferAndLength(pBuffer, intBufferLength) <> 0) Then
            'Nothing returned, EOS
            Call Runtime.InteropServices.Marshal.ReleaseComObject(clsBuffer)
            clsBuffer = Nothing

            Return False
        End If

        ' Converts the byte length to a count of 16-bit values; for example 4,096 bytes become
        ' 2,048 values, spread across all channels.
        intBufferLength \= 2

        'Read Data from buffer
        ReDim shBuffer(0 To intBufferLength - 1)
        ReDim m_sngBuffer(0 To intBufferLength - 1)
        ' The values are copied out before the buffer is released below, because pBuffer points
        ' into the reader's buffer object.
        Call Runtime.InteropServices.Marshal.Copy(pBuffer, shBuffer, 0, intBufferLength)

        For i = 0 To intBufferLength - 1
            ' Scales to the range -1 to just under 1: -32768 becomes -1.0 and 16384 becomes 0.5.
            m_sngBuffer(i) = CSng(shBuffer(i) / 32768)
        Next

        'Release the buffer
        m_intPosInBuffer = 0
        ' Reset together so Read starts copying at the first value of the new buffer.
        m_intBufferData = intBufferLength

        Call Runtime.InteropServices.Marshal.ReleaseComObject(clsBuffer)
        clsBuffer = Nothing

        Return True
    End Function


    Public ReadOnly Property Bitrate() As Integer Implements AudioDecoder.Bitrate
        Get
            Return CInt(m_lngBitrate)
        End Get
    End Property

    Public ReadOnly Property BitsPerSample() As Integer Implements AudioDecoder.BitsPerSample
        Get
            Return m_wfxOut.wBitsPerSample
        End Get
    End Property

    Public ReadOnly Property CanSeek() As Boolean Implements AudioDecoder.CanSeek
        Get
            Return m_blnSeekable
        End Get
    End Property

    Public ReadOnly Property Channels() As Short Implements AudioDecoder.Channels
        Get
            Return m_wfxOut.nChannels
        End Get
    End Property

    Public Function Close() As Boolean Implements AudioDecoder.Close
        If (Not m_blnFileOpen) Then
            Return False
        End If

        ' The reader object is kept and only replaced by the next Open.
        Call m_clsReader.Close()
        m_blnFileOpen = False

        ' Clears end of stream and the buffer so a following Open starts reading from an empty
        ' buffer.
        m_blnEOS = False
        m_intBufferData = 0
        m_intPosInBuffer = 0

        Return True
    End Function

    Public ReadOnly Property EndOfStream() As Boolean Implements AudioDecoder.EndOfStream
        Get
            Return m_blnEOS
        End Get
    End Property

    Public ReadOnly Property Extensions() As String() Implements AudioDecoder.Extensions
        Get
            Dim strExt(1) As String

            ' These extensions name the file types offered to this decoder.
            strExt(0) = "wma"
            strExt(1) = "mp3"

            Return strExt
        End Get
    End Property

    Public ReadOnly Property Length() As Long Implements AudioDecoder.Length
        Get
            ' For example, a duration of 1,800,000,000 gives 180,000 milliseconds.
            Return CLng(m_lngDuration / 10000)
        End Get
    End Property

    Public Function Open(strSource As String) As Boolean Implements AudioDecoder.Open
        ' Releases any file that is still open and clears the buffer state before the reader is
        ' replaced.
        Call Close()

        Dim intRes As Integer

        ' Opens the reader with playback rights; a non-zero result means no reader, so the file is
        ' not opened.
        intRes = WinAPI_WMF.WMCreateSyncReader(IntPtr.Zero, WinAPI_WMF.WMT_RIGHTS.WMT_RIGHT_PLAYBACK, m_clsReader)
        If intRes <> 0 Then Return False

        If (m_clsReader.Open(strSource) <> 0) Then
            Return False
        End If

        ' Without a 16-bit PCM output, the samples could not be converted, so the file is closed
        ' again.
        If (Not GetOutputFormat()) Then
            Call m_clsReader.Close()
            Return False
        End If

        ' Sets the range to start at zero with a duration of zero, which the reader takes as
        ' reading to the end.
        m_clsReader.SetRange(0, 0)

        'Get the tags
        m_clsTags = New List(Of TagItem)
        ' The attribute result is ignored, so a file without readable header data still opens,
        ' with zero duration and bitrate and no tags.
        Call GetAttributes()

        m_blnFileOpen = True

        Return True
    End Function


    ''' <summary>
    ''' Reads every header attribute, decodes its value by data type and keeps those it recognises.
    ''' </summary>
    Private Function GetAttributes() As Boolean
        Dim intAttributes As Short = 0
        Dim shtAttribute As Short = 0
        Dim shtAttributeByteLen As Short = 0
        Dim intAttributeLen As Integer = 0

        Dim strName As String = Nothing
        Dim btData() As Byte = Nothing
        Dim pData As IntPtr

        Dim shData As Short
        Dim intData As Integer
        Dim lngData As Long
        Dim blnData As Boolean
        Dim gidData As Guid
        Dim btGUID() As Byte
        Dim strData As String

        Dim enDataType As WinAPI_WMF.WMT_ATTR_DATATYPE = WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_DWORD

        ' Header access comes from the same reader object through a cast; if it is not offered, no
        ' attributes are read.
        m_clsHeaderInfo = TryCast(m_clsReader, WinAPI_WMF.IWMHeaderInfo3)
        If (m_clsHeaderInfo Is Nothing) Then
            Return False
        End If

        'Get the attribute count
        Try
            ' The stream number &HFFFFS is used for the count and for every attribute fetch below.
            Call m_clsHeaderInfo.GetAttributeCountEx(&HFFFFS, intAttributes)
        Catch
            Return False
        End Try

        For shtAttribute = 0 To intAttributes - 1

            Try
                'Get the attributes name
                Call m_clsHeaderInfo.GetAttributeByIndexEx(&HFFFFS, shtAttribute, _
                                                           Nothing, shtAttributeByteLen, _
                                                           WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_DWORD, 0, Nothing, intAttributeLen)
                ' A name string of that length is made to receive the name; the second call fills
                ' the name, the value bytes and enDataType, which the Select below switches on.
                strName = New String(" "c, CInt(shtAttributeByteLen))

                'Get the Attributes Length
                ReDim btData(0 To intAttributeLen - 1)

                Call m_clsHeaderInfo.GetAttributeByIndexEx(&HFFFFS, shtAttribute, _
                                                           strName, shtAttributeByteLen, _
                                                           enDataType, 0, btData, intAttributeLen)
            Catch
                ' An attribute that cannot be read is skipped.
                Continue For
            End Try

            ' Cuts the name at its terminating null so it can match the names below exactly.
            If (strName.IndexOf(ChrW(0)) > 0) Then
                strName = strName.Substring(0, strName.IndexOf(ChrW(0)))
            End If

            ' The value bytes are copied to unmanaged memory so the Marshal readers can interpret
            ' them as the reported type.
            pData = Runtime.InteropServices.Marshal.AllocHGlobal(intAttributeLen)
            Runtime.InteropServices.Marshal.Copy(btData, 0, pData, intAttributeLen)

            'Cast the attributes data to its datatype
            shData = 0
            ' All typed values are reset each pass, so an attribute of an unexpected type yields
            ' zero, False or Nothing instead of a value left from the previous attribute.
            intData = 0
            lngData = 0
            blnData = False

            gidData = Nothing
            ReDim btGUID(0 To 15)

            strData = Nothing

            Select Case enDataType
                Case WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_BOOL
                    blnData = (Runtime.InteropServices.Marshal.ReadInt32(pData, 0) <> 0)
                Case WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_DWORD
                    intData = Runtime.InteropServices.Marshal.ReadInt32(pData, 0)
                Case WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_QWORD
                    lngData = Runtime.InteropServices.Marshal.ReadInt64(pData, 0)
                Case WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_STRING
                    strData = Runtime.InteropServices.Marshal.PtrToStringUni(pData)
                Case WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_GUID
                    ' Reads the first 16 bytes of the value into the Guid.
                    Runtime.InteropServices.Marshal.Copy(pData, btGUID, 0, btGUID.GetUpperBound(0) + 1)
                    gidData = New Guid(btGUID)
                Case WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_WORD
                    shData = Runtime.InteropServices.Marshal.ReadInt16(pData, 0)
            End Select


            Runtime.InteropServices.Marshal.FreeHGlobal(pData)

            'Process the attribute
            Select Case strName
                ' Kept in 100-nanosecond units; see Length.
                Case "Duration"
                    'Duration
                    m_lngDuration = lngData

                Case "Bitrate"
                    'Bitrate
                    m_lngBitrate = intData
                Case "Seekable"
                    'Seekable
                    m_blnSeekable = blnData

                ' Either name gives an Artist tag, so a file with both holds two Artist entries.
                Case "WM/AlbumArtist", "Author"
                    'Artist
                    If (Trim(strData) <> "") Then
                        ' Trim treats a Nothing value as empty, so string attributes of another
                        ' type add no tag.
                        m_clsTags.Add(New TagItem("Artist", strData))
                    End If

                Case "WM/AlbumTitle"
                    'Album
                    If (Trim(strData) <> "") Then
                        m_clsTags.Add(New TagItem("Album", strData))
                    End If

                Case "WM/Genre"
                    'Genre
                    If (Trim(strData) <> "") Then
                        m_clsTags.Add(New TagItem("Genre", strData))
                    End If

                Case "Title"
                    'Title
                    If (Trim(strData) <> "") Then
                        m_clsTags.Add(New TagItem("Title", strData))
                    End If

                Case "WM/TrackNumber"
                    'Track
                    If (Trim(strData) <> "") Then
                        m_clsTags.Add(New TagItem("Track", strData))
                    End If

                Case "WM/Year"
                    'Year
                    If (Trim(strData) <> "") Then
                        m_clsTags.Add(New TagItem("Year", strData))
                    End If
            End Select
        Next

        Return True
    End Function


    ''' <summary>
    ''' Finds the first output and format offering 16-bit PCM audio and selects it on the reader,
    ''' returning False if none exists.
    ''' </summary>
    Private Function GetOutputFormat() As Boolean
        Dim intOutputs As Integer, intFormats As Integer, intTypeLen As Integer
        Dim i As Integer, j As Integer

        Dim blnOK As Boolean

        Dim btType() As Byte
        Dim mmtType As New WinAPI_WMF.WMMediaType

        Dim gchType As Runtime.InteropServices.GCHandle

        'Get the number of available output
        Try
            Call m_clsReader.GetOutputCount(intOutputs)
        Catch
            Return False
        End Try

        'Enumerate the available output formats on each available output
        For i = 0 To intOutputs - 1

            ' Once a match is found, both loops stop at their next pass, so m_clsOutputProps still
            ' holds the matching format.
            If (blnOK) Then
                Exit For
            End If

            ' A non-zero result skips that output; the same convention marks failure for each call
            ' below.
            If (m_clsReader.GetOutputFormatCount(i, intFormats) = 0) Then
                'Enumerate Available Formats
                For j = 0 To intFormats - 1

                    If (blnOK) Then
                        Exit For
                    End If

                    If (m_clsReader.GetOutputFormat(i, j, m_clsOutputProps) = 0) Then
                        'Get Media Type Structure (to describe the format)
                        If (m_clsOutputProps.GetMediaType(Nothing, intTypeLen) = 0) Then
                            'Get the Media Type Structure
                            ReDim btType(0 To intTypeLen - 1)

                            'Pin the byte array in memory
                            gchType = Runtime.InteropServices.GCHandle.Alloc(btType, Runtime.InteropServices.GCHandleType.Pinned)
                            m_clsOutputProps.GetMediaType(btType, intTypeLen)

                            ' The array is pinned so its address stays fixed from the call that
                            ' fills it until pbFormat, which points into it, has been read.
                            Runtime.InteropServices.Marshal.PtrToStructure(gchType.AddrOfPinnedObject(), mmtType)


                            'Check, if we support this type of format
                            'We want PCM audio
                            If (mmtType.majortype = New Guid(WinAPI_WMF.WMMEDIATYPE_Audio) _
                                AndAlso mmtType.subtype = New Guid(WinAPI_WMF.WMMEDIASUBTYPE_PCM)) Then
                                'Yes, convert Pointer to WaveFormatEx
                                Runtime.InteropServices.Marshal.PtrToStructure(mmtType.pbFormat, m_wfxOut)

                                'We want 16bit PCM data
                                If (m_wfxOut.wBitsPerSample = 16) Then
                                    'This IS the format
                                    'Set the output props too
                                    m_clsOutputProps.SetMediaType(btType)

                                    blnOK = True
                                End If
                            End If
                            ' Frees the pin on each format whose media type was read, matched or
                            ' not.
                            gchType.Free()
                            gchType = Nothing
                        End If
                    End If
                Next
            End If
        Next

        ' After a match on output k, the outer Next raises i to k + 1 before the loop exits, so i
        ' - 1 below is the matching output; for example a match on output 0 leaves i at 1.
        If (Not blnOK) Then
            'We couldn't find a suitable format
            Return False
        End If

        'Set the output properties
        m_clsReader.SetOutputProps(i - 1, m_clsOutputProps)

        Return True
    End Function


    Public ReadOnly Property Position() As Long Implements AudioDecoder.Position
        Get
            ' For example, a sample time of 50,000,000 gives 5,000 milliseconds.
            Return CLng(m_lngPosition / 10000)
        End Get
    End Property

    ''' <summary>
    ''' Fills sngBuffer with intSamples values, refilling from the reader as needed; on False,
    ''' intSamplesRead gives how many were copied before the stream ended.
    ''' </summary>
    Public Function Read(ByRef sngBuffer() As Single, intSamples As Integer, ByRef intSamplesRead As Integer) As Boolean Implements AudioDecoder.Read
        intSamplesRead = 0

        ' For example, with 1,000 values buffered, the position at 800 and 500 wanted, the first
        ' pass copies 200 and refills, and the next copies 300 and leaves the position at 300.
        Do Until intSamplesRead >= intSamples
            ' Empty after Open, Seek or Close, so the first pass always fetches a sample.
            If (m_intBufferData = 0) Then
                'We need to fill the buffer
                If (Not (FillBuffer())) Then
                    'We didn't get enough data
                    Return False
                End If
            Else
                'We have data in Buffer, use it
                If (m_intBufferData - m_intPosInBuffer) < (intSamples - intSamplesRead) Then
                    'Not Enough Data in Buffer
                    If (m_intBufferData - m_intPosInBuffer) > 0 Then
                        ' Copies the rest of the current buffer; FillBuffer then resets the
                        ' position, so it is not advanced here.
                        Array.Copy(m_sngBuffer, m_intPosInBuffer, _
                                   sngBuffer, intSamplesRead, _
                                   m_intBufferData - m_intPosInBuffer)

                        intSamplesRead += m_intBufferData - m_intPosInBuffer
                    End If

                    'Read more Data
                    If (Not FillBuffer()) Then
                        'We didn't get enough Data
                        Return False
                    End If
                Else
                    'Enough Data in Buffer, copy it into the caller's buffer
                    Array.Copy(m_sngBuffer, m_intPosInBuffer, _
                               sngBuffer, intSamplesRead, _
                               intSamples - intSamplesRead)

                    ' The position is advanced before the count so both use the same remaining
                    ' amount.
                    m_intPosInBuffer += intSamples - intSamplesRead
                    intSamplesRead += intSamples - intSamplesRead
                End If
            End If
        Loop

        Return True
    End Function

    Public ReadOnly Property Samplerate() As Integer Implements AudioDecoder.Samplerate
        Get
            Return m_wfxOut.nSamplesPerSec
        End Get
    End Property

    ''' <summary>
    ''' Restarts reading at the given second.
    ''' </summary>
    Public Function Seek(seconds As Integer) As Boolean Implements AudioDecoder.Seek
        Dim lngSeekPos As Long

        ' Seconds × 10,000,000, in 100-nanosecond units, whatever the duration. For example, 5
        ' seconds becomes 50,000,000.
        lngSeekPos = CLng(seconds) * 10000000

        ' Discards buffered samples so the next Read fetches data from the new position.
        m_blnEOS = False
        m_intBufferData = 0
        m_intPosInBuffer = 0

        ' Position reports the target time until the next fetched sample replaces it.
        m_lngPosition = lngSeekPos

        Try
            ' A zero duration keeps reading to the end, as in Open.
            Call m_clsReader.SetRange(lngSeekPos, 0)

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

    Public ReadOnly Property Tags() As List(Of TagItem) Implements AudioDecoder.Tags
        Get
            Return m_clsTags
        End Get
    End Property

End Class
End Namespace
