''' <summary>
''' Declares the user32 call and constants used to broadcast a setting-change message to every
''' top-level window.
''' </summary>
Module Native

    Public Const HWND_BROADCAST = &HFFFF
    Public Const WM_SETTINGCHANGE = &H1A

#Region "Declarations"

    ''' <summary>
    ''' Auto picks the string encoding for lParam to match the platform's entry point.
    ''' </summary>
    Public Declare Auto Function SendMessageTimeout Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As String, ByVal fuFlags As Integer, ByVal uTimeout As Integer, ByRef lpdwResult As IntPtr) As IntPtr

#End Region


End Module
