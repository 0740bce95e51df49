<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblDevice = New System.Windows.Forms.Label()
        Me.cboDevice = New System.Windows.Forms.ComboBox()
        Me.lvwTracks = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdRip = New System.Windows.Forms.Button()
        Me.prgTrack = New System.Windows.Forms.ProgressBar()
        Me.prgTotal = New System.Windows.Forms.ProgressBar()
        Me.lblPrgTotal = New System.Windows.Forms.Label()
        Me.lblPrgTrack = New System.Windows.Forms.Label()
        Me.mnuLVWRClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuLVWEditTags = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLVWS1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLVWSelAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLVWSelNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.gpbEncoder = New System.Windows.Forms.GroupBox()
        Me.pnlWMA = New System.Windows.Forms.Panel()
        Me.chkWMAVBR = New System.Windows.Forms.CheckBox()
        Me.cboWMAFormat = New System.Windows.Forms.ComboBox()
        Me.lblWMAFormat = New System.Windows.Forms.Label()
        Me.cboWMACodec = New System.Windows.Forms.ComboBox()
        Me.lblWMACodec = New System.Windows.Forms.Label()
        Me.pnlOGG = New System.Windows.Forms.Panel()
        Me.cboOGGBitrate = New System.Windows.Forms.ComboBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.cboOGGQual = New System.Windows.Forms.ComboBox()
        Me.optOGGQual = New System.Windows.Forms.RadioButton()
        Me.pnlMP3 = New System.Windows.Forms.Panel()
        Me.chkMP3VBR = New System.Windows.Forms.CheckBox()
        Me.cboMP3VBRQuality = New System.Windows.Forms.ComboBox()
        Me.lblMP3VBRQual = New System.Windows.Forms.Label()
        Me.cboMP3Bitrate = New System.Windows.Forms.ComboBox()
        Me.lblMP3Bitrate = New System.Windows.Forms.Label()
        Me.pnlWAV = New System.Windows.Forms.Panel()
        Me.lblEncoder = New System.Windows.Forms.Label()
        Me.cboEncoder = New System.Windows.Forms.ComboBox()
        Me.dlgBFF = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblBufferValue = New System.Windows.Forms.Label()
        Me.mnuLVWRClick.SuspendLayout()
        Me.gpbEncoder.SuspendLayout()
        Me.pnlWMA.SuspendLayout()
        Me.pnlOGG.SuspendLayout()
        Me.pnlMP3.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDevice
        '
        Me.lblDevice.AutoSize = True
        Me.lblDevice.Location = New System.Drawing.Point(9, 15)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(44, 13)
        Me.lblDevice.TabIndex = 0
        Me.lblDevice.Text = "Device:"
        '
        'cboDevice
        '
        Me.cboDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDevice.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDevice.FormattingEnabled = True
        Me.cboDevice.Location = New System.Drawing.Point(59, 12)
        Me.cboDevice.Name = "cboDevice"
        Me.cboDevice.Size = New System.Drawing.Size(434, 22)
        Me.cboDevice.TabIndex = 1
        '
        'lvwTracks
        '
        Me.lvwTracks.CheckBoxes = True
        Me.lvwTracks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvwTracks.FullRowSelect = True
        Me.lvwTracks.Location = New System.Drawing.Point(13, 39)
        Me.lvwTracks.Name = "lvwTracks"
        Me.lvwTracks.Size = New System.Drawing.Size(480, 177)
        Me.lvwTracks.TabIndex = 2
        Me.lvwTracks.UseCompatibleStateImageBehavior = False
        Me.lvwTracks.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "#"
        Me.ColumnHeader1.Width = 50
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Länge"
        Me.ColumnHeader2.Width = 90
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Typ"
        Me.ColumnHeader3.Width = 90
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Tag"
        Me.ColumnHeader4.Width = 220
        '
        'cmdRip
        '
        Me.cmdRip.Location = New System.Drawing.Point(393, 224)
        Me.cmdRip.Name = "cmdRip"
        Me.cmdRip.Size = New System.Drawing.Size(91, 23)
        Me.cmdRip.TabIndex = 3
        Me.cmdRip.Text = "Rippen"
        Me.cmdRip.UseVisualStyleBackColor = True
        '
        'prgTrack
        '
        Me.prgTrack.Location = New System.Drawing.Point(22, 251)
        Me.prgTrack.Name = "prgTrack"
        Me.prgTrack.Size = New System.Drawing.Size(324, 23)
        Me.prgTrack.TabIndex = 4
        '
        'prgTotal
        '
        Me.prgTotal.Location = New System.Drawing.Point(22, 224)
        Me.prgTotal.Name = "prgTotal"
        Me.prgTotal.Size = New System.Drawing.Size(324, 23)
        Me.prgTotal.TabIndex = 5
        '
        'lblPrgTotal
        '
        Me.lblPrgTotal.AutoSize = True
        Me.lblPrgTotal.Location = New System.Drawing.Point(350, 229)
        Me.lblPrgTotal.Name = "lblPrgTotal"
        Me.lblPrgTotal.Size = New System.Drawing.Size(21, 13)
        Me.lblPrgTotal.TabIndex = 6
        Me.lblPrgTotal.Text = "0%"
        '
        'lblPrgTrack
        '
        Me.lblPrgTrack.AutoSize = True
        Me.lblPrgTrack.Location = New System.Drawing.Point(350, 255)
        Me.lblPrgTrack.Name = "lblPrgTrack"
        Me.lblPrgTrack.Size = New System.Drawing.Size(21, 13)
        Me.lblPrgTrack.TabIndex = 7
        Me.lblPrgTrack.Text = "0%"
        '
        'mnuLVWRClick
        '
        Me.mnuLVWRClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLVWEditTags, Me.mnuLVWS1, Me.mnuLVWSelAll, Me.mnuLVWSelNone})
        Me.mnuLVWRClick.Name = "mnuLVWRClick"
        Me.mnuLVWRClick.Size = New System.Drawing.Size(165, 76)
        '
        'mnuLVWEditTags
        '
        Me.mnuLVWEditTags.Name = "mnuLVWEditTags"
        Me.mnuLVWEditTags.Size = New System.Drawing.Size(164, 22)
        Me.mnuLVWEditTags.Text = "Tags editieren"
        '
        'mnuLVWS1
        '
        Me.mnuLVWS1.Name = "mnuLVWS1"
        Me.mnuLVWS1.Size = New System.Drawing.Size(161, 6)
        '
        'mnuLVWSelAll
        '
        Me.mnuLVWSelAll.Name = "mnuLVWSelAll"
        Me.mnuLVWSelAll.Size = New System.Drawing.Size(164, 22)
        Me.mnuLVWSelAll.Text = "Alles markieren"
        '
        'mnuLVWSelNone
        '
        Me.mnuLVWSelNone.Name = "mnuLVWSelNone"
        Me.mnuLVWSelNone.Size = New System.Drawing.Size(164, 22)
        Me.mnuLVWSelNone.Text = "Nichts markieren"
        '
        'gpbEncoder
        '
        Me.gpbEncoder.Controls.Add(Me.pnlWMA)
        Me.gpbEncoder.Controls.Add(Me.pnlOGG)
        Me.gpbEncoder.Controls.Add(Me.pnlMP3)
        Me.gpbEncoder.Controls.Add(Me.pnlWAV)
        Me.gpbEncoder.Controls.Add(Me.lblEncoder)
        Me.gpbEncoder.Controls.Add(Me.cboEncoder)
        Me.gpbEncoder.Location = New System.Drawing.Point(22, 286)
        Me.gpbEncoder.Name = "gpbEncoder"
        Me.gpbEncoder.Size = New System.Drawing.Size(461, 105)
        Me.gpbEncoder.TabIndex = 8
        Me.gpbEncoder.TabStop = False
        Me.gpbEncoder.Text = "Encoder"
        '
        'pnlWMA
        '
        Me.pnlWMA.Controls.Add(Me.chkWMAVBR)
        Me.pnlWMA.Controls.Add(Me.cboWMAFormat)
        Me.pnlWMA.Controls.Add(Me.lblWMAFormat)
        Me.pnlWMA.Controls.Add(Me.cboWMACodec)
        Me.pnlWMA.Controls.Add(Me.lblWMACodec)
        Me.pnlWMA.Location = New System.Drawing.Point(22, 46)
        Me.pnlWMA.Name = "pnlWMA"
        Me.pnlWMA.Size = New System.Drawing.Size(417, 50)
        Me.pnlWMA.TabIndex = 10
        '
        'chkWMAVBR
        '
        Me.chkWMAVBR.AutoSize = True
        Me.chkWMAVBR.Location = New System.Drawing.Point(354, 7)
        Me.chkWMAVBR.Name = "chkWMAVBR"
        Me.chkWMAVBR.Size = New System.Drawing.Size(48, 17)
        Me.chkWMAVBR.TabIndex = 4
        Me.chkWMAVBR.Text = "VBR"
        Me.chkWMAVBR.UseVisualStyleBackColor = True
        '
        'cboWMAFormat
        '
        Me.cboWMAFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWMAFormat.FormattingEnabled = True
        Me.cboWMAFormat.Location = New System.Drawing.Point(55, 25)
        Me.cboWMAFormat.Name = "cboWMAFormat"
        Me.cboWMAFormat.Size = New System.Drawing.Size(293, 21)
        Me.cboWMAFormat.TabIndex = 3
        '
        'lblWMAFormat
        '
        Me.lblWMAFormat.AutoSize = True
        Me.lblWMAFormat.Location = New System.Drawing.Point(7, 30)
        Me.lblWMAFormat.Name = "lblWMAFormat"
        Me.lblWMAFormat.Size = New System.Drawing.Size(42, 13)
        Me.lblWMAFormat.TabIndex = 2
        Me.lblWMAFormat.Text = "Format:"
        '
        'cboWMACodec
        '
        Me.cboWMACodec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWMACodec.FormattingEnabled = True
        Me.cboWMACodec.Location = New System.Drawing.Point(55, 3)
        Me.cboWMACodec.Name = "cboWMACodec"
        Me.cboWMACodec.Size = New System.Drawing.Size(293, 21)
        Me.cboWMACodec.TabIndex = 1
        '
        'lblWMACodec
        '
        Me.lblWMACodec.AutoSize = True
        Me.lblWMACodec.Location = New System.Drawing.Point(8, 9)
        Me.lblWMACodec.Name = "lblWMACodec"
        Me.lblWMACodec.Size = New System.Drawing.Size(41, 13)
        Me.lblWMACodec.TabIndex = 0
        Me.lblWMACodec.Text = "Codec:"
        '
        'pnlOGG
        '
        Me.pnlOGG.Controls.Add(Me.cboOGGBitrate)
        Me.pnlOGG.Controls.Add(Me.RadioButton1)
        Me.pnlOGG.Controls.Add(Me.cboOGGQual)
        Me.pnlOGG.Controls.Add(Me.optOGGQual)
        Me.pnlOGG.Location = New System.Drawing.Point(23, 44)
        Me.pnlOGG.Name = "pnlOGG"
        Me.pnlOGG.Size = New System.Drawing.Size(417, 52)
        Me.pnlOGG.TabIndex = 13
        '
        'cboOGGBitrate
        '
        Me.cboOGGBitrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOGGBitrate.FormattingEnabled = True
        Me.cboOGGBitrate.Items.AddRange(New Object() {"32", "64", "96", "128", "169", "196", "220", "256", "320"})
        Me.cboOGGBitrate.Location = New System.Drawing.Point(279, 6)
        Me.cboOGGBitrate.Name = "cboOGGBitrate"
        Me.cboOGGBitrate.Size = New System.Drawing.Size(86, 21)
        Me.cboOGGBitrate.TabIndex = 4
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(215, 7)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(58, 17)
        Me.RadioButton1.TabIndex = 3
        Me.RadioButton1.Text = "Bitrate:"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'cboOGGQual
        '
        Me.cboOGGQual.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOGGQual.FormattingEnabled = True
        Me.cboOGGQual.Items.AddRange(New Object() {"10", "9", "8", "7", "6", "5", "4", "3", "2", "1", "0", "-1"})
        Me.cboOGGQual.Location = New System.Drawing.Point(82, 6)
        Me.cboOGGQual.Name = "cboOGGQual"
        Me.cboOGGQual.Size = New System.Drawing.Size(86, 21)
        Me.cboOGGQual.TabIndex = 2
        '
        'optOGGQual
        '
        Me.optOGGQual.AutoSize = True
        Me.optOGGQual.Checked = True
        Me.optOGGQual.Location = New System.Drawing.Point(15, 7)
        Me.optOGGQual.Name = "optOGGQual"
        Me.optOGGQual.Size = New System.Drawing.Size(61, 17)
        Me.optOGGQual.TabIndex = 0
        Me.optOGGQual.TabStop = True
        Me.optOGGQual.Text = "Qualität"
        Me.optOGGQual.UseVisualStyleBackColor = True
        '
        'pnlMP3
        '
        Me.pnlMP3.Controls.Add(Me.chkMP3VBR)
        Me.pnlMP3.Controls.Add(Me.cboMP3VBRQuality)
        Me.pnlMP3.Controls.Add(Me.lblMP3VBRQual)
        Me.pnlMP3.Controls.Add(Me.cboMP3Bitrate)
        Me.pnlMP3.Controls.Add(Me.lblMP3Bitrate)
        Me.pnlMP3.Location = New System.Drawing.Point(22, 46)
        Me.pnlMP3.Name = "pnlMP3"
        Me.pnlMP3.Size = New System.Drawing.Size(417, 50)
        Me.pnlMP3.TabIndex = 11
        '
        'chkMP3VBR
        '
        Me.chkMP3VBR.AutoSize = True
        Me.chkMP3VBR.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkMP3VBR.Location = New System.Drawing.Point(204, 30)
        Me.chkMP3VBR.Name = "chkMP3VBR"
        Me.chkMP3VBR.Size = New System.Drawing.Size(48, 17)
        Me.chkMP3VBR.TabIndex = 4
        Me.chkMP3VBR.Text = "VBR"
        Me.chkMP3VBR.UseVisualStyleBackColor = True
        '
        'cboMP3VBRQuality
        '
        Me.cboMP3VBRQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMP3VBRQuality.FormattingEnabled = True
        Me.cboMP3VBRQuality.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cboMP3VBRQuality.Location = New System.Drawing.Point(238, 6)
        Me.cboMP3VBRQuality.Name = "cboMP3VBRQuality"
        Me.cboMP3VBRQuality.Size = New System.Drawing.Size(86, 21)
        Me.cboMP3VBRQuality.TabIndex = 3
        '
        'lblMP3VBRQual
        '
        Me.lblMP3VBRQual.AutoSize = True
        Me.lblMP3VBRQual.Location = New System.Drawing.Point(161, 9)
        Me.lblMP3VBRQual.Name = "lblMP3VBRQual"
        Me.lblMP3VBRQual.Size = New System.Drawing.Size(71, 13)
        Me.lblMP3VBRQual.TabIndex = 2
        Me.lblMP3VBRQual.Text = "VBR Qualität:"
        '
        'cboMP3Bitrate
        '
        Me.cboMP3Bitrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMP3Bitrate.FormattingEnabled = True
        Me.cboMP3Bitrate.Items.AddRange(New Object() {"32", "40", "48", "56", "64", "80", "96", "112", "128", "160", "192", "224", "256", "320"})
        Me.cboMP3Bitrate.Location = New System.Drawing.Point(55, 6)
        Me.cboMP3Bitrate.Name = "cboMP3Bitrate"
        Me.cboMP3Bitrate.Size = New System.Drawing.Size(86, 21)
        Me.cboMP3Bitrate.TabIndex = 1
        '
        'lblMP3Bitrate
        '
        Me.lblMP3Bitrate.AutoSize = True
        Me.lblMP3Bitrate.Location = New System.Drawing.Point(9, 9)
        Me.lblMP3Bitrate.Name = "lblMP3Bitrate"
        Me.lblMP3Bitrate.Size = New System.Drawing.Size(40, 13)
        Me.lblMP3Bitrate.TabIndex = 0
        Me.lblMP3Bitrate.Text = "Bitrate:"
        '
        'pnlWAV
        '
        Me.pnlWAV.Location = New System.Drawing.Point(22, 49)
        Me.pnlWAV.Name = "pnlWAV"
        Me.pnlWAV.Size = New System.Drawing.Size(417, 50)
        Me.pnlWAV.TabIndex = 4
        '
        'lblEncoder
        '
        Me.lblEncoder.AutoSize = True
        Me.lblEncoder.Location = New System.Drawing.Point(21, 22)
        Me.lblEncoder.Name = "lblEncoder"
        Me.lblEncoder.Size = New System.Drawing.Size(50, 13)
        Me.lblEncoder.TabIndex = 3
        Me.lblEncoder.Text = "Encoder:"
        '
        'cboEncoder
        '
        Me.cboEncoder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEncoder.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEncoder.FormattingEnabled = True
        Me.cboEncoder.Items.AddRange(New Object() {"PCM WAV", "Lame MP3", "Windows Media Audio", "Ogg Vorbis"})
        Me.cboEncoder.Location = New System.Drawing.Point(77, 19)
        Me.cboEncoder.Name = "cboEncoder"
        Me.cboEncoder.Size = New System.Drawing.Size(363, 22)
        Me.cboEncoder.TabIndex = 2
        '
        'cmdCancel
        '
        Me.cmdCancel.Enabled = False
        Me.cmdCancel.Location = New System.Drawing.Point(393, 251)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(91, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblBufferValue
        '
        Me.lblBufferValue.AutoSize = True
        Me.lblBufferValue.Location = New System.Drawing.Point(22, 411)
        Me.lblBufferValue.Name = "lblBufferValue"
        Me.lblBufferValue.Size = New System.Drawing.Size(39, 13)
        Me.lblBufferValue.TabIndex = 10
        Me.lblBufferValue.Text = "Label1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(505, 481)
        Me.Controls.Add(Me.lblBufferValue)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.gpbEncoder)
        Me.Controls.Add(Me.prgTotal)
        Me.Controls.Add(Me.prgTrack)
        Me.Controls.Add(Me.cmdRip)
        Me.Controls.Add(Me.lvwTracks)
        Me.Controls.Add(Me.cboDevice)
        Me.Controls.Add(Me.lblPrgTrack)
        Me.Controls.Add(Me.lblDevice)
        Me.Controls.Add(Me.lblPrgTotal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "VB.Net CD Ripper"
        Me.mnuLVWRClick.ResumeLayout(False)
        Me.gpbEncoder.ResumeLayout(False)
        Me.gpbEncoder.PerformLayout()
        Me.pnlWMA.ResumeLayout(False)
        Me.pnlWMA.PerformLayout()
        Me.pnlOGG.ResumeLayout(False)
        Me.pnlOGG.PerformLayout()
        Me.pnlMP3.ResumeLayout(False)
        Me.pnlMP3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDevice As System.Windows.Forms.Label
    Friend WithEvents cboDevice As System.Windows.Forms.ComboBox
    Friend WithEvents lvwTracks As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdRip As System.Windows.Forms.Button
    Friend WithEvents prgTrack As System.Windows.Forms.ProgressBar
    Friend WithEvents prgTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents lblPrgTotal As System.Windows.Forms.Label
    Friend WithEvents lblPrgTrack As System.Windows.Forms.Label
    Friend WithEvents mnuLVWRClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuLVWEditTags As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLVWS1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLVWSelAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLVWSelNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gpbEncoder As System.Windows.Forms.GroupBox
    Friend WithEvents lblEncoder As System.Windows.Forms.Label
    Friend WithEvents cboEncoder As System.Windows.Forms.ComboBox
    Friend WithEvents pnlWAV As System.Windows.Forms.Panel
    Friend WithEvents pnlWMA As System.Windows.Forms.Panel
    Friend WithEvents cboWMAFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblWMAFormat As System.Windows.Forms.Label
    Friend WithEvents cboWMACodec As System.Windows.Forms.ComboBox
    Friend WithEvents lblWMACodec As System.Windows.Forms.Label
    Friend WithEvents pnlMP3 As System.Windows.Forms.Panel
    Friend WithEvents chkMP3VBR As System.Windows.Forms.CheckBox
    Friend WithEvents cboMP3VBRQuality As System.Windows.Forms.ComboBox
    Friend WithEvents lblMP3VBRQual As System.Windows.Forms.Label
    Friend WithEvents cboMP3Bitrate As System.Windows.Forms.ComboBox
    Friend WithEvents lblMP3Bitrate As System.Windows.Forms.Label
    Friend WithEvents pnlOGG As System.Windows.Forms.Panel
    Friend WithEvents cboOGGBitrate As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents cboOGGQual As System.Windows.Forms.ComboBox
    Friend WithEvents optOGGQual As System.Windows.Forms.RadioButton
    Friend WithEvents chkWMAVBR As System.Windows.Forms.CheckBox
    Friend WithEvents dlgBFF As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblBufferValue As System.Windows.Forms.Label

End Class
