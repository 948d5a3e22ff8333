' Declares managed copies of the Win32 SYSTEMTIME and TIME_ZONE_INFORMATION layouts, and the
' kernel32 GetTimeZoneInformation call that fills the latter with the current zone's rules.
Imports System.Runtime.InteropServices
Module getTimeZoneTest


    Structure SYSTEMTIME
        Dim wYear As UInt16
        Dim wMonth As UInt16
        Dim wDayOfWeek As UInt16
        Dim wDay As UInt16
        Dim wHour As UInt16
        Dim wMinute As UInt16
        Dim wSecond As UInt16
        Dim wMilliseconds As UInt16
    End Structure
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Structure TIME_ZONE_INFORMATION
        <MarshalAs(UnmanagedType.I4)> _
        Dim Bias As Int32
        ''' <summary>
        ''' ByValTStr with a size of 32 and the Unicode charset places each name as a fixed
        ''' 32-character buffer inside the structure, matching the native layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=32)> _
        Dim StandardName As String
        Dim StandardDate As SYSTEMTIME
        <MarshalAs(UnmanagedType.I4)> _
        Dim StandardBias As Int32
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=32)> _
        Dim DaylightName As String
        Dim DaylightDate As SYSTEMTIME
        <MarshalAs(UnmanagedType.I4)> _
        Dim DaylightBias As Int32

    End Structure


    Declare Auto Function GetTimeZoneInformation Lib "kernel32.dll" (ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As UInt32

End Module
