'''<summary>
''' Contains an ID3v1 tag
'''</summary>
Public Class TagItem
    Private strTagValue As String
    Private strTagName As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal TagName As String, ByVal TagValue As String)
        strTagValue = TagValue
        strTagName = TagName
    End Sub

    ''' <summary>
    ''' Tag Value
    ''' </summary>
    Public Property Value() As String
        Get
            Return strTagValue
        End Get
        Set(ByVal Value As String)
            strTagValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Tag Name
    ''' </summary>
    Public Property Name() As String
        Get
            Return strTagName
        End Get
        Set(ByVal Value As String)
            strTagName = Value
        End Set
    End Property

End Class

Public Class TagReader

    ''' <summary>
    ''' Sequential layout matching the 128-byte ID3v1 block at the end of a file: character fields
    ''' of 3, 30, 30, 30, 4 and 28 plus three single bytes make 128. The char arrays use the default
    ''' ANSI marshalling, one byte per character.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Private Class StructID3v1
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=3)> _
        Public Tag() As Char

        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=30)> _
        Public Title() As Char

        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=30)> _
        Public Artist() As Char

        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=30)> _
        Public Album() As Char

        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> _
        Public Year() As Char

        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=28)> _
        Public Comments() As Char

        ''' <summary>
        ''' Filler and Track follow the ID3v1.1 layout, where the 28-byte comment leaves room for a
        ''' track number in the next-to-last byte.
        ''' </summary>
        Public Filler As Byte
        Public Track As Byte
        Public Genre As Byte
    End Class

    Public Shared Function ReadID3v1(ByVal strFile As String) As System.Collections.Generic.List(Of TagItem)
        Dim fs As IO.FileStream
        Dim ar(0 To 128 - 1) As Byte
        Dim intHandle As System.Runtime.InteropServices.GCHandle 'Pinned pointer to struct
        Dim struc As New StructID3v1
        Dim lst As New System.Collections.Generic.List(Of TagItem)

        ' Opened for reading only, so a read-only file, or one another program holds open for
        ' reading, can be read.
        fs = New IO.FileStream(strFile, IO.FileMode.Open, IO.FileAccess.Read)
        ' Files shorter than 128 bytes make Seek throw an IOException, and a missing file throws
        ' on open; the file is closed either way.
        Try
            ' Seeks 128 bytes back from the end, so the buffer receives exactly the trailing tag
            ' block.
            fs.Seek(-128, System.IO.SeekOrigin.End)
            fs.Read(ar, 0, 128)
        Finally
            fs.Close()
        End Try

        'Convert to structure
        intHandle = System.Runtime.InteropServices.GCHandle.Alloc(ar, Runtime.InteropServices.GCHandleType.Pinned)
        ' Copies the raw bytes into the class fields; the array is pinned only for this call.
        System.Runtime.InteropServices.Marshal.PtrToStructure(intHandle.AddrOfPinnedObject(), struc)
        'Release handle
        intHandle.Free()

        ' Without the "TAG" marker, compared case-insensitively, the result is Nothing; with it,
        ' the list can still be empty.
        If String.Equals(New String(struc.Tag), "TAG", StringComparison.OrdinalIgnoreCase) = True Then
            ' Values keep their padding, so a five-letter title comes back as 30 characters with
            ' trailing nulls or spaces.
            If IsFilled(struc.Title) Then lst.Add(New TagItem("Title", New String(struc.Title)))
            If IsFilled(struc.Artist) Then lst.Add(New TagItem("Artist", New String(struc.Artist)))
            If IsFilled(struc.Album) Then lst.Add(New TagItem("Album", New String(struc.Album)))
            If IsFilled(struc.Year) Then lst.Add(New TagItem("Year", New String(struc.Year)))
            If IsFilled(struc.Comments) Then lst.Add(New TagItem("Comments", New String(struc.Comments)))
            ' Track 0 counts as no track; the byte is converted to its decimal text, so 7 gives
            ' "7". Genre is read but not added to the list.
            If struc.Track > 0 Then lst.Add(New TagItem("Track", struc.Track))

            Return lst
        Else
            Return Nothing
        End If
    End Function

    Private Shared Function IsFilled(ByVal chars() As Char) As Boolean
        Dim str As String = Trim(New String(chars))
        ' Trim removes only spaces, so a field counts as empty when it is all spaces or when its
        ' first non-space character is a null.
        Return str.Length > 0 AndAlso str.Chars(0) <> Chr(0)
    End Function

End Class
