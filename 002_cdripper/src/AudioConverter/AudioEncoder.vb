Namespace AudioConverter
''' <summary>
''' An encoder takes interleaved float samples (-1..1) and writes them to a file: Init opens it,
''' Encode adds samples, Close finishes it.
''' </summary>
Public Interface AudioEncoder
    Property ConfigString() As String
    ReadOnly Property Extensions() As String()
    ReadOnly Property OptimalBufferSize() As Integer
    Function Init(ByVal samplerate As Integer, ByVal channels As Short, ByVal file As String, ByVal tags As List(Of TagItem)) As Boolean
    Function Encode(ByVal buffer_samples() As Single, ByVal buffer_len As Integer, ByRef buffer_used As Integer) As Boolean
    Function Close() As Boolean
End Interface
End Namespace
