' Reports which operating system the process runs on, through RuntimeInformation; network code
' calls IsLinux to choose between ifconfig output and DNS lookup.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.InteropServices


Public Module modOSPlatform
    Public Function IsWindows() As Boolean
        Return RuntimeInformation.IsOSPlatform(OSPlatform.Windows)
    End Function

    Public Function IsLinux() As Boolean
        Return RuntimeInformation.IsOSPlatform(OSPlatform.Linux)
    End Function

    Public Function IsMacOS() As Boolean
        Return RuntimeInformation.IsOSPlatform(OSPlatform.OSX)
    End Function
End Module
