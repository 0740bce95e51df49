Namespace AudioConverter
Partial Public Class DecoderOGG
    ''' <summary>
    ''' Opens the file through libvorbisfile and reads its format, duration and comments.
    ''' </summary>
    Public Function Open(ByVal strSource As String) As Boolean Implements AudioDecoder.Open
        Close()

        m_vf = System.Runtime.InteropServices.Marshal.AllocHGlobal(OGGVORBIS_FILE_SIZE)
        If ov_fopen(strSource, m_vf) <> 0 Then
            System.Runtime.InteropServices.Marshal.FreeHGlobal(m_vf)
            m_vf = IntPtr.Zero
            Return False
        End If

        m_udtInfo = System.Runtime.InteropServices.Marshal.PtrToStructure(ov_info(m_vf, -1), GetType(vorbis_info))
        ' ov_time_total gives seconds; Length and Position are milliseconds.
        m_intDuration = CInt(ov_time_total(m_vf, -1) * 1000)
        m_intCurPos = 0
        m_intBufferData = 0
        m_intPosInBuffer = 0
        m_blnEOS = False

        m_clsTags = New List(Of TagItem)
        GetTags()

        Return True
    End Function

    ''' <summary>
    ''' Returns False when no file is open.
    ''' </summary>
    Public Function Close() As Boolean Implements AudioDecoder.Close
        If m_vf = IntPtr.Zero Then Return False

        ov_clear(m_vf)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(m_vf)
        m_vf = IntPtr.Zero
        m_intBufferData = 0
        m_intPosInBuffer = 0
        m_blnEOS = False

        Return True
    End Function
End Class
End Namespace
