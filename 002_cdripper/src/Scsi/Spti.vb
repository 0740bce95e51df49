Namespace Scsi
''' <summary>
''' The CD/DVD drives of the system through the Windows SCSI pass-through interface: each drive
''' letter of type DRIVE_CDROM is opened as \\.\X: and Commands sends its CDBs to the selected one
''' with DeviceIoControl(IOCTL_SCSI_PASS_THROUGH_DIRECT).
''' </summary>
Public Class Spti
    Implements IDisposable

    Public Enum ScsiStatus As Byte
        Good = &H0
        CheckCondition = &H2
        Busy = &H8
        ''' <summary>
        ''' Not from the drive: no device is selected or DeviceIoControl failed.
        ''' </summary>
        RequestFailed = &HFF
    End Enum

    Public Enum SenseKey As Byte
        NoSense = &H0
        NotReady = &H2
        MediumError = &H3
        HardwareError = &H4
        IllegalRequest = &H5
        UnitAttention = &H6
    End Enum

    Public Enum AdditionalSenseCode As Byte
        NoAdditionalSenseInformation = &H0
        LogicalUnitNotReady = &H4
        InvalidCommandOperationCode = &H20
        LbaOutOfRange = &H21
        InvalidFieldInCdb = &H24
        MediumMayHaveChanged = &H28
        NoMedia = &H3A
    End Enum

    ''' <summary>
    ''' SCSI_IOCTL_DATA_OUT / _IN / _UNSPECIFIED.
    ''' </summary>
    Public Enum DataDirection As Byte
        DataOut = 0
        DataIn = 1
        Unspecified = 2
    End Enum

    ''' <summary>
    ''' SCSI_ADDRESS: PortNumber, PathId, TargetId and Lun of a drive.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure ScsiAddress
        Public Length As Integer
        Public PortID As Byte
        Public HostAdapter As Byte
        Public Target As Byte
        Public LogicalUnitNumber As Byte
    End Structure

    ''' <summary>
    ''' IO_SCSI_CAPABILITIES; only MaximumTransferLength is read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure IO_SCSI_CAPABILITIES
        Public Length As Integer
        Public MaximumTransferLength As Integer
        Public MaximumPhysicalPages As Integer
        Public SupportedAsynchronousEvents As Integer
        Public AlignmentMask As Integer
        Public TaggedQueuing As Byte
        Public AdapterScansDown As Byte
        Public AdapterUsesPio As Byte
    End Structure

    ''' <summary>
    ''' DataBuffer is pointer-sized, so the structure is 44 bytes in a 32-bit process and 56 in a
    ''' 64-bit one.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SCSI_PASS_THROUGH_DIRECT
        Public Length As Short
        Public ScsiStatus As Byte
        Public PathId As Byte
        Public TargetId As Byte
        Public Lun As Byte
        Public CdbLength As Byte
        Public SenseInfoLength As Byte
        Public DataIn As Byte
        Public DataTransferLength As Integer
        Public TimeOutValue As Integer
        Public DataBuffer As IntPtr
        Public SenseInfoOffset As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Public Cdb() As Byte
    End Structure

    ''' <summary>
    ''' The request followed by room for the sense data the drive returns on CHECK CONDITION.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SCSI_PASS_THROUGH_DIRECT_WITH_BUFFER
        Public Spt As SCSI_PASS_THROUGH_DIRECT
        Public Filler As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=SENSE_LENGTH)> Public SenseBuf() As Byte
    End Structure

    Private Const SENSE_LENGTH As Integer = 32
    Private Const TIMEOUT_SECONDS As Integer = 30
    Private Const DRIVE_CDROM As Integer = 5
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const FILE_SHARE_READ As Integer = 1
    Private Const FILE_SHARE_WRITE As Integer = 2
    Private Const OPEN_EXISTING As Integer = 3
    Private Const IOCTL_SCSI_PASS_THROUGH_DIRECT As Integer = &H4D014
    Private Const IOCTL_SCSI_GET_CAPABILITIES As Integer = &H41010
    Private Const IOCTL_SCSI_GET_ADDRESS As Integer = &H41018
    Private Shared ReadOnly INVALID_HANDLE_VALUE As New IntPtr(-1)

    <DllImport("kernel32.dll", EntryPoint:="GetLogicalDriveStringsA")> _
    Private Shared Function GetLogicalDriveStrings(ByVal nBufferLength As Integer, ByVal lpBuffer() As Byte) As Integer
    End Function
    <DllImport("kernel32.dll", EntryPoint:="GetDriveTypeA")> _
    Private Shared Function GetDriveType(<MarshalAs(UnmanagedType.LPStr)> ByVal lpRootPathName As String) As Integer
    End Function
    <DllImport("kernel32.dll", EntryPoint:="CreateFileA", SetLastError:=True)> _
    Private Shared Function CreateFile(<MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr
    End Function
    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function DeviceIoControl(ByVal hDevice As IntPtr, ByVal dwIoControlCode As Integer, ByVal lpInBuffer As IntPtr, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As IntPtr, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    End Function
    <DllImport("kernel32.dll")> _
    Private Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function

    Private m_lstDevices As New List(Of String)
    Private m_lstAddress As New List(Of ScsiAddress)
    Private m_lstMaxTransfer As New List(Of Integer)
    Private m_hDevice As IntPtr = INVALID_HANDLE_VALUE
    Private m_intSelected As Integer = -1
    Private m_udeSenseKey As SenseKey
    Private m_udeAddSenseCode As AdditionalSenseCode

    ''' <summary>
    ''' Finds the CD drives and reads each one's SCSI address and maximum transfer length. A drive
    ''' that cannot be opened (e.g. without administrator rights) is left out.
    ''' </summary>
    Public Sub New()
        Dim buffer(1023) As Byte
        Dim len As Integer = GetLogicalDriveStrings(buffer.Length, buffer)

        ' "C:\<0>D:\<0><0>": one root per drive.
        For Each root As String In Text.Encoding.ASCII.GetString(buffer, 0, len).Split(New Char() {Chr(0)}, StringSplitOptions.RemoveEmptyEntries)
            If GetDriveType(root) = DRIVE_CDROM Then
                Dim hdl As IntPtr = OpenDevice(root.Substring(0, 2))
                If hdl <> INVALID_HANDLE_VALUE Then
                    Dim addr As New ScsiAddress
                    Dim caps As New IO_SCSI_CAPABILITIES
                    IoControl(hdl, IOCTL_SCSI_GET_ADDRESS, addr)
                    IoControl(hdl, IOCTL_SCSI_GET_CAPABILITIES, caps)
                    CloseHandle(hdl)

                    m_lstDevices.Add(root.Substring(0, 2))
                    m_lstAddress.Add(addr)
                    m_lstMaxTransfer.Add(caps.MaximumTransferLength)
                End If
            End If
        Next
    End Sub

    Private Shared Function OpenDevice(ByVal drive As String) As IntPtr
        Return CreateFile("\\.\" & drive, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
    End Function

    ''' <summary>
    ''' An IOCTL that only returns a structure.
    ''' </summary>
    Private Shared Function IoControl(Of T As Structure)(ByVal hdl As IntPtr, ByVal code As Integer, ByRef data As T) As Boolean
        Dim size As Integer = Marshal.SizeOf(GetType(T))
        Dim p As IntPtr = Marshal.AllocHGlobal(size)
        Dim returned As Integer

        Marshal.StructureToPtr(data, p, False)
        IoControl = DeviceIoControl(hdl, code, IntPtr.Zero, 0, p, size, returned, IntPtr.Zero)
        If IoControl Then data = CType(Marshal.PtrToStructure(p, GetType(T)), T)
        Marshal.FreeHGlobal(p)
    End Function

    Public ReadOnly Property DeviceCount() As Integer
        Get
            Return m_lstDevices.Count
        End Get
    End Property

    ''' <summary>
    ''' The drive, e.g. "D:".
    ''' </summary>
    Public ReadOnly Property Device(ByVal index As Integer) As String
        Get
            Return m_lstDevices(index)
        End Get
    End Property

    Public ReadOnly Property DeviceAddress(ByVal index As Integer) As ScsiAddress
        Get
            Return m_lstAddress(index)
        End Get
    End Property

    ''' <summary>
    ''' The most bytes one command may transfer, e.g. 65536.
    ''' </summary>
    Public ReadOnly Property DeviceMaximumTransferLength(ByVal index As Integer) As Integer
        Get
            Return m_lstMaxTransfer(index)
        End Get
    End Property

    Public ReadOnly Property SelectedDevice() As Integer
        Get
            Return m_intSelected
        End Get
    End Property

    ''' <summary>
    ''' The sense key of the last command that ended in CHECK CONDITION (NoSense otherwise).
    ''' </summary>
    Public ReadOnly Property LastSenseKey() As SenseKey
        Get
            Return m_udeSenseKey
        End Get
    End Property

    Public ReadOnly Property LastAddSenseCode() As AdditionalSenseCode
        Get
            Return m_udeAddSenseCode
        End Get
    End Property

    ''' <summary>
    ''' Opens the drive that the following commands go to, closing the one before.
    ''' </summary>
    Public Function SelectDevice(ByVal index As Integer) As Boolean
        Dispose()
        If index < 0 Or index >= m_lstDevices.Count Then Return False

        m_hDevice = OpenDevice(m_lstDevices(index))
        If m_hDevice = INVALID_HANDLE_VALUE Then Return False

        m_intSelected = index
        Return True
    End Function

    ''' <summary>
    ''' Sends a CDB to the selected drive; length bytes go to or come from buffer. On CHECK
    ''' CONDITION the sense key and additional sense code are kept for LastSenseKey and
    ''' LastAddSenseCode.
    ''' </summary>
    Public Function Execute(ByVal cdb() As Byte, ByVal direction As DataDirection, ByVal buffer As IntPtr, ByVal length As Integer) As ScsiStatus
        Dim sptd As New SCSI_PASS_THROUGH_DIRECT_WITH_BUFFER
        Dim size As Integer = Marshal.SizeOf(sptd)
        Dim returned As Integer
        Dim p As IntPtr
        Dim ok As Boolean

        m_udeSenseKey = SenseKey.NoSense
        m_udeAddSenseCode = AdditionalSenseCode.NoAdditionalSenseInformation
        If m_hDevice = INVALID_HANDLE_VALUE Then Return ScsiStatus.RequestFailed

        sptd.Spt.Length = CShort(Marshal.SizeOf(GetType(SCSI_PASS_THROUGH_DIRECT)))
        sptd.Spt.CdbLength = CByte(cdb.Length)
        sptd.Spt.SenseInfoLength = SENSE_LENGTH
        sptd.Spt.DataIn = direction
        sptd.Spt.DataTransferLength = length
        sptd.Spt.TimeOutValue = TIMEOUT_SECONDS
        sptd.Spt.DataBuffer = buffer
        sptd.Spt.SenseInfoOffset = Marshal.OffsetOf(GetType(SCSI_PASS_THROUGH_DIRECT_WITH_BUFFER), "SenseBuf").ToInt32()
        ReDim sptd.Spt.Cdb(15)
        Array.Copy(cdb, sptd.Spt.Cdb, cdb.Length)
        ReDim sptd.SenseBuf(SENSE_LENGTH - 1)

        p = Marshal.AllocHGlobal(size)
        Marshal.StructureToPtr(sptd, p, False)
        ok = DeviceIoControl(m_hDevice, IOCTL_SCSI_PASS_THROUGH_DIRECT, p, size, p, size, returned, IntPtr.Zero)
        sptd = CType(Marshal.PtrToStructure(p, GetType(SCSI_PASS_THROUGH_DIRECT_WITH_BUFFER)), SCSI_PASS_THROUGH_DIRECT_WITH_BUFFER)
        Marshal.FreeHGlobal(p)

        If Not ok Then Return ScsiStatus.RequestFailed

        ' Fixed-format sense data: the key in the low nibble of byte 2, the code in byte 12.
        If sptd.Spt.ScsiStatus = ScsiStatus.CheckCondition And sptd.Spt.SenseInfoLength > 12 Then
            m_udeSenseKey = sptd.SenseBuf(2) And &HF
            m_udeAddSenseCode = sptd.SenseBuf(12)
        End If

        Return sptd.Spt.ScsiStatus
    End Function

    ''' <summary>
    ''' Closes the selected drive; the list of drives stays.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_hDevice <> INVALID_HANDLE_VALUE Then CloseHandle(m_hDevice)
        m_hDevice = INVALID_HANDLE_VALUE
        m_intSelected = -1
    End Sub
End Class
End Namespace
