' Runs the format decoders on a dedicated worker thread while showing callers the same
' AudioDecoder interface. Each public call stores its arguments in fields and goes through
' ThreadDoAction, which wakes the worker through m_hThreadEvent and blocks on m_hCallerEvent.
' ThreadProc performs the action, stores m_blnResult and signals back, so each call behaves
' synchronously for its caller. On open, ThreadProc copies the chosen decoder's properties into
' fields, so the property getters never touch the worker's decoder. SyncLock lets only one request
' be in flight at a time. The constructor starts the worker, and Dispose sends Terminate and
' closes both events.
Imports System.Threading
Imports cdripper.AudioConverter

Public Class AudioDecoderThread
    Implements AudioDecoder
    Implements IDisposable

    ''' <summary>
    ''' The request the worker carries out, passed through m_udeAction.
    ''' </summary>
    Private Enum DecoderActions
        DoNothing
        FileOpen
        FileClose
        SeekTo
        Decode
        Terminate
    End Enum

    ''' <summary>
    ''' Selects whether Position is sampled before or after each Read or Seek on the worker.
    ''' </summary>
    Enum TimeReportMode
        BeforeNextRead
        AfterNextRead
    End Enum

    ''' <summary>
    ''' Two separate manual-reset events that start unsignaled: the first wakes the worker, the
    ''' second releases the waiting caller.
    ''' </summary>
    Private m_hThreadEvent, m_hCallerEvent As New EventWaitHandle(False, EventResetMode.ManualReset)
    Private m_intSamplerate As Integer
    Private m_intChannels As Short
    Private m_intBitsPerSample As Integer
    Private m_intBitrate As Integer
    Private m_lngDuration, m_lngPosition As Long
    Private m_strFile As String
    Private m_sngBuffer As Single()
    Private m_intBufferSize, m_intBufferRead As Integer
    Private m_intSeekSeconds As Integer
    Private m_blnCanSeek, m_blnEndOfStream As Boolean
    Private m_clsTags As List(Of TagItem)
    Private m_udeTimeMode As TimeReportMode
    ''' <summary>
    ''' Serializes Open, Close, Read and Seek, so one caller's request fields are not overwritten by
    ''' another's while the worker uses them.
    ''' </summary>
    Private m_objSyncLock As New Object
    ''' <summary>
    ''' Result of the last action, written by the worker before it signals the caller.
    ''' </summary>
    Private m_blnResult As Boolean

    ''' <summary>
    ''' Owns the decoder instances, so every call into a decoder happens on this thread. It loops,
    ''' handling one request per wake, until Terminate.
    ''' </summary>
    Private Sub ThreadProc(ByVal obj As Object)
        Dim clsDecoders As New List(Of AudioDecoder)
        Dim clsInputFile As AudioDecoder = Nothing
        Dim intCount As Integer

        ' Decoders are probed in this order, and the first whose Open succeeds is kept.
        clsDecoders.Add(New DecoderOGG)
        clsDecoders.Add(New DecoderWAV)
        clsDecoders.Add(New DecoderWMF)

        Do
            'Wait until another thread tells us to do something.

            If Not WaitHandle.WaitAll(New WaitHandle() {m_hThreadEvent}, -1, False) Then
                ' A failed wait falls through to DoNothing, so the waiting caller is still
                ' released.
                m_udeAction = DecoderActions.DoNothing
            End If
            ' Manual-reset events stay set, so the event is cleared before the work starts; the
            ' next Set then marks a new request.
            m_hThreadEvent.Reset()

            'Now see what we have to do...
            Select Case m_udeAction
                Case DecoderActions.DoNothing 'do nothing

                    m_hCallerEvent.Set()

                Case DecoderActions.Terminate 'exit thread

                    ' A file still open is closed first. After the worker exits, ThreadDoAction
                    ' sends nothing, so later calls only return the last stored result.
                    If Not clsInputFile Is Nothing Then clsInputFile.Close()
                    m_hCallerEvent.Set()

                    Exit Do

                Case DecoderActions.FileOpen 'Try to open the file...

                    m_blnResult = False
                    For intCount = 0 To clsDecoders.Count - 1
                        If clsDecoders(intCount).Open(m_strFile) Then
                            clsInputFile = clsDecoders(intCount)

                            ' Snapshot of the opened decoder's properties, read later by the
                            ' getters on the caller's thread.
                            m_lngPosition = clsInputFile.Position
                            m_lngDuration = clsInputFile.Length
                            m_intSamplerate = clsInputFile.Samplerate
                            m_intChannels = clsInputFile.Channels
                            m_intBitrate = clsInputFile.Bitrate
                            m_intBitsPerSample = clsInputFile.BitsPerSample
                            m_blnCanSeek = clsInputFile.CanSeek
                            m_blnEndOfStream = clsInputFile.EndOfStream
                            m_clsTags = clsInputFile.Tags

                            m_blnResult = True

                            Exit For
                        End If
                    Next intCount

                    m_hCallerEvent.Set()

                Case DecoderActions.FileClose 'Close the file

                    If Not clsInputFile Is Nothing Then
                        m_blnResult = clsInputFile.Close()

                        ' Fields go back to "no file" values, so the getters stop reporting the
                        ' closed file.
                        m_intSamplerate = 0
                        m_intChannels = 0
                        m_intBitsPerSample = 0
                        m_blnCanSeek = False
                        m_intBitrate = 0
                        m_lngPosition = 0
                        m_lngDuration = 0
                        m_blnEndOfStream = False
                        m_clsTags = Nothing

                        clsInputFile = Nothing
                    Else
                        m_blnResult = False
                    End If

                    m_hCallerEvent.Set()

                Case DecoderActions.Decode 'Decode a buffer of data

                    If Not clsInputFile Is Nothing Then
                        'Report position before the next read?
                        If m_udeTimeMode = TimeReportMode.BeforeNextRead Then
                            m_lngPosition = clsInputFile.Position
                        End If

                        ' m_sngBuffer is the caller's array, passed on ByRef; if the decoder
                        ' replaces it, Read hands the new array back.
                        m_blnResult = clsInputFile.Read(m_sngBuffer, m_intBufferSize, m_intBufferRead)

                        'Report position after the next read?
                        If m_udeTimeMode = TimeReportMode.AfterNextRead Then
                            m_lngPosition = clsInputFile.Position
                        End If

                        ' EndOfStream is refreshed after each read, open and seek.
                        m_blnEndOfStream = clsInputFile.EndOfStream
                    Else
                        m_blnResult = False
                    End If

                    m_hCallerEvent.Set()

                Case DecoderActions.SeekTo 'Seek to Time Position

                    If Not clsInputFile Is Nothing Then
                        'Report position before the next read?
                        If m_udeTimeMode = TimeReportMode.BeforeNextRead Then
                            m_lngPosition = clsInputFile.Position
                        End If

                        ' With BeforeNextRead, Position keeps the point before the seek until the
                        ' next Decode refreshes it.
                        m_blnResult = clsInputFile.Seek(m_intSeekSeconds)
                        m_blnEndOfStream = clsInputFile.EndOfStream

                        'Report position after the next read?
                        If m_udeTimeMode = TimeReportMode.AfterNextRead Then
                            m_lngPosition = clsInputFile.Position
                        End If
                    Else
                        m_blnResult = False
                    End If

                    m_hCallerEvent.Set()
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' With BeforeNextRead, Position after a Read shows where that read began; with AfterNextRead,
    ''' it shows where the read ended.
    ''' </summary>
    Public Property PositionReportMode() As TimeReportMode
        Get
            Return m_udeTimeMode
        End Get
        Set(ByVal value As TimeReportMode)
            m_udeTimeMode = value
        End Set
    End Property


    ReadOnly Property Tags() As System.Collections.Generic.List(Of TagItem) Implements AudioDecoder.Tags
        Get
            Return m_clsTags
        End Get
    End Property

    ReadOnly Property Samplerate() As Integer Implements AudioDecoder.Samplerate
        Get
            Return m_intSamplerate
        End Get
    End Property

    ReadOnly Property Bitrate() As Integer Implements AudioDecoder.Bitrate
        Get
            Return m_intBitrate
        End Get
    End Property

    ReadOnly Property BitsPerSample() As Integer Implements AudioDecoder.BitsPerSample
        Get
            Return m_intBitsPerSample
        End Get
    End Property

    ReadOnly Property CanSeek() As Boolean Implements AudioDecoder.CanSeek
        Get
            Return m_blnCanSeek
        End Get
    End Property

    ReadOnly Property Channels() As Short Implements AudioDecoder.Channels
        Get
            Return m_intChannels
        End Get
    End Property

    ReadOnly Property EndOfStream() As Boolean Implements AudioDecoder.EndOfStream
        Get
            Return m_blnEndOfStream
        End Get
    End Property

    ReadOnly Property Extensions() As String() Implements AudioDecoder.Extensions
        Get
            Return New String() {"*"}
        End Get
    End Property

    ReadOnly Property Length() As Long Implements AudioDecoder.Length
        Get
            Return m_lngDuration
        End Get
    End Property

    ReadOnly Property Position() As Long Implements AudioDecoder.Position
        Get
            Return m_lngPosition
        End Get
    End Property

    Public Function Close() As Boolean Implements AudioDecoder.Close
        SyncLock m_objSyncLock
            ThreadDoAction(DecoderActions.FileClose)

            Return m_blnResult
        End SyncLock
    End Function

    Public Function Open(ByVal strSource As String) As Boolean Implements AudioDecoder.Open
        SyncLock m_objSyncLock
            m_strFile = strSource
            ThreadDoAction(DecoderActions.FileOpen)

            Return m_blnResult
        End SyncLock
    End Function

    ''' <summary>
    ''' The caller's array and count go to the worker through fields. The array is copied back
    ''' because the decoder may replace it through its ByRef parameter.
    ''' </summary>
    Public Function Read(ByRef sngBuffer() As Single, ByVal intSamples As Integer, ByRef intSamplesRead As Integer) As Boolean Implements AudioDecoder.Read
        SyncLock m_objSyncLock
            m_sngBuffer = sngBuffer
            m_intBufferSize = intSamples

            ThreadDoAction(DecoderActions.Decode)

            sngBuffer = m_sngBuffer
            intSamplesRead = m_intBufferRead

            Return m_blnResult
        End SyncLock

    End Function

    Public Function Seek(ByVal seconds As Integer) As Boolean Implements AudioDecoder.Seek
        SyncLock m_objSyncLock
            m_intSeekSeconds = seconds

            ThreadDoAction(DecoderActions.SeekTo)

            Return m_blnResult
        End SyncLock
    End Function


    ''' <summary>
    ''' Created in New; while Nothing, ThreadDoAction sends nothing.
    ''' </summary>
    Dim m_clsThread As Thread
    ''' <summary>
    ''' Written by the caller before m_hThreadEvent is set and read by the worker after it wakes.
    ''' </summary>
    Dim m_udeAction As DecoderActions = DecoderActions.DoNothing

    ''' <summary>
    ''' If the worker is neither waiting nor running, e.g. after Terminate, nothing is sent and
    ''' m_blnResult keeps its last value. The caller event is cleared before the worker is woken, so
    ''' a stale signal cannot release the wait early. With WaitForReturn False, it returns at once
    ''' and does not wait for a result.
    ''' </summary>
    Private Sub ThreadDoAction(ByVal action As DecoderActions, Optional ByVal WaitForReturn As Boolean = True)
        If m_clsThread Is Nothing Then Exit Sub

        If Not m_clsThread.ThreadState = ThreadState.WaitSleepJoin Then
            If Not m_clsThread.ThreadState = ThreadState.Running Then Exit Sub
        End If

        m_udeAction = action

        m_hCallerEvent.Reset()
        m_hThreadEvent.Set()

        If WaitForReturn Then
            m_hCallerEvent.WaitOne(-1, False)

            m_hCallerEvent.Reset()
        End If
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose, so later calls skip the Terminate and do not close the events
    ''' again.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Stops the worker thread, then releases its two events. disposedValue keeps a second
            ' Dispose from sending another Terminate.
            ThreadDoAction(DecoderActions.Terminate)
            m_hThreadEvent.Close()
            m_hCallerEvent.Close()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' The worker starts at once at highest priority and waits on m_hThreadEvent until the first
    ''' request.
    ''' </summary>
    Public Sub New()
        m_clsThread = New Thread(AddressOf ThreadProc)
        m_clsThread.Priority = ThreadPriority.Highest

        m_clsThread.Start()
    End Sub
End Class
