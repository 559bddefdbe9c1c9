' Declares the ANSI PeekMessage entry point of User32 with a Message structure laid out like the
' native MSG record, so callers can inspect the thread's message queue.
Imports System.Security
Public Class NativeMethods
    <SuppressUnmanagedCodeSecurity()> _
    Public Declare Ansi Function PeekMessage Lib "User32.dll" Alias "PeekMessageA" (ByRef msg As Message, ByVal hWnd As IntPtr, ByVal messageFilterMin As Integer, ByVal messageFilterMax As Integer, ByVal flags As Integer) As Integer

    Public Structure Message
        Public hWnd As IntPtr
        Public msg As UInteger
        Public wParam As IntPtr
        Public lParam As IntPtr
        Public time As UInteger
        Public p As System.Drawing.Point
    End Structure
End Class
