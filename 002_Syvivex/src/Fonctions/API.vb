Imports System.Runtime.InteropServices

Namespace Fonctions
''' <summary>
''' Appels de user32 faits par les contrôles. Là où user32 n'existe pas (Mono), l'appel ne fait
''' rien et rend 0 / False, sauf la position de défilement d'une zone de texte, lue et écrite
''' sur sa barre de défilement gérée (Mono).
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
            Dim Barre As ScrollBar = BarreDefilement(hWnd, nBar)
            If Barre IsNot Nothing Then Return Barre.Value
            Return 0
        End Try
    End Function

    Public Shared Function SetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer
        Try
            Return NativeSetScrollPos(hWnd, nBar, nPos, bRedraw)
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            Dim Barre As ScrollBar = BarreDefilement(hWnd, nBar)
            If Barre Is Nothing Then Return 0
            Dim Ancienne As Integer = Barre.Value
            ' La vue de la zone de texte suit sa barre : pas de message à poster ensuite.
            Barre.Value = Math.Max(Barre.Minimum, Math.Min(nPos, Barre.Maximum))
            Return Ancienne
        End Try
    End Function

    ''' <summary>
    ''' Barre de défilement gérée d'une zone de texte sous Mono (champ vscroll / hscroll de
    ''' TextBoxBase, nBar 1 = verticale), Nothing ailleurs.
    ''' </summary>
    Private Shared Function BarreDefilement(ByVal hWnd As IntPtr, ByVal nBar As Integer) As ScrollBar
        Dim Zone As TextBoxBase = TryCast(Control.FromHandle(hWnd), TextBoxBase)
        If Zone Is Nothing Then Return Nothing
        Dim Champ = GetType(TextBoxBase).GetField(If(nBar = 1, "vscroll", "hscroll"), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        If Champ Is Nothing Then Return Nothing
        Return TryCast(Champ.GetValue(Zone), ScrollBar)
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
