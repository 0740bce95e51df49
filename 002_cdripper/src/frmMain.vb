' Main window of a CD ripper: it lists the optical drives, reads the table of contents of the
' chosen disc and rips checked tracks through one of four encoders. m_lstTOC, m_lstTags and the
' ListView rows are filled together in the device handler and share one index per track;
' DisplayTrackTag, the tag editor and the rip loop all rely on that. cmdRip_Click configures the
' chosen encoder and calls RipTrack per checked row. RipTrack reads raw sectors in chunks,
' converts them to floats and feeds the encoder. m_blnCancel is set by the cancel button and is
' polled by both loops.
Imports cdripper.AudioConverter
Public Class frmMain
    ''' <summary>
    ''' The one device object is shared by every SCSI command here; SelectDevice changes its target
    ''' for all later calls.
    ''' </summary>
    Private m_clsDevice As New Scsi.Spti
    Private m_lstTOC As New List(Of Cdripper.Scsi.Commands.ScsiTocTrack)
    Private m_lstTags As New List(Of AudioTagging.TrackInfo)

    Private m_clsEncWAV As New EncoderWAV
    Private m_clsEncMP3 As New EncoderMP3
    Private m_clsEncWMA As New EncoderWMA
    Private m_clsEncOGG As New EncoderOGG
    ''' <summary>
    ''' Set by cmdCancel_Click; the Application.DoEvents call in RipTrack lets that click run
    ''' mid-rip. Cleared again only at the end of cmdRip_Click.
    ''' </summary>
    Private m_blnCancel As Boolean = False

    Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Releases the SCSI device handle when the window closes.
        m_clsDevice.Dispose()
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strDevice As String = ""
        Dim objInq As New Scsi.Commands.ScsiInquiryResult

        ' With no drive there is nothing to list, so the application exits before any control is
        ' prepared.
        If m_clsDevice.DeviceCount = 0 Then
            MsgBox("Keine Laufwerke gefunden!", MsgBoxStyle.Critical)
            Application.Exit()
            Exit Sub
        End If

        ' Each drive is selected in turn so the INQUIRY goes to it; the last one stays selected
        ' until the combo selection below reselects index 0.
        For i As Integer = 0 To m_clsDevice.DeviceCount - 1
            m_clsDevice.SelectDevice(i)

            ' A successful INQUIRY gives vendor, product and revision; otherwise the device's own
            ' name string is shown.
            If Scsi.Commands.Inquiry(m_clsDevice, objInq) = Scsi.Spti.ScsiStatus.Good Then
                strDevice = objInq.Vendor & " " & objInq.Product & " " & objInq.Revision
            Else
                strDevice = m_clsDevice.Device(i)
            End If

            With m_clsDevice.DeviceAddress(i)
                strDevice &= " [" & .PortID & ":" & .HostAdapter & ":" & .Target & ":" & .LogicalUnitNumber & "]"
            End With

            cboDevice.Items.Add(strDevice)
        Next

        ' Controls vorbereiten
        cboDevice.SelectedIndex = 0
        cboEncoder.SelectedIndex = 0
        cboMP3Bitrate.SelectedIndex = 5
        cboMP3VBRQuality.SelectedIndex = 3
        cboOGGBitrate.SelectedIndex = 5
        cboOGGQual.SelectedIndex = 4

        ' WMA vorbereiten
        m_clsEncWMA.Mode = EncoderWMA.WMAEncoderProfile.ByIndex
        ' Codecs abholen
        For i As Integer = 0 To m_clsEncWMA.CodecCount - 1
            cboWMACodec.Items.Add(m_clsEncWMA.CodecName(i))
        Next
        ' Selecting the first codec raises cboWMACodec_SelectedIndexChanged, which fills the
        ' format list for it.
        If cboWMACodec.Items.Count > 0 Then
            cboWMACodec.SelectedIndex = 0
        End If
    End Sub

    Private Sub cboDevice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDevice.SelectedIndexChanged
        Dim buffer() As Byte = Nothing

        ' UI vorbereiten
        lvwTracks.Items.Clear()
        m_lstTags.Clear()
        m_lstTOC.Clear()

        If Not m_clsDevice.SelectDevice(cboDevice.SelectedIndex) Then ' Setze Gerät
            MsgBox("Could Not Select Device!", MsgBoxStyle.Exclamation)
            EnableRipper(False)
            Exit Sub
        End If

        ' On failure the sense data tells an empty tray (NotReady with NoMedia) apart from other
        ' not-ready states; in every failure case ripping is disabled.
        If Scsi.Commands.TestUnitReady(m_clsDevice) <> Scsi.Spti.ScsiStatus.Good Then ' Teste auf Verfügbarkeit
            If m_clsDevice.LastSenseKey = Scsi.Spti.SenseKey.NotReady Then
                If m_clsDevice.LastAddSenseCode = Scsi.Spti.AdditionalSenseCode.NoMedia Then
                    MsgBox("No Media in Drive!", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Drive not ready!", MsgBoxStyle.Exclamation)
                End If
            Else
                MsgBox("Drive not ready!", MsgBoxStyle.Exclamation)
            End If

            EnableRipper(False)
            Exit Sub
        End If

        Dim tocFormat As Scsi.Commands.TocFormat

        ' Prüfe ob ein TOC abgeholt werden kann
        tocFormat = Scsi.Commands.TocFormat.FullToc

        ' The full TOC is tried first; only if the drive rejects it is the formatted TOC read, and
        ' if both fail the rip button stays off.
        If Scsi.Commands.ReadTOC(m_clsDevice, Scsi.Commands.TimeFormat.msf, tocFormat, 0, buffer) <> Scsi.Spti.ScsiStatus.Good Then
            tocFormat = Scsi.Commands.TocFormat.FormatedToc
            If Scsi.Commands.ReadTOC(m_clsDevice, Scsi.Commands.TimeFormat.msf, tocFormat, 0, buffer) <> Scsi.Spti.ScsiStatus.Good Then
                MsgBox("Konnte Table Of Contents nicht auslesen!", MsgBoxStyle.Exclamation)
                EnableRipper(False)
                Exit Sub
            End If
        End If

        ' Lese TOC aus
        If tocFormat = Scsi.Commands.TocFormat.FullToc Then
            ' The returned list replaces m_lstTOC, whose Start and End positions RipTrack later
            ' uses as its read range.
            m_lstTOC = Scsi.Commands.TocGetFull(m_clsDevice, buffer)
        ElseIf tocFormat = Scsi.Commands.TocFormat.FormatedToc Then
            m_lstTOC = Scsi.Commands.TocGetFormated(m_clsDevice, buffer, Scsi.Commands.TimeFormat.msf)
        End If

        ' Erzeuge die Ansicht
        For i As Integer = 0 To m_lstTOC.Count - 1
            With lvwTracks.Items.Add(m_lstTOC(i).Track.ToString)
                ' Second column is the track length, taken as the Msf difference End minus Start.
                .SubItems.Add(m_lstTOC(i).End - m_lstTOC(i).Start)
                If m_lstTOC(i).Type = Scsi.Commands.TrackType.Data Then
                    .SubItems.Add(m_lstTOC(i).Type.ToString & " [" & m_lstTOC(i).Mode.ToString & "]")
                Else
                    .SubItems.Add(m_lstTOC(i).Type.ToString)
                End If
            End With

            ' Erzeuge Pfaddaten
            m_lstTags.Add(New AudioTagging.TrackInfo("Neuer Artist", "Neues Album", "Titel"))

            DisplayTrackTag(i)
        Next

        EnableRipper(True)
    End Sub

    Private Sub EnableRipper(ByVal status As Boolean)
        cmdRip.Enabled = status
    End Sub

    Private Sub DisplayTrackTag(ByVal index As Integer)
        With lvwTracks.Items(index).SubItems ' Stelle sicher das SubItems ausreicht
            If .Count < 4 Then
                For i As Integer = .Count To 4
                    .Add("")
                Next
            End If
        End With

        ' Column 3 holds the tag text, after the track number, length and type columns added in
        ' the device handler.
        With lvwTracks.Items(index).SubItems(3)
            .Text = m_lstTags(index).Artist & " - " & m_lstTags(index).Album & " - " & m_lstTags(index).Title
        End With
    End Sub

    Private Sub lvwTracks_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwTracks.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mnuLVWRClick.Show(lvwTracks, e.X, e.Y)
        End If
    End Sub

    Private Sub mnuLVWSelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLVWSelAll.Click
        For i As Integer = 0 To lvwTracks.Items.Count - 1
            lvwTracks.Items(i).Checked = True
        Next
    End Sub

    Private Sub mnuLVWSelNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLVWSelNone.Click
        For i As Integer = 0 To lvwTracks.Items.Count - 1
            lvwTracks.Items(i).Checked = False
        Next
    End Sub

    Private Sub mnuLVWEditTags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLVWEditTags.Click
        ' The first selected row's index also indexes m_lstTags; the row text is redrawn only when
        ' the editor returns OK.
        Dim intItem As Integer = lvwTracks.SelectedItems(0).Index
        If frmTagEditor.ShowDialog(m_lstTags(intItem)) = Windows.Forms.DialogResult.OK Then DisplayTrackTag(intItem)
    End Sub

    Private Sub cboEncoder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboEncoder.SelectedIndexChanged

        ' Index order is WAV, MP3, WMA, OGG, the same mapping cmdRip_Click uses to choose the
        ' encoder.
        Select Case cboEncoder.SelectedIndex
            Case 0
                pnlMP3.Visible = False
                pnlWMA.Visible = False
                pnlWAV.Visible = True
                pnlOGG.Visible = False
            Case 1
                pnlMP3.Visible = True
                pnlWMA.Visible = False
                pnlWAV.Visible = False
                pnlOGG.Visible = False
            Case 2
                pnlMP3.Visible = False
                pnlWMA.Visible = True
                pnlOGG.Visible = False
                pnlWAV.Visible = False
            Case 3
                pnlMP3.Visible = False
                pnlWMA.Visible = False
                pnlOGG.Visible = True
                pnlWAV.Visible = False
        End Select
    End Sub

    Private Sub cboWMACodec_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWMACodec.SelectedIndexChanged
        cboWMAFormat.Items.Clear()

        ' Formats are listed for the codec selected at the moment; the first one is preselected
        ' when any exist.
        For i As Integer = 0 To m_clsEncWMA.CodecFormatCount(cboWMACodec.SelectedIndex) - 1
            cboWMAFormat.Items.Add(m_clsEncWMA.CodecFormatName(cboWMACodec.SelectedIndex, i))
        Next

        If cboWMAFormat.Items.Count > 0 Then
            cboWMAFormat.SelectedIndex = 0
        End If
    End Sub

    Private Sub chkWMAVBR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWMAVBR.CheckedChanged
        m_clsEncWMA.VBR = chkWMAVBR.Checked
        ' Rebuilds the format list so it is read again after the VBR flag changes.
        cboWMACodec_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub cmdRip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRip.Click
        Dim enc As AudioEncoder
        Dim file As String
        Dim path As String


        If dlgBFF.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        path = dlgBFF.SelectedPath
        ' A trailing backslash lets the file name be appended directly.
        If Not path.EndsWith("\") Then path &= "\"

        Select Case cboEncoder.SelectedIndex
            Case 0
                enc = m_clsEncWAV
            Case 1
                m_clsEncMP3.Bitrate = Integer.Parse(cboMP3Bitrate.Text)
                If chkMP3VBR.Checked Then
                    m_clsEncMP3.VBR = WinAPI_Lame.VBR_mode.vbr_rh
                    m_clsEncMP3.VBRQuality = Integer.Parse(cboMP3VBRQuality.Text)
                Else
                    m_clsEncMP3.VBR = WinAPI_Lame.VBR_mode.vbr_off
                End If

                enc = m_clsEncMP3
            Case 2
                m_clsEncWMA.Mode = EncoderWMA.WMAEncoderProfile.ByIndex
                m_clsEncWMA.SelectFormat(cboWMACodec.SelectedIndex, cboWMAFormat.SelectedIndex)
                enc = m_clsEncWMA
            Case 3
                If optOGGQual.Checked Then
                    m_clsEncOGG.Mode = EncoderOGG.OggEncoderMode.Quality
                    ' The combo value is divided by ten, so "4" gives a quality of 0.4.
                    m_clsEncOGG.Quality = Single.Parse(cboOGGQual.Text) / 10
                Else
                    m_clsEncOGG.Mode = EncoderOGG.OggEncoderMode.Bitrate
                    ' The combo is in kbit/s; "128" gives 128000 for maximum, minimum and nominal
                    ' alike, so the bitrate is fixed.
                    m_clsEncOGG.BitrateMax = Integer.Parse(cboOGGBitrate.Text) * 1000
                    m_clsEncOGG.BitrateMin = Integer.Parse(cboOGGBitrate.Text) * 1000
                    m_clsEncOGG.BitrateNominal = Integer.Parse(cboOGGBitrate.Text) * 1000
                End If
                enc = m_clsEncOGG

            Case Else
                Exit Sub
        End Select

        cmdRip.Enabled = False
        cmdCancel.Enabled = True
        ' Another drive must not be chosen while the rip reads the track lists.
        cboDevice.Enabled = False
        ' The bar counts rows from zero, and its value is set to the row index even for unchecked
        ' rows.
        prgTotal.Maximum = (lvwTracks.Items.Count - 1)

        For i As Integer = 0 To lvwTracks.Items.Count - 1
            If lvwTracks.Items(i).Checked Then
                Dim track As AudioTagging.TrackInfo = m_lstTags(i)

                ' The number is the one-based track number, so the first track is written
                ' as "01". Tag text goes into the file name unchanged.
                file = path & track.Artist & " - " & track.Album & " - " & Format(i + 1, "00") & " - " & track.Title & "." & enc.Extensions(0)


                Dim tags As New List(Of TagItem)
                tags.Add(New TagItem("artist", m_lstTags(i).Artist))
                tags.Add(New TagItem("album", m_lstTags(i).Album))
                tags.Add(New TagItem("title", m_lstTags(i).Title))

                ' A failed track only shows a message; the loop goes on with the next row.
                If Not RipTrack(i, enc, tags, file) Then
                    MsgBox("Konnte Track " & i + 1 & " nicht rippen!", MsgBoxStyle.Exclamation)
                End If
            End If

            prgTotal.Value = i
            ' For example, i = 3 (the fourth) of 10 items shows 40.
            lblPrgTotal.Text = CInt(((i + 1) / lvwTracks.Items.Count) * 100)

            ' Checked after each row, so a cancel inside RipTrack also stops the remaining tracks.
            If m_blnCancel Then
                Exit For
            End If
        Next

        cmdRip.Enabled = True
        cmdCancel.Enabled = False
        cboDevice.Enabled = True
        ' Reset so the next rip does not stop at once.
        m_blnCancel = False
    End Sub

    Private Function RipTrack(ByVal index As Integer, ByVal encoder As AudioEncoder, ByVal tags As List(Of TagItem), ByVal file As String) As Boolean
        Dim pos As Scsi.Msf = Nothing
        Dim hdl As New System.Runtime.InteropServices.GCHandle
        Dim max As Integer = 0
        Dim read As Integer = 0
        Dim ok As Boolean = True

        ' A raw audio sector is 2352 bytes, so max is how many whole sectors fit in one transfer;
        ' with a 65536-byte limit that gives 27 sectors and a buffer of 27 * 2352 / 2 = 31752
        ' 16-bit samples.
        max = m_clsDevice.DeviceMaximumTransferLength(m_clsDevice.SelectedDevice) \ 2352
        Dim buffer(max * 2352 \ 2 - 1) As Short

        ' CD audio is 44.1 kHz stereo; if Init fails nothing is read and the function returns
        ' False.
        If encoder.Init(44100, 2, file, tags) Then
            pos = m_lstTOC(index).Start

            ' Pinned so the address handed to ReadCD stays fixed while the drive writes into the
            ' array.
            hdl = System.Runtime.InteropServices.GCHandle.Alloc(buffer, Runtime.InteropServices.GCHandleType.Pinned)

            Do Until m_blnCancel
                ' The last chunk is cut to the sectors left before End; a 100-sector track with
                ' max 27 reads 27, 27, 27 and then 19.
                If pos + max > m_lstTOC(index).End Then
                    read = m_lstTOC(index).End - pos
                Else
                    read = max
                End If

                If Scsi.Commands.ReadCD(m_clsDevice, pos, read, Scsi.Commands.ReadCDFlags.Raw, hdl.AddrOfPinnedObject, read * 2352) <> Scsi.Spti.ScsiStatus.Good Then
                    ' A failed read ends the track as not ripped.
                    ok = False
                    Exit Do
                End If

                ' convert audio data

                Dim fbuffer(read * 2352 \ 2 - 1) As Single

                For i As Integer = 0 To fbuffer.GetUpperBound(0)
                    ' Dividing by 2^15 maps a signed 16-bit sample into -1 to just under 1; 16384
                    ' gives 0.5.
                    fbuffer(i) = CSng(buffer(i)) / (2 ^ 15)
                Next

                ' The count passed is the number of interleaved samples, not stereo frames.
                encoder.Encode(fbuffer, fbuffer.GetUpperBound(0) + 1, 0)

                pos += read

                If pos >= m_lstTOC(index).End Then
                    Exit Do
                End If

                With m_lstTOC(index)
                    ' Percent of sectors done; with 250 of 1000 sectors read it shows 25.
                    prgTrack.Value = CInt((pos - .Start).ToLBA / (.End - .Start).ToLBA * 100)
                    lblPrgTrack.Text = prgTrack.Value & "%"
                End With

                ' Keeps the window responsive and lets a cancel click set m_blnCancel between
                ' chunks.
                Application.DoEvents()
            Loop

            ' Reached after a normal end, a failed read or a cancel, so the handle is freed and
            ' the encoder closed in every case once Init succeeded.
            hdl.Free()
            encoder.Close()

            ' A cancel leaves ok True, so a cancelled track is not reported as failed.
            Return ok
        End If

        Return False
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        m_blnCancel = True
    End Sub

End Class
