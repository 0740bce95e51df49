' Decodes a WAV file into normalized Single samples by way of the Windows Audio Compression
' Manager (ACM). Open locates the "fmt " and "data" chunks through the mmio API, loads the source
' format and opens an ACM stream to 8- or 16-bit PCM. Read hands out samples from a decoded block
' and calls FillBuffer whenever that block runs dry. FillBuffer reads raw bytes through
' ReadWAVData, converts them with ACMConvert and scales the result into m_sngOutput. Seek moves
' the file position and reopens the ACM stream, so the next Read starts a fresh conversion.
Imports System.Runtime.InteropServices

Namespace AudioConverter
    Public Class DecoderWAV
        Implements AudioDecoder

        ''' <summary>
        ''' Opened by Open and released by Close, separately from the short-lived mmio handles used
        ''' to find the chunks.
        ''' </summary>
        Private m_clsFile As System.IO.FileStream
        ''' <summary>
        ''' Byte offset and size of the "data" chunk payload; length is cut back in Open when the
        ''' file is shorter than the header claims.
        ''' </summary>
        Private m_cnkData As New WinAPI_WinMM.ChunkInfo
        Private m_cnkInfo As New WinAPI_WinMM.ChunkInfo

        Private m_wfxIn As New WinAPI_WinMM.WaveFormatEx
        Private m_wfxOut As New WinAPI_WinMM.WaveFormatEx

        ''' <summary>
        ''' Raw bytes of the "fmt " chunk, at most the size of WaveFormatEx.
        ''' </summary>
        Private btWFX() As Byte


        Private Const OutputBufferMS = 500

        Private m_acmStream As IntPtr
        ''' <summary>
        ''' Raw input block sized by acmStreamSize; its first m_intKeepInBuffer bytes are left over
        ''' from the previous conversion.
        ''' </summary>
        Private m_btInput() As Byte
        Private m_btOutput() As Byte
        ''' <summary>
        ''' Decoded samples of the current block, all channels interleaved, each scaled to about
        ''' -1..1.
        ''' </summary>
        Private m_sngOutput() As Single
        Private m_intOutputLen As Integer
        Private m_intInputLen As Integer

        ''' <summary>
        ''' m_intPosInBuffer and m_intBufferLen count Single samples in m_sngOutput, not bytes.
        ''' </summary>
        Private m_intPosInBuffer As Integer
        Private m_intBufferLen As Integer

        Private m_intKeepInBuffer As Integer

        Private m_blnEndOfStream As Boolean
        ''' <summary>
        ''' True until the first ACMConvert call, which then adds the ACM start flag.
        ''' </summary>
        Private m_blnFirst As Boolean

        Public Function Open(ByVal strSource As String) As Boolean Implements AudioDecoder.Open
            ' Close resets any earlier stream and file, so one instance can open several files in
            ' turn.
            Close()

            m_cnkData = GetWavChunkPos(strSource, "data")
            m_cnkInfo = GetWavChunkPos(strSource, "fmt ")

            If m_cnkData Is Nothing Or m_cnkInfo Is Nothing Then Return False
            ' A start offset of 0 is read as a chunk that was not found.
            If m_cnkData.start = 0 Then Return False
            If m_cnkData.length = 0 Then Return False
            If m_cnkInfo.start = 0 Then Return False
            ' Sixteen bytes is the smallest fmt payload that holds every field a PCM format needs.
            If m_cnkInfo.length < 16 Then Return False

            m_clsFile = New IO.FileStream(strSource, IO.FileMode.Open, IO.FileAccess.Read)
            If m_clsFile.Length() < m_cnkData.start + m_cnkData.length Then
                m_cnkData.length = CInt(m_clsFile.Length() - m_cnkData.start)
            End If


            ' Copies no more than the structure holds, so longer fmt chunks are cut off and short
            ' ones fill only the leading fields.
            Dim intFmtLen As Integer = Math.Min(m_cnkInfo.length, Marshal.SizeOf(m_wfxIn))
            ReDim btWFX(intFmtLen - 1)
            m_clsFile.Seek(m_cnkInfo.start, IO.SeekOrigin.Begin)
            m_clsFile.Read(btWFX, 0, intFmtLen)

            Dim p As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(m_wfxIn))
            Marshal.Copy(btWFX, 0, p, intFmtLen)

            ' The bytes go through unmanaged memory because PtrToStructure reads from a pointer,
            ' not from a managed array.
            Marshal.PtrToStructure(p, m_wfxIn)

            Marshal.FreeHGlobal(p)

            m_clsFile.Seek(m_cnkData.start, IO.SeekOrigin.Begin)
            If Not InitACMConversion(False) Then
                Close()
                Return False
            End If
            ' Seeks again before the first FillBuffer, which primes the first decoded block.
            m_clsFile.Seek(m_cnkData.start, IO.SeekOrigin.Begin)
            FillBuffer()

            Return True
        End Function

        Public Function Close() As Boolean Implements AudioDecoder.Close
            DeinitACMConversion()
            If Not (m_clsFile Is Nothing) Then
                m_clsFile.Close()
                m_clsFile = Nothing
            End If
            Return True
        End Function

        Public Function Read(ByRef sngBuffer() As Single, ByVal intSamples As Integer, ByRef intSamplesRead As Integer) As Boolean Implements AudioDecoder.Read
            intSamplesRead = 0

            ' Worked example: with 1000 samples buffered, the position at 900 and 300 requested,
            ' the middle branch copies 100 and refills, and the next pass copies 200 and leaves
            ' the position at 200.
            Do While intSamplesRead < intSamples
                If m_intBufferLen = 0 Then
                    ' A zero buffer length occurs after Seek, because reopening the stream clears
                    ' the buffer.
                    If Not FillBuffer() Then Return False
                ElseIf m_intBufferLen - m_intPosInBuffer < intSamples - intSamplesRead Then 'can't full fill buffer
                    If 0 < m_intBufferLen - m_intPosInBuffer Then ' copy first part
                        Array.Copy(m_sngOutput, m_intPosInBuffer, sngBuffer, intSamplesRead, m_intBufferLen - m_intPosInBuffer)
                        intSamplesRead = intSamplesRead + m_intBufferLen - m_intPosInBuffer
                    End If
                    ' Also reached when the buffer is used up exactly, with nothing left to copy.
                    ' A False here keeps the partial count already stored in intSamplesRead.
                    If Not FillBuffer() Then Return False
                Else

                    Array.Copy(m_sngOutput, m_intPosInBuffer, sngBuffer, intSamplesRead, intSamples - intSamplesRead)
                    m_intPosInBuffer = m_intPosInBuffer + (intSamples - intSamplesRead)
                    intSamplesRead += intSamples - intSamplesRead
                End If
            Loop

            Return True
        End Function

        Public Function Seek(ByVal seconds As Integer) As Boolean Implements AudioDecoder.Seek
            '********************************************
            '* Not tested yet.
            '********************************************

            Dim intPos As Integer

            ' Example: 2 s at 176400 bytes per second gives 352800, aligned to nBlockAlign so the
            ' read starts on a whole sample frame.
            intPos = seconds * m_wfxIn.nAvgBytesPerSec
            intPos = Helpers.AlignBytes(intPos, m_wfxIn.nBlockAlign) + m_cnkData.start
            If intPos > m_cnkData.start + m_cnkData.length Then Return False
            If intPos < m_cnkData.start Then Return False
            m_clsFile.Seek(intPos, IO.SeekOrigin.Begin)
            ' Reopening the stream drops the leftover input and the end-of-stream flag, and the
            ' next conversion is again flagged as the start.
            ResetACMConversion()

            Return True
        End Function

        Public ReadOnly Property Samplerate() As Integer Implements AudioDecoder.Samplerate
            Get
                ' Samplerate, BitsPerSample and Channels describe the converted output, not the
                ' file.
                Return m_wfxOut.nSamplesPerSec
            End Get
        End Property

        Public ReadOnly Property BitsPerSample() As Integer Implements AudioDecoder.BitsPerSample
            Get
                Return m_wfxOut.wBitsPerSample
            End Get
        End Property

        Public ReadOnly Property CanSeek() As Boolean Implements AudioDecoder.CanSeek
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Channels() As Short Implements AudioDecoder.Channels
            Get
                Return m_wfxOut.nChannels
            End Get
        End Property

        Public ReadOnly Property EndOfStream() As Boolean Implements AudioDecoder.EndOfStream
            Get
                Return m_blnEndOfStream
            End Get
        End Property

        Public ReadOnly Property Extensions() As String() Implements AudioDecoder.Extensions
            Get
                Dim strRet(0) As String


                strRet(0) = "wav"

                Return strRet
            End Get
        End Property

        Public ReadOnly Property Length() As Long Implements AudioDecoder.Length
            'We will need some function to calculate offset for specific time anyway
            'so this shouldn't bee too bad
            Get
                ' Milliseconds: 1,764,000 data bytes at 176,400 bytes per second gives 10 s, which
                ' is 10000.
                Return m_cnkData.length / m_wfxIn.nAvgBytesPerSec * 1000
            End Get

        End Property

        Public ReadOnly Property Position() As Long Implements AudioDecoder.Position
            Get
                ' Taken from the file read position, which can run ahead of the samples Read has
                ' returned by up to one buffered block.
                Return (m_clsFile.Position - m_cnkData.start) / m_wfxIn.nAvgBytesPerSec * 1000
            End Get

        End Property

        Private Sub ResetACMConversion()
            ' A zero handle means no stream is open, so there is nothing to reopen.
            If m_acmStream = 0 Then Exit Sub
            DeinitACMConversion()
            InitACMConversion(False)
        End Sub

        ''' <summary>
        ''' Converts intInLen bytes of m_btInput into m_btOutput and reports the bytes the codec
        ''' used on each side. Unused input is moved to the front of m_btInput for the next call.
        ''' </summary>
        Private Function ACMConvert(ByVal intInLen As Integer, ByVal intOutLen As Integer, ByRef intInLenUsed As Integer, ByRef intOutLenUsed As Integer, Optional ByVal blnlastConv As Boolean = False) As Boolean
            Dim hdlACMIn As GCHandle
            Dim hdlACMout As GCHandle
            Dim p As System.IntPtr

            Dim lngFlags As Integer = WinAPI_ACM.ACM_STREAMCONVERTF_BLOCKALIGN
            Dim strmConvert As New WinAPI_ACM.AcmStreamHeader

            ' Because this is an ElseIf, a stream whose first block is also its last gets only the
            ' start flag.
            If m_blnFirst Then
                lngFlags = lngFlags Or WinAPI_ACM.ACM_STREAMCONVERTF_START
            ElseIf blnlastConv Then
                lngFlags = lngFlags Or WinAPI_ACM.ACM_STREAMCONVERTF_END

            End If
            ' Both arrays are pinned so the addresses in the header stay valid while the native
            ' code reads and writes them.
            hdlACMIn = GCHandle.Alloc(m_btInput, GCHandleType.Pinned)
            hdlACMout = GCHandle.Alloc(m_btOutput, GCHandleType.Pinned)
            p = Marshal.AllocHGlobal(Marshal.SizeOf(strmConvert))

            With strmConvert
                .cbStruct = Marshal.SizeOf(strmConvert)
                .cbSrcLength = intInLen
                .cbDstLength = intOutLen
                .pbDst = hdlACMout.AddrOfPinnedObject()
                .pbSrc = hdlACMIn.AddrOfPinnedObject()
            End With

            Marshal.StructureToPtr(strmConvert, p, False)
            ' ACM needs the header in unmanaged memory and prepared before acmStreamConvert, and
            ' unprepared again afterwards on both paths.
            WinAPI_ACM.acmStreamPrepareHeader(m_acmStream, p, 0)

            m_blnFirst = False
            ' Zero is MMSYSERR_NOERROR; the header is read back to pick up the used lengths that
            ' ACM filled in.
            If 0 = WinAPI_ACM.acmStreamConvert(m_acmStream, p, lngFlags) Then
                Marshal.PtrToStructure(p, strmConvert)
                With strmConvert
                    intInLenUsed = .cbSrcLengthUsed
                    intOutLenUsed = .cbDstLengthUsed
                    m_intKeepInBuffer = .cbSrcLength - .cbSrcLengthUsed
                End With
                ' Example: with 8192 bytes offered and 8190 used, the last 2 bytes move to index
                ' 0, and FillBuffer reads new data in after them.
                If m_intKeepInBuffer > 0 Then Array.Copy(m_btInput, intInLen - m_intKeepInBuffer, m_btInput, 0, m_intKeepInBuffer)

                WinAPI_ACM.acmStreamUnprepareHeader(m_acmStream, p, 0)
                hdlACMIn.Free()
                hdlACMout.Free()
                Marshal.FreeHGlobal(p)
                Return True
            Else
                WinAPI_ACM.acmStreamUnprepareHeader(m_acmStream, p, 0)
                hdlACMIn.Free()
                hdlACMout.Free()
                Marshal.FreeHGlobal(p)
                Return False
            End If

        End Function

        Private Function FillBuffer() As Boolean
            Dim intOutPos As Integer = 0
            Dim intReadLen As Integer = 0
            Dim intSamples() As Int16
            Dim hdl As GCHandle


            ' Once ReadWAVData has reached the chunk end, the next fill clears the buffer and
            ' returns False, which ends Read.
            If m_blnEndOfStream Then
                m_intBufferLen = 0
                m_intPosInBuffer = 0
                m_btInput.Initialize()
                m_btOutput.Initialize()
                Return False
            End If

            ' Reads into the room after the leftover bytes, so the source length passed on is new
            ' bytes plus leftover.
            ReadWAVData(m_btInput, m_intKeepInBuffer, m_intInputLen - m_intKeepInBuffer, intReadLen)
            ' intReadLen is reused. It goes in as part of the source length and comes back as the
            ' bytes consumed. Passing the end flag marks this block as the last conversion; a
            ' failed conversion fails the fill.
            If Not ACMConvert(intReadLen + m_intKeepInBuffer, m_intOutputLen, intReadLen, intOutPos, m_blnEndOfStream) Then Return False

            If m_wfxOut.wBitsPerSample = 8 Then
                ReDim m_sngOutput(intOutPos - 1)
                For n As Integer = 0 To intOutPos - 1
                    ' 8-bit PCM is unsigned and centred on 128: byte 0 maps to -1, 128 to 0 and
                    ' 255 to 0.9921875.
                    m_sngOutput(n) = (m_btOutput(n) - 128) / 128
                Next
            ElseIf m_wfxOut.wBitsPerSample = 16 Then
                ReDim intSamples(intOutPos \ 2 - 1)
                hdl = GCHandle.Alloc(intSamples, GCHandleType.Pinned)
                ' The output bytes are copied into a pinned Int16 array, which reinterprets each
                ' byte pair as one signed sample.
                Marshal.Copy(m_btOutput, 0, hdl.AddrOfPinnedObject, intOutPos)
                hdl.Free()
                ReDim m_sngOutput(intOutPos \ 2 - 1)
                For n As Integer = 0 To intOutPos \ 2 - 1
                    ' Dividing by 32768 maps -32768 to exactly -1 and 32767 to just under 1.
                    m_sngOutput(n) = intSamples(n) / 32768
                Next
            End If

            ' When the output width is neither 8 nor 16, m_sngOutput is left unchanged and the old
            ' block is counted again.
            m_intBufferLen = m_sngOutput.GetUpperBound(0) + 1
            m_intPosInBuffer = 0

            Return True
        End Function

        Private Function ReadWAVData(ByRef btData() As Byte, ByVal arridx As Integer, ByVal intLen As Integer, ByRef intRead As Integer) As Boolean
            If m_clsFile Is Nothing Then Return False
            ' A position past the chunk end yields nothing and a False result.
            If m_clsFile.Position > m_cnkData.start + m_cnkData.length Then
                intRead = 0
                Return False
            End If

            If m_clsFile.Position + intLen > m_cnkData.start + m_cnkData.length Then
                ' Clips the request at the chunk end and sets the flag that makes FillBuffer send
                ' this block as the last conversion.
                intLen = (m_cnkData.start + m_cnkData.length) - m_clsFile.Position
                m_blnEndOfStream = True
            End If
            intRead = m_clsFile.Read(btData, arridx, intLen)
            Return True
        End Function

        Private Function DeinitACMConversion() As Boolean
            ' Besides closing the stream, every buffer count and the end flag are reset, so a
            ' later InitACMConversion starts from a clean state.
            WinAPI_ACM.acmStreamClose(m_acmStream, 0)
            m_acmStream = 0
            m_blnEndOfStream = False
            m_intBufferLen = 0
            m_intPosInBuffer = 0
            m_intInputLen = 0
            m_intOutputLen = 0
            m_intKeepInBuffer = 0
            Return True
        End Function

        Private Function InitACMConversion(Optional ByVal blnForce16Bit As Boolean = True) As Boolean
            Dim lngError As Integer = 0
            Dim hdlACMInput As GCHandle
            Dim hdlACMOutput As GCHandle

            ' Output keeps the input rate and channels, but the bit depth is reduced to 8 or 16,
            ' the only widths FillBuffer converts. It starts as a copy, so m_wfxIn stays as read.
            m_wfxOut = Helpers.CreateWFX(m_wfxIn.nSamplesPerSec, m_wfxIn.nChannels, m_wfxIn.wBitsPerSample)
            With m_wfxOut
                If .wBitsPerSample < 8 Then
                    .wBitsPerSample = 8
                ElseIf .wBitsPerSample > 8 Then
                    .wBitsPerSample = 16
                End If
                If blnForce16Bit Then
                    .wBitsPerSample = 16
                End If
                ' Rebuilt from the adjusted bit depth so the derived fields of the format match
                ' it.
                m_wfxOut = Helpers.CreateWFX(.nSamplesPerSec, .nChannels, .wBitsPerSample)
            End With

            ' Both formats are pinned only for the acmStreamOpen call and freed straight after.
            hdlACMInput = GCHandle.Alloc(m_wfxIn, GCHandleType.Pinned)
            hdlACMOutput = GCHandle.Alloc(m_wfxOut, GCHandleType.Pinned)

            lngError = WinAPI_ACM.acmStreamOpen(m_acmStream, 0, hdlACMInput.AddrOfPinnedObject, hdlACMOutput.AddrOfPinnedObject, 0, 0, 0, 0)

            hdlACMInput.Free()
            hdlACMOutput.Free()

            If Not lngError = 0 Then
                ' When 16-bit output is forced, no second depth is tried.
                If blnForce16Bit Then
                    Return False
                Else
                    ' Retry once with the other bit depth, its block align and byte rate made
                    ' to match, before giving up.
                    If m_wfxOut.wBitsPerSample = 16 Then
                        m_wfxOut = Helpers.CreateWFX(m_wfxOut.nSamplesPerSec, m_wfxOut.nChannels, 8)
                    ElseIf m_wfxOut.wBitsPerSample = 8 Then
                        m_wfxOut = Helpers.CreateWFX(m_wfxOut.nSamplesPerSec, m_wfxOut.nChannels, 16)
                    End If
                    hdlACMInput = GCHandle.Alloc(m_wfxIn, GCHandleType.Pinned)
                    hdlACMOutput = GCHandle.Alloc(m_wfxOut, GCHandleType.Pinned)

                    lngError = WinAPI_ACM.acmStreamOpen(m_acmStream, 0, hdlACMInput.AddrOfPinnedObject, hdlACMOutput.AddrOfPinnedObject, 0, 0, 0, 0)

                    hdlACMInput.Free()
                    hdlACMOutput.Free()

                    If Not lngError = 0 Then Return False
                End If
            End If
            ' Half a second of output: for 44.1 kHz stereo 16-bit, 176400 bytes per second gives
            ' 88200 bytes.
            m_intOutputLen = 0.5 * m_wfxOut.nAvgBytesPerSec
            ' With the destination flag, acmStreamSize turns the output size into the input bytes
            ' needed to fill it, which sizes m_btInput.
            lngError = WinAPI_ACM.acmStreamSize(m_acmStream, m_intOutputLen, m_intInputLen, WinAPI_ACM.ACM_STREAMSIZEF.ACM_STREAMSIZEF_DESTINATION)
            If Not lngError = 0 Then
                WinAPI_ACM.acmStreamClose(m_acmStream, 0)
                m_acmStream = 0
                Return False
            End If

            ReDim m_btOutput(m_intOutputLen - 1)
            ReDim m_btInput(m_intInputLen - 1)

            ' Clears the flags and the leftover count, so the first conversion after opening or
            ' reopening carries the start flag.
            m_blnEndOfStream = False
            m_blnFirst = True
            m_intKeepInBuffer = 0
            Return True

        End Function
        ''' <summary>
        ''' Returns where a chunk's payload begins in the file and how long it is, or Nothing when
        ''' the file cannot be opened or has no RIFF WAVE form or no chunk of that id.
        ''' </summary>
        Private Function GetWavChunkPos(ByVal strFile As String, ByVal strChunk As String) As WinAPI_WinMM.ChunkInfo
            Dim lngError As Integer
            Dim hWav As IntPtr
            Dim strParent As New WinAPI_WinMM.MMCKINFO
            Dim strChild As New WinAPI_WinMM.MMCKINFO
            Dim strInfo As New WinAPI_WinMM.MMIOINFO
            Dim clsItem As New WinAPI_WinMM.ChunkInfo

            hWav = WinAPI_WinMM.mmioOpen(strFile, strInfo, 0)
            If hWav = 0 Then Return Nothing

            strParent.fccType = WinAPI_WinMM.mmioStringToFOURCC("WAVE", 0)
            ' Descends into the RIFF chunk whose form type is WAVE; the child search in the next
            ' step stays inside it.
            lngError = WinAPI_WinMM.mmioDescendParent(hWav, strParent, 0, WinAPI_WinMM.MMIO_FINDRIFF)
            If Not lngError = 0 Then
                WinAPI_WinMM.mmioClose(hWav, 0)
                Return Nothing

            End If

            strChild.ckid = WinAPI_WinMM.mmioStringToFOURCC(strChunk, 0)
            lngError = WinAPI_WinMM.mmioDescend(hWav, strChild, strParent, WinAPI_WinMM.MMIO_FINDCHUNK)
            If Not lngError = 0 Then
                WinAPI_WinMM.mmioClose(hWav, 0)
                Return Nothing
            End If

            ' After mmioDescend the file sits at the chunk's data, so the current offset is the
            ' payload start.
            clsItem.start = WinAPI_WinMM.mmioSeek(hWav, 0, WinAPI_WinMM.SeekOrigin.CURRENT)
            clsItem.length = strChild.ckSize

            ' The mmio handle is closed on every return path; Open reads the file through its own
            ' stream.
            WinAPI_WinMM.mmioClose(hWav, 0)

            Return clsItem

        End Function
        Public ReadOnly Property Bitrate() As Integer Implements AudioDecoder.Bitrate
            Get
                ' Bits per second of the source data: 176400 bytes per second gives 1,411,200.
                Return m_wfxIn.nAvgBytesPerSec * 8
            End Get
        End Property

        Public ReadOnly Property Tags() As System.Collections.Generic.List(Of TagItem) Implements AudioDecoder.Tags
            Get
                ' WAV files yield no tags here; callers receive Nothing, not an empty list.
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
