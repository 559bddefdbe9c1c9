Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Public Class ClearCOM

#Region "ReleaseComObject"
  Public Shared Sub ReleaseComObject(ByVal o As Object)
    If o Is Nothing Then
      Exit Sub
    End If
    If Not Marshal.IsComObject(o) Then
      Exit Sub
    End If
    ' Marshal.ReleaseComObject returns the remaining reference count, so looping until it reaches
    ' zero drops every reference the runtime wrapper holds, however many were added.
    Do
    Loop Until Marshal.ReleaseComObject(o) <= 0
  End Sub
#End Region

End Class
