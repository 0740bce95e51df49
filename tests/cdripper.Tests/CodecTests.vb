''' <summary>
''' The encoders on Debian's LAME and Vorbis libraries, and decoding through AudioDecoderThread.
''' </summary>
Public Class CodecTests
    Implements IDisposable

    Private m_files As New List(Of String)

    Private Function TempFile() As String
        m_files.Add(IO.Path.GetTempFileName())
        Return m_files(m_files.Count - 1)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_files.ForEach(AddressOf IO.File.Delete)
    End Sub

    ''' <summary>
    ''' One second of stereo at 44.1 kHz: 440 Hz left, 660 Hz right.
    ''' </summary>
    Private Shared Function Tone() As Single()
        Dim s(88199) As Single
        For i As Integer = 0 To s.Length - 1
            s(i) = 0.5 * Math.Sin(2 * Math.PI * (440 + 220 * (i Mod 2)) * (i \ 2) / 44100)
        Next
        Return s
    End Function

    Private Shared Function Tags() As List(Of TagItem)
        Return New List(Of TagItem) From {New TagItem("artist", "Tester"), New TagItem("album", "Tones"), New TagItem("title", "Sine")}
    End Function

    Private Shared Function ReadAll(ByVal dec As AudioDecoder) As List(Of Single)
        Dim all As New List(Of Single), buf(4095) As Single, n As Integer, ok As Boolean
        Do
            ok = dec.Read(buf, buf.Length, n)
            For i As Integer = 0 To n - 1
                all.Add(buf(i))
            Next
        Loop While ok
        Return all
    End Function

    <Fact>
    Public Sub Mp3FileEndsWithTheTagReadID3v1ReadsBack()
        Dim file As String = TempFile()
        Dim enc As New EncoderMP3
        Assert.True(enc.Init(44100, 2, file, Tags()))
        Assert.True(enc.Encode(Tone(), 88200, 0))
        Assert.True(enc.Close())

        ' LAME's VBR header frame comes first: its frame count less the encoder delay and padding in
        ' its LAME tag is the second of samples encoded.
        Dim b() As Byte = IO.File.ReadAllBytes(file)
        Dim x As Integer = Text.Encoding.ASCII.GetString(b, 0, 64).IndexOf("Xing")
        Dim l As Integer = Text.Encoding.ASCII.GetString(b, 0, 400).IndexOf("LAME")
        Assert.InRange(x, 1, l)
        Dim dp As Integer = CInt(b(l + 21)) << 16 Or CInt(b(l + 22)) << 8 Or b(l + 23)
        Assert.Equal(44100, Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(b, x + 8)) * 1152 - (dp >> 12) - (dp And &HFFF))
        ' The fields come back with the tag block's zero padding, also while a player reads the file.
        Using IO.File.Open(file, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Assert.Equal({"Title=Sine", "Artist=Tester", "Album=Tones"},
                         TagReader.ReadID3v1(file).ConvertAll(Function(t) t.Name & "=" & t.Value.TrimEnd(ChrW(0))).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FileWithoutTagBlockGivesNothing()
        Dim file As String = TempFile()
        IO.File.WriteAllBytes(file, New Byte(199) {})
        Assert.Null(TagReader.ReadID3v1(file))
    End Sub

    <Fact>
    Public Sub EncodersRefuseZeroOrThreeChannels()
        For Each enc As AudioEncoder In {New EncoderMP3, New EncoderOGG}
            Assert.False(enc.Init(44100, 0, TempFile(), Nothing))
            Assert.False(enc.Init(44100, 3, TempFile(), Nothing))
        Next
        ' A bitrate Vorbis cannot set up fails Init and leaves nothing open for Close.
        Dim ogg As New EncoderOGG With {.Mode = EncoderOGG.OggEncoderMode.Bitrate, .BitrateMin = 1, .BitrateMax = 1, .BitrateNominal = 1}
        Assert.False(ogg.Init(44100, 2, TempFile(), Nothing))
        Assert.False(ogg.Close())
    End Sub

    <Fact>
    Public Sub OggFileDecodesWithItsComments()
        ' Quality mode, and bitrate mode in bits per second as the form sets it.
        For Each mode In {EncoderOGG.OggEncoderMode.Quality, EncoderOGG.OggEncoderMode.Bitrate}
            Dim file As String = TempFile()
            Dim enc As New EncoderOGG With {.Mode = mode, .BitrateMin = 128000, .BitrateMax = 128000}
            Dim src() As Single = Tone()
            Assert.True(enc.Init(44100, 2, file, Tags()))
            Assert.True(enc.Encode(src, src.Length, 0))
            Assert.True(enc.Close())

            Using dec As New AudioDecoderThread
                Assert.True(dec.Open(file))
                Assert.Equal(44100, dec.Samplerate)
                Assert.Equal(2S, dec.Channels)
                Assert.Equal(1000L, dec.Length)
                Assert.Equal({"artist=Tester", "album=Tones", "title=Sine"}, dec.Tags.ConvertAll(Function(t) t.Name & "=" & t.Value).ToArray())
                Dim got = ReadAll(dec)
                Assert.Equal(src.Length, got.Count)
                ' Lossy: the error has less than a hundredth of the signal's energy.
                Dim err As Double = 0
                For i As Integer = 0 To src.Length - 1
                    err += (got(i) - src(i)) ^ 2
                Next
                Assert.InRange(err, 0, 0.01 * 0.125 * src.Length)
                ' At the end, a seek back or opening the file again starts the stream anew.
                Assert.True(dec.EndOfStream)
                Assert.True(dec.Seek(0))
                Assert.False(dec.EndOfStream)
                ReadAll(dec)
                dec.Close()
                Assert.True(dec.Open(file))
                Assert.False(dec.EndOfStream)
                dec.Close()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub DecoderThreadReadsWavFilesExactly()
        ' Two seconds each: 16-bit mono at 8000 Hz, 8-bit stereo at 11025 Hz.
        For Each fmt In {New Integer() {8000, 1, 16}, New Integer() {11025, 2, 8}}
            Dim n As Integer = 2 * fmt(0) * fmt(1), bytes As Integer = fmt(2) \ 8
            Dim data(n * bytes - 1) As Byte, expected(n - 1) As Single
            For i As Integer = 0 To n - 1
                If bytes = 1 Then
                    data(i) = CByte(i Mod 256)
                    expected(i) = (data(i) - 128) / 128
                Else
                    Dim s As Short = CShort((i * 77) Mod 65536 - 32768)
                    BitConverter.GetBytes(s).CopyTo(data, 2 * i)
                    expected(i) = s / 32768
                End If
            Next
            Dim file As String = TempFile()
            Using w As New IO.BinaryWriter(IO.File.Create(file))
                w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + data.Length)
                w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16) : w.Write(1S) : w.Write(CShort(fmt(1)))
                w.Write(fmt(0)) : w.Write(fmt(0) * fmt(1) * bytes) : w.Write(CShort(fmt(1) * bytes)) : w.Write(CShort(fmt(2)))
                w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(data.Length) : w.Write(data)
            End Using

            Using dec As New AudioDecoderThread
                Assert.True(dec.Open(file))
                Assert.Equal(fmt(0), dec.Samplerate)
                Assert.Equal(CShort(fmt(1)), dec.Channels)
                Assert.Equal(fmt(2), dec.BitsPerSample)
                Assert.Equal(2000L, dec.Length)
                Assert.Equal(expected, ReadAll(dec).ToArray())
                ' From one second on, the second half.
                Dim half(n \ 2 - 1) As Single
                Array.Copy(expected, n \ 2, half, 0, n \ 2)
                Assert.True(dec.Seek(1))
                Assert.Equal(half, ReadAll(dec).ToArray())
                dec.Close()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub DecoderThreadOpensNoFileThatIsNeither()
        Dim file As String = TempFile()
        IO.File.WriteAllText(file, "neither Ogg Vorbis nor a WAV file")
        Using dec As New AudioDecoderThread
            Assert.False(dec.Open(file))
        End Using
    End Sub
End Class
