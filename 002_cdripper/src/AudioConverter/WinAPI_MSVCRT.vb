' Exposes the C runtime's fopen and fclose from msvcrt.dll through P/Invoke, with the cdecl
' convention and ANSI file name and mode strings.
Imports System.Runtime.InteropServices

Namespace AudioConverter
Public Module WinAPI_MSVCRT
    Private Const MSVCRT_DLL As String = "msvcrt.dll"

    <DllImport(MSVCRT_DLL, EntryPoint:="fopen", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function fopen(<MarshalAs(UnmanagedType.LPStr)> ByVal filename As String, <MarshalAs(UnmanagedType.LPStr)> ByVal mode As String) As IntPtr
    End Function

    ''' <summary>
    ''' Takes a handle from fopen and returns 0 on success.
    ''' </summary>
    <DllImport(MSVCRT_DLL, EntryPoint:="fclose", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function fclose(ByVal hFile As IntPtr) As Integer
    End Function

End Module
End Namespace
