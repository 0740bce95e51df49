Namespace AudioConverter
''' <summary>
''' A decoder opens a file and reads it as interleaved float samples (-1..1). Length and Position
''' are in milliseconds.
''' </summary>
Public Interface AudioDecoder
    Function Open(ByVal src As String) As Boolean
    Function Close() As Boolean
    Function Read(ByRef buffer() As Single, ByVal samples As Integer, ByRef samplesRead As Integer) As Boolean
    Function Seek(ByVal seconds As Integer) As Boolean
    ReadOnly Property Samplerate() As Integer
    ReadOnly Property BitsPerSample() As Integer
    ReadOnly Property CanSeek() As Boolean
    ReadOnly Property Channels() As Short
    ReadOnly Property EndOfStream() As Boolean
    ReadOnly Property Extensions() As String()
    ReadOnly Property Length() As Long
    ReadOnly Property Position() As Long
    ReadOnly Property Bitrate() As Integer
    ReadOnly Property Tags() As List(Of TagItem)
End Interface
End Namespace
