''' <summary>
''' Declares coredll window functions and constants for use elsewhere. NoTaskbarName briefly sets
''' Capture on Form1, so GetCapture returns that form's window handle, then releases capture. It
''' then reads the window's extended style through index -20, ORs in the no-animation flag and
''' writes the style back. FindWindow, GetWindowLong and SetWindowLong are public; SetWindowPos is
''' declared privately alongside its topmost and show-window constants.
''' </summary>
Module Module3

    Public Declare Function FindWindow Lib "coredll.dll" (ByVal classname As IntPtr, ByVal name As String) As IntPtr

    Private Declare Function SetWindowPos Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean

    Declare Sub SetWindowLong Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal nValue As Integer)

    Declare Function GetWindowLong Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer

    Private Declare Function GetCapture Lib "coredll.dll" Alias "GetCapture" () As IntPtr


    Public WM_CLOSE As Integer = &H10


    Private Const EXSTYLE As Integer = -20
    Private Const WS_EX_NOANIMATION As Integer = &H4000000
    Private Const HWND_TOPMOST As Integer = -1

    Private Const SWP_SHOWWINDOW As Integer = 64

    Public Sub NoTaskbarName()
        Form1.Capture = True
        Dim hnd As IntPtr = GetCapture()
        Form1.Capture = False
        Dim styleValue As Integer = GetWindowLong(hnd, EXSTYLE)
        styleValue = styleValue Or WS_EX_NOANIMATION
        SetWindowLong(hnd, EXSTYLE, styleValue)

    End Sub
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal message As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As IntPtr

    End Function
End Module
