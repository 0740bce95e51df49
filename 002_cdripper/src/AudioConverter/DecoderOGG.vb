' Decodes Ogg Vorbis audio through the Vorbis file library into single-precision samples for the
' AudioDecoder interface. FillBuffer asks ov_read for one chunk of 16-bit samples and scales them
' into m_sngBuffer. Read hands those samples out and refills the buffer whenever it runs dry,
' until the caller's count is met or decoding stops. m_intBufferData and m_intPosInBuffer are the
' state the two share, and Seek clears them so the next Read decodes from the new point. GetTags
' copies selected Vorbis comments into m_clsTags under the program's own tag names.
Imports cdripper.WinAPI_Vorbis

Namespace AudioConverter
Partial Public Class DecoderOGG
    Implements AudioDecoder

    ''' <summary>
    ''' Counted in 16-bit samples, so each ov_read call asks for BUFFER_SIZE * 2 = 8192 bytes.
    ''' </summary>
    Private Const BUFFER_SIZE As Integer = 4096

    ''' <summary>
    ''' Source of the rate, channel count and nominal bitrate, which are also used to advance
    ''' m_intCurPos.
    ''' </summary>
    Private m_udtInfo As vorbis_info
    Private m_vf As IntPtr
    Private m_sngBuffer() As Single
    ''' <summary>
    ''' m_intBufferData is the number of valid samples in m_sngBuffer and m_intPosInBuffer is the
    ''' next one to hand out; zero data means Read must decode before copying.
    ''' </summary>
    Private m_intPosInBuffer, m_intBufferData As Integer
    ''' <summary>
    ''' m_intCurPos counts milliseconds of audio decoded so far.
    ''' </summary>
    Private m_intDuration, m_intCurPos As Integer
    Private m_blnEOS As Boolean
    Private m_clsTags As List(Of TagItem)


    ReadOnly Property Bitrate() As Integer Implements cdripper.AudioConverter.AudioDecoder.Bitrate
        Get
            Return m_udtInfo.bitrate_nominal
        End Get
    End Property

    ReadOnly Property BitsPerSample() As Integer Implements cdripper.AudioConverter.AudioDecoder.BitsPerSample
        Get
            ' ov_read is always asked for 16-bit words, so this holds whatever the source stores.
            Return 16
        End Get
    End Property

    ReadOnly Property CanSeek() As Boolean Implements AudioDecoder.CanSeek
        Get
            Return True
        End Get
    End Property

    ReadOnly Property Channels() As Short Implements cdripper.AudioConverter.AudioDecoder.Channels
        Get
            Return m_udtInfo.Channels
        End Get
    End Property

    ReadOnly Property EndOfStream() As Boolean Implements cdripper.AudioConverter.AudioDecoder.EndOfStream
        Get
            Return m_blnEOS
        End Get
    End Property

    ReadOnly Property Extensions() As String() Implements cdripper.AudioConverter.AudioDecoder.Extensions
        Get
            Return New String() {"ogg"}
        End Get
    End Property

    ReadOnly Property Length() As Long Implements cdripper.AudioConverter.AudioDecoder.Length
        Get
            Return m_intDuration
        End Get
    End Property

    ''' <summary>
    ''' The two arrays are parallel: the Vorbis name at index i is stored under the name at the same
    ''' index, e.g. "tracknumber" becomes "track". Only the first value of each name is read, and
    ''' empty or whitespace-only values are dropped. The list is cleared first, so a second call
    ''' does not add duplicates; m_clsTags must exist before this runs.
    ''' </summary>
    Private Sub GetTags()
        Dim intCount As Integer
        Dim ptrTagData, ptrTag As IntPtr
        Dim strData As String
        Dim strOggCommentTagNames() As String
        Dim strCDRipperCommentTagNames() As String

        strOggCommentTagNames = New String() {"artist", "album", "title", "genre", "tracknumber", "description"}
        strCDRipperCommentTagNames = New String() {"artist", "album", "title", "genre", "track", "comment"}
        m_clsTags.Clear()

        ' Link 0 selects the comment block of the first logical bitstream; a zero pointer leaves
        ' the tag list empty.
        ptrTagData = ov_comment(m_vf, 0)
        If ptrTagData = IntPtr.Zero Then Exit Sub

        For intCount = 0 To strOggCommentTagNames.GetUpperBound(0)
            ptrTag = vorbis_comment_query(ptrTagData, strOggCommentTagNames(intCount), 0)

            If ptrTag <> IntPtr.Zero Then
                strData = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptrTag)
                If Trim(strData) <> "" Then
                    m_clsTags.Add(New TagItem(strCDRipperCommentTagNames(intCount), strData))
                End If
            End If
        Next intCount

    End Sub

    ReadOnly Property Position() As Long Implements cdripper.AudioConverter.AudioDecoder.Position
        Get
            Return m_intCurPos
        End Get
    End Property

    ''' <summary>
    ''' Fills sngBuffer from index 0 with intSamples samples, so the array needs at least that many
    ''' elements. If a refill fails, it returns False and intSamplesRead keeps the count already
    ''' copied. For example, with 4096 buffered, 4000 used and 200 wanted, 96 are copied, the buffer
    ''' is refilled, and the last 104 come from the new chunk.
    ''' </summary>
    Public Function Read(ByRef sngBuffer() As Single, _
                         ByVal intSamples As Integer, _
                         ByRef intSamplesRead As Integer) As Boolean Implements AudioDecoder.Read
        intSamplesRead = 0

        Do While intSamplesRead < intSamples
            If m_intBufferData = 0 Then
                If Not FillBuffer() Then Return False
            Else
                If m_intBufferData - m_intPosInBuffer < intSamples - intSamplesRead Then
                    If m_intBufferData - m_intPosInBuffer > 0 Then
                        Array.Copy(m_sngBuffer, m_intPosInBuffer, sngBuffer, intSamplesRead, m_intBufferData - m_intPosInBuffer)
                        intSamplesRead += m_intBufferData - m_intPosInBuffer
                    End If

                    If Not FillBuffer Then
                        Return False
                    End If
                Else
                    ' Enough is buffered, so the rest is copied, the position advances, and the
                    ' loop ends.
                    Array.Copy(m_sngBuffer, m_intPosInBuffer, sngBuffer, intSamplesRead, intSamples - intSamplesRead)

                    m_intPosInBuffer += intSamples - intSamplesRead
                    intSamplesRead += intSamples - intSamplesRead
                End If
            End If
        Loop

        Return True
    End Function

    ''' <summary>
    ''' Requests little-endian, signed 16-bit output. The byte count ov_read returns is halved into
    ''' a sample count.
    ''' </summary>
    Private Function FillBuffer() As Boolean
        Dim shtData(0 To BUFFER_SIZE - 1) As Short
        Dim intCount, intBytes, intBitstream As Integer

        intBytes = ov_read(m_vf, shtData, BUFFER_SIZE * 2, byte_packing.little_endian, word_size.sixteen_bit, 1, intBitstream)
        intBytes = intBytes \ 2 'ov_read returns byte data, we have 16 bit data, so 2 bytes = 1 sample
        If intBytes < 0 Then Return False

        ' The buffer is sized to the samples actually decoded, which may be fewer than
        ' BUFFER_SIZE; a count of zero gives an empty array.
        ReDim m_sngBuffer(0 To intBytes - 1)

        For intCount = 0 To intBytes - 1
            ' Dividing by 32768 maps -32768..32767 onto -1.0 up to just under 1.0.
            m_sngBuffer(intCount) = shtData(intCount) / 32768.0
        Next intCount

        ' Zero bytes from ov_read means the stream is finished, so the buffer is emptied and
        ' EndOfStream turns True.
        If intBytes = 0 Then
            m_intPosInBuffer = 0
            m_intBufferData = 0
            m_blnEOS = True
            Return False
        ElseIf intBytes > 0 Then
            ' Samples per channel divided by the rate, in milliseconds: 4096 samples of 44100 Hz
            ' stereo give 4096000 / 44100 / 2 ≈ 46.4, rounded to 46. The rounding happens on each
            ' chunk.
            m_intCurPos += CInt(intBytes * 1000 / m_udtInfo.rate / m_udtInfo.Channels)
            m_intBufferData = intBytes
            m_intPosInBuffer = 0
            Return True
        Else
            Return False
        End If

    End Function

    ReadOnly Property Samplerate() As Integer Implements cdripper.AudioConverter.AudioDecoder.Samplerate
        Get
            Return m_udtInfo.rate
        End Get
    End Property

    Public Function Seek(ByVal seconds As Integer) As Boolean Implements AudioDecoder.Seek
        ' Dropping the buffered data makes the next Read decode from the new point, and the end
        ' of the stream lies ahead again.
        If ov_time_seek(m_vf, seconds) = 0 Then 'Success
            ' Position restarts at the whole requested second, e.g. 30 becomes 30000 ms.
            m_intCurPos = seconds * 1000
            m_intBufferData = 0
            m_intPosInBuffer = 0
            m_blnEOS = False

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the decoder's own list, so a later GetTags call changes what callers already hold.
    ''' </summary>
    ReadOnly Property Tags() As System.Collections.Generic.List(Of TagItem) Implements AudioDecoder.Tags
        Get
            Return m_clsTags
        End Get
    End Property
End Class
End Namespace
