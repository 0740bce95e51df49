''' <summary>
''' What cdripper does: the track list from a TOC (positions, lengths, types), the sector arithmetic
''' of a rip, the WAV file it writes, WMA without Windows Media, and the tag editor.
''' </summary>
Public Class RipperTests
    ''' <summary>
    ''' A TOC buffer: the 4-byte header (length of the rest, then two bytes) and the descriptors.
    ''' </summary>
    Private Shared Function Toc(ByVal b3 As Byte, ByVal b4 As Byte, ParamArray descriptors()() As Byte) As Byte()
        ' Toc collects the descriptors first so their total size is known before the four-byte
        ' header is put in front of them.
        Dim lst As New List(Of Byte)
        For Each d In descriptors
            lst.AddRange(d)
        Next
        ' The length field is big-endian and counts the descriptors plus the two bytes b3 and b4.
        ' For example, five 11-byte descriptors give 55 + 2 = 57, which is written as bytes 0 and
        ' 57.
        lst.InsertRange(0, New Byte() {CByte((lst.Count + 2) >> 8), CByte((lst.Count + 2) And 255), b3, b4})
        Return lst.ToArray()
    End Function

    ''' <summary>
    ''' A full-TOC descriptor of session 1: POINT and its PMIN:PSEC:PFRAME.
    ''' </summary>
    Private Shared Function Full(ByVal control As Byte, ByVal point As Byte, ByVal m As Byte, ByVal s As Byte, ByVal f As Byte) As Byte()
        ' Byte 0 holds session 1. Byte 1 puts ADR 1 in the high nibble and control in the low
        ' nibble. Byte 3 is POINT, and bytes 8 to 10 are PMIN, PSEC and PFRAME.
        Return New Byte() {1, CByte(&H10 Or control), 0, point, 0, 0, 0, 0, m, s, f}
    End Function

    <Fact>
    Public Sub FullTocListsTracksUpToTheLeadOut()
        ' A0, A1 and A2 give the first track, the last track and the lead-out at 5:00:00. Track 1
        ' sits at 0:02:00 (LBA 0). Track 2 sits at 3:00:00 (13500 − 150 = 13350), and control 4
        ' marks it as data. The lead-out gives 22500 − 150 = 22350.
        Dim buffer = Toc(1, 1, Full(0, &HA0, 1, 0, 0), Full(0, &HA1, 2, 0, 0), Full(0, &HA2, 5, 0, 0),
                         Full(0, 1, 0, 2, 0), Full(4, 2, 3, 0, 0))
        Dim tracks = Commands.TocGetFull(Nothing, buffer)

        Assert.Equal(2, tracks.Count)
        Assert.Equal(1, tracks(0).Track)
        Assert.Equal(0, tracks(0).Start.ToLBA())
        Assert.Equal(13350, tracks(0).End.ToLBA())
        Assert.Equal(Commands.TrackType.Audio, tracks(0).Type)
        ' The length column: 13350 frames are 2 min 58 s.
        Assert.Equal("02:58:00", CStr(tracks(0).End - tracks(0).Start))
        Assert.Equal(tracks(0).End, tracks(1).Start)
        Assert.Equal(22350, tracks(1).End.ToLBA())
        Assert.Equal(Commands.TrackType.Data, tracks(1).Type)
        Assert.Equal(1, tracks(1).Mode)
    End Sub

    <Fact>
    Public Sub FormattedTocEndsEachTrackAtTheNextDescriptor()
        ' Formatted descriptors are 8 bytes long, with a four-byte address whose last three bytes
        ' are M:S:F. Track 2 starts at 1:00:00, which is LBA 4350. Lead-out AA sits at 2:00:32,
        ' which is LBA 8882, so track 2 is 8882 − 4350 = 4532 frames long.
        Dim buffer = Toc(1, 2, New Byte() {0, &H10, 1, 0, 0, 0, 2, 0}, New Byte() {0, &H10, 2, 0, 0, 1, 0, 0},
                         New Byte() {0, &H10, &HAA, 0, 0, 2, 0, 32})
        Dim tracks = Commands.TocGetFormated(Nothing, buffer, Commands.TimeFormat.msf)

        Assert.Equal(2, tracks.Count)
        Assert.Equal(0, tracks(0).Start.ToLBA())
        Assert.Equal(4350, tracks(0).End.ToLBA())
        Assert.Equal(2, tracks(1).Track)
        Assert.Equal(4500 + 32, CInt(tracks(1).End - tracks(1).Start))
    End Sub

    <Fact>
    Public Sub RipChunksStopAtTheTrackEnd()
        ' RipTrack reads `max` sectors at a time and shortens the last read to the end.
        Dim pos As Msf = Msf.FromMsf(0, 2, 0)
        Dim [end] As Msf = pos + 100
        Dim reads As New List(Of Integer)

        Do
            ' The next position is compared with the end before reading. After 81 sectors, 81 + 27
            ' goes past 100, so the last read takes the remaining 19.
            Dim read As Integer = If(pos + 27 > [end], [end] - pos, 27)
            reads.Add(read)
            pos += read
        Loop Until pos >= [end]

        Assert.Equal(New Integer() {27, 27, 27, 19}, reads.ToArray())
        ' The span between end and start must come to exactly the 100 sectors that the reads add
        ' up to.
        Assert.Equal(100, ([end] - Msf.FromMsf(0, 2, 0)).ToLBA())
    End Sub

    <Fact>
    Public Sub WavEncoderWritesHeaderAndSamples()
        Dim file As String = IO.Path.GetTempFileName()
        Dim enc As New EncoderWAV
        Try
            Assert.True(enc.Init(44100, 2, file, Nothing))
            ' Samples beyond full scale are clipped to it.
            Assert.True(enc.Encode(New Single() {0.5, -0.5, 1, -1, 1.01, -1.01}, 6, 0))
            enc.Close()

            Dim b = IO.File.ReadAllBytes(file)
            ' The file is a 44-byte header plus six 16-bit samples, 12 bytes in all.
            Assert.Equal(56, b.Length)
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(b, 0, 4))
            ' The RIFF size leaves out its own 8-byte chunk header: 56 − 8 = 48.
            Assert.Equal(48, BitConverter.ToInt32(b, 4))
            Assert.Equal("WAVEfmt ", Text.Encoding.ASCII.GetString(b, 8, 8))
            Assert.Equal(2, BitConverter.ToInt16(b, 22))
            Assert.Equal(44100, BitConverter.ToInt32(b, 24))
            ' The byte rate is 44100 × 2 channels × 2 bytes = 176400.
            Assert.Equal(176400, BitConverter.ToInt32(b, 28))
            Assert.Equal(16, BitConverter.ToInt16(b, 34))
            Assert.Equal("data", Text.Encoding.ASCII.GetString(b, 36, 4))
            Assert.Equal(12, BitConverter.ToInt32(b, 40))
            ' Scaling is by 32767: 0.5 gives 16383.5, which is stored as 16384. Full scale gives
            ' ±32767, never −32768.
            Assert.Equal(16384, BitConverter.ToInt16(b, 44))
            Assert.Equal(-16384, BitConverter.ToInt16(b, 46))
            Assert.Equal(32767, BitConverter.ToInt16(b, 48))
            Assert.Equal(-32767, BitConverter.ToInt16(b, 50))
            Assert.Equal(32767, BitConverter.ToInt16(b, 52))
            Assert.Equal(-32767, BitConverter.ToInt16(b, 54))
        Finally
            ' The file is deleted in Finally, so a failed assertion does not leave it behind.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub TagEditorOkWritesTheEditsBackToTheTrack()
        Dim item As New TrackInfo("Neuer Artist", "Neues Album", "Titel")
        Dim editor As New frmTagEditor
        ' ShowDialog blocks the test. This timer runs on the dialog's message loop while the
        ' dialog is modal, edits the artist field and clicks OK.
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' The timer is stopped first so the edit and the click happen
                                   ' only once.
                                   timer.Stop()
                                   editor.Controls.Find("txtArtist", True)(0).Text = "The Band"
                                   CType(editor.Controls.Find("OK_Button", True)(0), Windows.Forms.Button).PerformClick()
                               End Sub
        timer.Start()
        Assert.Equal(Windows.Forms.DialogResult.OK, editor.ShowDialog(Nothing, item))
        Assert.Equal({"The Band", "Neues Album", "Titel"}, {item.Artist, item.Album, item.Title})
    End Sub

    <Fact>
    Public Sub WmaWithoutWindowsMediaHasNoCodecAndDoesNotStart()
        Dim enc As New EncoderWMA
        ' The path is fixed so that, after a refused Init, the test can check that no file was
        ' created there.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cdripper-test.wma")

        ' With no codecs, the index −1 gives no formats and selecting a format fails.
        Assert.Equal(0, enc.CodecCount)
        Assert.Equal(0, enc.CodecFormatCount(-1))
        Assert.False(enc.SelectFormat(-1, -1))
        Assert.False(enc.Init(44100, 2, file, Nothing))
        Assert.False(IO.File.Exists(file))
    End Sub
End Class
