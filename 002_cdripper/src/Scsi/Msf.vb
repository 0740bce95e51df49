Namespace Scsi
''' <summary>
''' A position or a length on a CD in frames (sectors, 75 per second). A position is kept as its
''' LBA, so the MSF address 00:02:00 is frame 0; the difference of two positions is a plain frame
''' count, which converts to Integer and shows as a playing time.
''' </summary>
Public Structure Msf
    Private m_intFrames As Integer

    Public Sub New(ByVal lba As Integer)
        m_intFrames = lba
    End Sub

    ''' <summary>
    ''' The address as the drive reports it in MSF form: 150 frames (2 s) lie before LBA 0.
    ''' </summary>
    Public Shared Function FromMsf(ByVal minute As Integer, ByVal second As Integer, ByVal frame As Integer) As Msf
        Return New Msf((minute * 60 + second) * 75 + frame - 150)
    End Function

    Public Function ToLBA() As Integer
        Return m_intFrames
    End Function

    ''' <summary>
    ''' MM:SS:FF, e.g. 13575 frames give 03:01:00.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0:00}:{1:00}:{2:00}", m_intFrames \ 4500, (m_intFrames \ 75) Mod 60, m_intFrames Mod 75)
    End Function

    Public Shared Operator +(ByVal a As Msf, ByVal frames As Integer) As Msf
        Return New Msf(a.m_intFrames + frames)
    End Operator

    Public Shared Operator -(ByVal a As Msf, ByVal b As Msf) As Msf
        Return New Msf(a.m_intFrames - b.m_intFrames)
    End Operator

    Public Shared Operator >(ByVal a As Msf, ByVal b As Msf) As Boolean
        Return a.m_intFrames > b.m_intFrames
    End Operator

    Public Shared Operator <(ByVal a As Msf, ByVal b As Msf) As Boolean
        Return a.m_intFrames < b.m_intFrames
    End Operator

    Public Shared Operator >=(ByVal a As Msf, ByVal b As Msf) As Boolean
        Return a.m_intFrames >= b.m_intFrames
    End Operator

    Public Shared Operator <=(ByVal a As Msf, ByVal b As Msf) As Boolean
        Return a.m_intFrames <= b.m_intFrames
    End Operator

    Public Shared Widening Operator CType(ByVal a As Msf) As Integer
        Return a.m_intFrames
    End Operator

    Public Shared Widening Operator CType(ByVal a As Msf) As String
        Return a.ToString()
    End Operator
End Structure
End Namespace
