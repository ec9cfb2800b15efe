''' <summary>
''' The Windows clipboard calls that Form1 makes.
''' </summary>
Module clipbrd

    Public Declare Function OpenClipboard Lib "user32" (ByVal hwnd As Integer) As Integer

    Public Declare Function GetClipboardData Lib "user32" (ByVal wFormat As Integer) As Integer

    Public Declare Function CloseClipboard Lib "user32" () As Integer

End Module
