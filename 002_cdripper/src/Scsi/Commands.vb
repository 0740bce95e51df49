Namespace Scsi
''' <summary>
''' The MMC commands the ripper sends (INQUIRY, TEST UNIT READY, READ TOC, READ CD), built as CDBs
''' and run on the drive selected in Spti, and the parsing of the TOC they return.
''' </summary>
Public Class Commands
    ''' <summary>
    ''' READ TOC formats: 0 lists the tracks and the lead-out, 2 is the raw (full) TOC of every
    ''' session.
    ''' </summary>
    Public Enum TocFormat As Byte
        FormatedToc = 0
        FullToc = 2
    End Enum

    Public Enum TimeFormat
        lba = 0
        msf = 1
    End Enum

    Public Enum TrackType
        Audio
        Data
    End Enum

    ''' <summary>
    ''' Byte 9 of READ CD. Raw: sync, headers, user data and EDC/ECC, the whole 2352-byte sector.
    ''' </summary>
    Public Enum ReadCDFlags As Byte
        Raw = &HF8
    End Enum

    Public Class ScsiInquiryResult
        Public Vendor As String
        Public Product As String
        Public Revision As String
    End Class

    ''' <summary>
    ''' A track from Start up to (not including) End. Mode is 1 or 2 for a data track, 0 for audio.
    ''' </summary>
    Public Class ScsiTocTrack
        Public Track As Integer
        Public Start As Msf
        Public [End] As Msf
        Public Type As TrackType
        Public Mode As Integer
    End Class

    ''' <summary>
    ''' Runs a command whose data, if any, comes into buffer.
    ''' </summary>
    Private Shared Function Execute(ByVal dev As Spti, ByVal cdb() As Byte, ByVal buffer() As Byte) As Spti.ScsiStatus
        Dim hdl As GCHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        Try
            Return dev.Execute(cdb, Spti.DataDirection.DataIn, hdl.AddrOfPinnedObject(), buffer.Length)
        Finally
            hdl.Free()
        End Try
    End Function

    ''' <summary>
    ''' Fills result with the drive's vendor, product and revision, without the padding spaces.
    ''' </summary>
    Public Shared Function Inquiry(ByVal dev As Spti, ByVal result As ScsiInquiryResult) As Spti.ScsiStatus
        Dim data(35) As Byte
        Dim status As Spti.ScsiStatus = Execute(dev, New Byte() {&H12, 0, 0, 0, CByte(data.Length), 0}, data)

        If status = Spti.ScsiStatus.Good Then
            result.Vendor = Text.Encoding.ASCII.GetString(data, 8, 8).Trim()
            result.Product = Text.Encoding.ASCII.GetString(data, 16, 16).Trim()
            result.Revision = Text.Encoding.ASCII.GetString(data, 32, 4).Trim()
        End If

        Return status
    End Function

    ''' <summary>
    ''' Good when a disc can be read; otherwise Spti's sense data tells why (e.g. NotReady/NoMedia).
    ''' </summary>
    Public Shared Function TestUnitReady(ByVal dev As Spti) As Spti.ScsiStatus
        Return dev.Execute(New Byte() {0, 0, 0, 0, 0, 0}, Spti.DataDirection.Unspecified, IntPtr.Zero, 0)
    End Function

    ''' <summary>
    ''' Reads the TOC from track (or session) `track` on into buffer: first its 4-byte header, whose
    ''' first two bytes give the length of the rest, then the whole of it.
    ''' </summary>
    Public Shared Function ReadTOC(ByVal dev As Spti, ByVal time As TimeFormat, ByVal format As TocFormat, ByVal track As Byte, ByRef buffer() As Byte) As Spti.ScsiStatus
        Dim header(3) As Byte
        Dim status As Spti.ScsiStatus = Execute(dev, TocCdb(time, format, track, header.Length), header)

        If status <> Spti.ScsiStatus.Good Then Return status

        ReDim buffer(header(0) * 256 + header(1) + 2 - 1)
        Return Execute(dev, TocCdb(time, format, track, buffer.Length), buffer)
    End Function

    Private Shared Function TocCdb(ByVal time As TimeFormat, ByVal format As TocFormat, ByVal track As Byte, ByVal length As Integer) As Byte()
        Return New Byte() {&H43, If(time = TimeFormat.msf, 2, 0), format, 0, 0, 0, track, CByte(length >> 8), CByte(length And &HFF), 0}
    End Function

    ''' <summary>
    ''' The tracks of a full TOC (format 2). After the 4-byte header come 11-byte descriptors:
    ''' session, ADR/control, TNO, POINT, ATIME (3), zero, PMIN, PSEC, PFRAME. POINT 1-99 is a track
    ''' starting at PMIN:PSEC:PFRAME; A0 gives the disc type in PSEC, A2 the session's lead-out.
    ''' A track ends where the next one of its session starts, the last one at the lead-out.
    ''' </summary>
    Public Shared Function TocGetFull(ByVal dev As Spti, ByVal buffer() As Byte) As List(Of ScsiTocTrack)
        Dim lst As New List(Of ScsiTocTrack)
        Dim sessions As New List(Of Integer)
        Dim leadOuts As New Dictionary(Of Integer, Msf)
        Dim mode As Integer = 1
        Dim length As Integer = buffer(0) * 256 + buffer(1) + 2

        For i As Integer = 4 To length - 11 Step 11
            Dim pos As Msf = Msf.FromMsf(buffer(i + 8), buffer(i + 9), buffer(i + 10))

            Select Case buffer(i + 3)
                Case 1 To 99
                    Dim t As New ScsiTocTrack
                    t.Track = buffer(i + 3)
                    t.Start = pos
                    ' Control bit 2 marks a data track.
                    If (buffer(i + 1) And 4) <> 0 Then
                        t.Type = TrackType.Data
                        t.Mode = mode
                    End If
                    lst.Add(t)
                    sessions.Add(buffer(i))
                Case &HA0
                    ' Disc type &H20 is CD-ROM XA, whose data tracks are mode 2.
                    mode = If(buffer(i + 9) = &H20, 2, 1)
                Case &HA2
                    leadOuts(buffer(i)) = pos
            End Select
        Next

        For n As Integer = 0 To lst.Count - 1
            If n < lst.Count - 1 AndAlso sessions(n) = sessions(n + 1) Then
                lst(n).End = lst(n + 1).Start
            Else
                lst(n).End = leadOuts(sessions(n))
            End If
        Next

        Return lst
    End Function

    ''' <summary>
    ''' The tracks of a formatted TOC (format 0). After the 4-byte header come 8-byte descriptors:
    ''' reserved, ADR/control, track number, reserved, address (0 M S F, or a big-endian LBA). Track
    ''' &amp;HAA is the lead-out; each track ends where the next descriptor starts.
    ''' </summary>
    Public Shared Function TocGetFormated(ByVal dev As Spti, ByVal buffer() As Byte, ByVal time As TimeFormat) As List(Of ScsiTocTrack)
        Dim lst As New List(Of ScsiTocTrack)
        Dim length As Integer = buffer(0) * 256 + buffer(1) + 2

        For i As Integer = 4 To length - 8 Step 8
            Dim pos As Msf

            If time = TimeFormat.msf Then
                pos = Msf.FromMsf(buffer(i + 5), buffer(i + 6), buffer(i + 7))
            Else
                pos = New Msf(buffer(i + 4) << 24 Or buffer(i + 5) << 16 Or buffer(i + 6) << 8 Or buffer(i + 7))
            End If

            If lst.Count > 0 Then lst(lst.Count - 1).End = pos

            If buffer(i + 2) <> &HAA Then
                Dim t As New ScsiTocTrack
                t.Track = buffer(i + 2)
                t.Start = pos
                If (buffer(i + 1) And 4) <> 0 Then
                    t.Type = TrackType.Data
                    t.Mode = 1
                End If
                lst.Add(t)
            End If
        Next

        Return lst
    End Function

    ''' <summary>
    ''' READ CD of `sectors` sectors from start into buffer (bytes long, 2352 per raw sector).
    ''' </summary>
    Public Shared Function ReadCD(ByVal dev As Spti, ByVal start As Msf, ByVal sectors As Integer, ByVal flags As ReadCDFlags, ByVal buffer As IntPtr, ByVal bytes As Integer) As Spti.ScsiStatus
        Dim lba As Integer = start.ToLBA()
        Dim cdb() As Byte = {&HBE, 0, CByte((lba >> 24) And &HFF), CByte((lba >> 16) And &HFF), CByte((lba >> 8) And &HFF), CByte(lba And &HFF), _
                             CByte((sectors >> 16) And &HFF), CByte((sectors >> 8) And &HFF), CByte(sectors And &HFF), flags, 0, 0}

        Return dev.Execute(cdb, Spti.DataDirection.DataIn, buffer, bytes)
    End Function
End Class
End Namespace
