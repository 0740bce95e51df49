Public Module AudioTagging

    ''' <summary>
    ''' Represents the metainformation for a track.
    ''' </summary>
    Public Structure TrackInfo
        ''' <summary>
        ''' A Structure, so passing it ByVal copies it; edits reach a caller only through a ByRef
        ''' parameter.
        ''' </summary>
        Public Artist, Album, Title As String
        Public Sub New(ByVal artistn As String, ByVal albumn As String, ByVal titlen As String)
            Artist = artistn
            Album = albumn
            Title = titlen
        End Sub
    End Structure

End Module
