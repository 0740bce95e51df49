' Wraps the codec-information interface so the encoder can list audio codecs, their formats and
' display names, and writes text tags into the output file's header. The count helpers return 0
' both on a failed call and when the interface is missing, so callers can loop from 0 to count-1
' without further checks. The name helpers read into a space-filled buffer and cut it at the first
' null. AddTag works through the writer that Init creates, so it has no effect before that writer
' exists.
Namespace AudioConverter
Partial Public Class EncoderWMA
    Private Function GetCodecsCount() As Integer
        Dim pdwCodecInfoCount As Integer 'Returned number of codecs
        Dim guidType As New Guid(WinAPI_WMF.WMMEDIATYPE_Audio)

        ' A non-zero HRESULT and a missing interface both come back as 0 codecs.
        If m_clsCodecInfo3 Is Nothing OrElse Not m_clsCodecInfo3.GetCodecInfoCount(guidType, pdwCodecInfoCount) = 0 Then
            'Error or no codecs found
            Return 0
        Else
            Return pdwCodecInfoCount
        End If
    End Function

    Private Function GetCodecName(ByVal Index As Integer) As String
        Dim dwLen As Integer 'Length of codec name
        Dim strRet As String 'Returned codec name
        Dim guidType As New Guid(WinAPI_WMF.WMMEDIATYPE_Audio) 'Codec type

        ' The native call writes a null-terminated name into the 255-character buffer, with dwLen
        ' passing the capacity; everything from the first null on is cut off below.
        strRet = Space(255)
        dwLen = Len(strRet)
        m_clsCodecInfo3.GetCodecName(guidType, Index, strRet, dwLen)
        If strRet.IndexOf(Chr(0)) > 0 Then strRet = strRet.Substring(0, strRet.IndexOf(Chr(0)))

        Return strRet
    End Function

    Private Function GetCodecFormatName(ByVal codec As Integer, ByVal Index As Integer) As String
        Dim len As Integer
        Dim pCodecFormat As WinAPI_WMF.IWMStreamConfig = Nothing
        Dim name As String
        Dim guidType As New Guid(WinAPI_WMF.WMMEDIATYPE_Audio) 'Codec type

        ' The first call passes no buffer and only asks for the name length in characters; the
        ' second call fills a buffer of exactly that size.
        m_clsCodecInfo3.GetCodecFormatDesc(guidType, codec, Index, pCodecFormat, Nothing, len)
        name = Space(len)
        m_clsCodecInfo3.GetCodecFormatDesc(guidType, codec, Index, pCodecFormat, name, len)
        If name.IndexOf(Chr(0)) > 0 Then name = name.Substring(0, name.IndexOf(Chr(0)))

        Return name
    End Function

    Private Function GetCodecFormatCount(ByVal Index As Integer) As Integer
        Dim intNumFormats As Integer 'Returned number of codecs
        Dim guidType As New Guid(WinAPI_WMF.WMMEDIATYPE_Audio) 'Codec type

        ' Same rule as the codec count: a failed call or a missing interface reads as 0 formats.
        If m_clsCodecInfo3 Is Nothing OrElse Not m_clsCodecInfo3.GetCodecFormatCount(guidType, Index, intNumFormats) = 0 Then
            'Error or no codecs found
            Return 0
        Else
            Return intNumFormats
        End If
    End Function

    Private Sub AddTag(ByVal strAttribute As String, ByVal strValue As String)
        'Get header info pointer
        Dim pHeaderInfo As WinAPI_WMF.IWMHeaderInfo3 = TryCast(m_clsWriter, WinAPI_WMF.IWMHeaderInfo3)
        ' If the writer offers no header-info interface, for example before Init has created one,
        ' the tag is dropped without notice.
        If pHeaderInfo Is Nothing Then Exit Sub

        ' Packs the string as UTF-16 little-endian into Length*2+2 bytes, and the last two bytes
        ' stay zero as the terminator. Example: "ab" gives 61 00 62 00 00 00 and dwSize 6.
        Dim ar(strValue.Length * 2 + 1) As Byte
        Dim intCurPos As Integer
        For i As Integer = 0 To strValue.Length - 1
            Dim s As Integer = AscW(strValue.Chars(i))
            ar(intCurPos + 0) = CByte((s >> 0) And &HFF)
            ar(intCurPos + 1) = CByte((s >> 8) And &HFF)
            intCurPos += 2
        Next

        Dim dwSize As Integer = (strValue.Length * 2) + 2 'Length in bytes including the terminating null
        Dim wIndex As Short
        Try
            ' Stream number 0 puts the attribute at file level, with language index 0. Any
            ' exception is swallowed so that one rejected tag does not stop Init.
            pHeaderInfo.AddAttribute(0, strAttribute, wIndex, WinAPI_WMF.WMT_ATTR_DATATYPE.WMT_TYPE_STRING, 0, ar, dwSize)
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
