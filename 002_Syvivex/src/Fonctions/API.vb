Imports System.Runtime.InteropServices

Namespace Fonctions
''' <summary>
''' Appels de user32 faits par les contrôles. Là où user32 n'existe pas (Mono), l'appel ne fait
''' rien et rend 0 / False.
''' </summary>
Public Class API

    Private Declare Function NativeHideCaret Lib "user32.dll" Alias "HideCaret" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function NativeGetScrollPos Lib "user32.dll" Alias "GetScrollPos" (ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
    Private Declare Function NativeSetScrollPos Lib "user32.dll" Alias "SetScrollPos" (ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer
    Private Declare Function NativePostMessageA Lib "user32.dll" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean

    Public Shared Function HideCaret(ByVal hWnd As IntPtr) As Boolean
        Try
            Return NativeHideCaret(hWnd)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return False
        End Try
    End Function

    Public Shared Function GetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
        Try
            Return NativeGetScrollPos(hWnd, nBar)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return 0
        End Try
    End Function

    Public Shared Function SetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer
        Try
            Return NativeSetScrollPos(hWnd, nBar, nPos, bRedraw)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return 0
        End Try
    End Function

    Public Shared Function PostMessageA(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Try
            Return NativePostMessageA(hWnd, wMsg, wParam, lParam)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Return False
        End Try
    End Function

End Class
End Namespace
