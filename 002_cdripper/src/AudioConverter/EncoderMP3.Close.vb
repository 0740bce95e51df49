Namespace AudioConverter
Partial Public Class EncoderMP3
    ''' <summary>
    ''' Flushes LAME, writes the VBR (Xing/Info) frame at the start of the file, appends the ID3v1 tag
    ''' and closes. Returns False when nothing is open, so Init can call it unconditionally.
    ''' </summary>
    Public Function Close() As Boolean Implements AudioEncoder.Close
        ' LAME needs at least 7200 bytes for the last frames.
        Dim l_bytarrBuffer(7199) As Byte
        Dim outdata_handle As System.Runtime.InteropServices.GCHandle
        Dim retcode As Integer
        Dim strFile As String
        Dim hFile As IntPtr

        If m_clsFile Is Nothing Then Return False

        outdata_handle = System.Runtime.InteropServices.GCHandle.Alloc(l_bytarrBuffer, System.Runtime.InteropServices.GCHandleType.Pinned)
        retcode = WinAPI_Lame.lame_encode_flush(m_pFormat, outdata_handle.AddrOfPinnedObject(), l_bytarrBuffer.Length)
        outdata_handle.Free()
        If retcode > 0 Then m_clsFile.Write(l_bytarrBuffer, 0, retcode)

        strFile = m_clsFile.Name
        m_clsFile.Close()
        m_clsFile = Nothing

        ' LAME rewrites its first frame through a C runtime FILE, once the stream is complete.
        If m_blnVBRTag Then
            hFile = WinAPI_MSVCRT.fopen(strFile, "rb+")
            If hFile <> IntPtr.Zero Then
                WinAPI_Lame.lame_mp3_tags_fid(m_pFormat, hFile)
                WinAPI_MSVCRT.fclose(hFile)
            End If
        End If

        WinAPI_Lame.lame_close(m_pFormat)
        m_pFormat = IntPtr.Zero

        If Not m_Tags Is Nothing Then WriteTags(m_Tags, strFile)

        Return True
    End Function
End Class
End Namespace
