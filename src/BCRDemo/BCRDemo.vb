' Declares the recobcr.dll entry points and the bit-flag constants that callers pass to them.
' BCR_Init returns a session handle that every other call except BCR_GetCodesCount takes. An image
' is loaded as a DIB handle and passed to a recognize call, which returns a count. The per-code
' getters are then called with indices from zero to that count minus one. Form1 opens one session
' on Load, frees each file-loaded image after recognition, and calls BCR_Done on FormClosing.
Namespace BCRDemo
''' <summary>
''' Native declarations for recobcr.dll; the constants that Form1 passes are public.
''' </summary>
Public Class BCRDemo

    ' -----------------------------------------------------------------------------------
    ' some consts from BCR

    ' Symbology
    Public Const BCR_2of5Interlaved As Integer = 1
    ''' <summary>
    ''' Each symbology value is a single bit, so several are combined by adding them into CodeType;
    ''' Form1 passes BCR_2of5Interlaved + BCR_Code39, which is 1 + 32 = 33.
    ''' </summary>
    Private Const BCR_2of5IATA As Integer = 2
    Private Const BCR_2of5Industrial As Integer = 4
    Private Const BCR_2of5Matrix As Integer = 8
    Private Const BCR_2of5DataLogic As Integer = 16
    Public Const BCR_Code39 As Integer = 32
    Private Const BCR_PharmaCode As Integer = 64
    Private Const BCR_EAN13 As Integer = 128
    Private Const BCR_EAN8 As Integer = 256
    Private Const BCR_UPCA As Integer = 512
    Private Const BCR_UPCE As Integer = 1024
    Private Const BCR_EXT2 As Integer = 2048
    Private Const BCR_EXT5 As Integer = 4096
    Private Const BCR_CodaBar As Integer = 8192
    Private Const BCR_MSI As Integer = 16384
    Private Const BCR_Code11 As Integer = 32768
    Private Const BCR_Code128 As Integer = 65536
    Private Const BCR_Code93 As Integer = 131072
    Private Const BCR_Code39Extended As Integer = 262144
    ''' <summary>
    ''' Sum of the nineteen symbology bits above, 2^19 - 1, so it selects every symbology at once.
    ''' </summary>
    Private Const BCR_ALL_SYMBOLS As Integer = 524287

    ' Orientation
    Public Const BCR_LeftToRight As Integer = 1
    Public Const BCR_RightToLeft As Integer = 2
    ''' <summary>
    ''' Orientation values are bits combined the same way; Form1's left-to-right plus right-to-left
    ''' gives 3, and BCR_ALL_ORIENTATIONS is 1 + 2 + 4 + 8.
    ''' </summary>
    Private Const BCR_TopToBottom As Integer = 4
    Private Const BCR_BottomToTop As Integer = 8
    Private Const BCR_ALL_ORIENTATIONS As Integer = 15

    ''' <summary>
    ''' Quality values are alternatives, not bits: adding normal and dark (1 + 2) would give the
    ''' light value 3.
    ''' </summary>
    Public Const BCR_NORMAL_QUALITY As Integer = 1
    Private Const BCR_DARK_QUALITY As Integer = 2
    Private Const BCR_LIGHT_QUALITY As Integer = 3
    Public Const BCR_CHECKDIGIT_ENABLED As Integer = 1
    Private Const BCR_CHECKDIGIT_DISABLED As Integer = 0


    ' -----------------------------------------------------------------------------------
    ' BCR APIs

    Public Declare Function BCR_Init Lib "recobcr.dll" (ByVal Name As String, ByVal Key As String) As Integer

    ''' <summary>
    ''' Ends the session returned by BCR_Init, so no session call may follow it.
    ''' </summary>
    Public Declare Sub BCR_Done Lib "recobcr.dll" (ByVal Session As Integer)

    Public Declare Function BCR_Recognize Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal DIBHandle As Integer, ByVal CodeType As Integer, _
    ByVal MaxCodes As Integer, ByVal MinLen As Integer, _
    ByVal MaxLen As Integer, ByVal LaserSize As Integer, _
    ByVal LaserStep As Integer) As Integer

    ''' <summary>
    ''' Returns the number of codes found; Form1 treats any value of zero or less as no code
    ''' recognized.
    ''' </summary>
    Public Declare Function BCR_RecognizeEx Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal DIBHandle As Integer, ByVal CodeType As Integer, _
    ByVal MaxCodes As Integer, ByVal MinLen As Integer, _
    ByVal MaxLen As Integer, ByVal LaserSize As Integer, _
    ByVal LaserStep As Integer, ByVal Quality As Integer, _
    ByVal Orientation As Integer, ByVal VerifyCheckDigit As Integer) As Integer

    Public Declare Function BCR_GetCodesCount Lib "recobcr.dll" () As Integer

    ''' <summary>
    ''' Buffer must already have room for the text; Form1 passes one StringBuilder with capacity
    ''' 65536 and reuses it for every code index.
    ''' </summary>
    Public Declare Function BCR_GetCodeText Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal CodeIndex As Integer, _
    ByVal Buffer As Text.StringBuilder) As Integer

    Public Declare Sub BCR_GetCodeRect Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal CodeIndex As Integer, ByRef Left As Integer, ByRef Top As Integer, _
    ByRef right As Integer, ByRef bottom As Integer)

    Public Declare Function BCR_GetCodeCheck Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal CodeIndex As Integer) As Integer

    Public Declare Function BCR_GetCodeLen Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal CodeIndex As Integer) As Integer

    Public Declare Function BCR_GetCodeType Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal CodeIndex As Integer) As Integer

    Public Declare Function BCR_GetCodeOrientation Lib "recobcr.dll" _
        (ByVal Session As Integer, _
    ByVal CodeIndex As Integer) As Integer

    ''' <summary>
    ''' Form1 treats a returned handle of zero as a failed load and skips recognition; any other
    ''' handle is released with BCR_FreeImage after recognition.
    ''' </summary>
    Public Declare Function BCR_LoadImage Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal FileName As String) As Integer

    Public Declare Sub BCR_FreeImage Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal DIBHandle As Integer)

    Public Declare Function BCR_ImportDDB Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal BitmapHandle As Integer, ByVal PaletteHandle As Integer) As Integer

    ''' <summary>
    ''' Takes the same settings as BCR_RecognizeEx plus Left, Top, Right and Bottom bounds for the
    ''' search area.
    ''' </summary>
    Public Declare Function BCR_RecognizeArea Lib "recobcr.dll" (ByVal Session As Integer, _
    ByVal DIBHandle As Integer, ByVal Left As Integer, ByVal Top As Integer, _
    ByVal Right As Integer, ByVal Bottom As Integer, ByVal CodeType As Integer, _
    ByVal MaxCodes As Integer, ByVal MinLen As Integer, _
    ByVal MaxLen As Integer, ByVal LaserSize As Integer, _
    ByVal LaserStep As Integer, ByVal Quality As Integer, _
    ByVal Orientation As Integer, ByVal VerifyCheckDigit As Integer) As Integer

End Class
End Namespace
