Imports WindowsApplication1.BCRDemo.BCRDemo

Public Class Form1

    ''' <summary>
    ''' Runs one recognition pass on the given DIB and shows each code found; the caller keeps the
    ''' handle and releases it if needed.
    ''' </summary>
    Private Sub RecognizeBarCodesAndShowResults(ByVal DIBHandle As Integer)

        Dim Buffer As New Text.StringBuilder(65536)
        Dim Count As Integer
        Dim Idx As Integer
        Dim Len As Integer
        Dim Orientation As Integer

        ' Up to 4 codes of 3 to 16 characters, laser size 2, step 1.
        Count = BCR_RecognizeEx(BCRSession, DIBHandle, BCR_2of5Interlaved + BCR_Code39, 4, 3, 16, 2, 1, BCR_NORMAL_QUALITY, BCR_LeftToRight + BCR_RightToLeft, BCR_CHECKDIGIT_ENABLED)
        If (Count > 0) Then

            For Idx = 0 To Count - 1

                Len = BCR_GetCodeLen(BCRSession, Idx)
                Call BCR_GetCodeText(BCRSession, Idx, Buffer)
                Orientation = BCR_GetCodeOrientation(BCRSession, Idx)

                MsgBox("Recognized codes " & Str(Idx + 1) & " of " & Str(Count) & " is  " & Buffer.ToString() & " - Orientation: " & Orientation & " - Type: " & BCR_GetCodeType(BCRSession, Idx))

            Next Idx
        Else
            MsgBox("No code recognized !")
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' This application loads an image from clipboard and recognize any barcode from it.

        Dim OwnerWindow As Integer

        vbCFDIB = 8    ' we must init this value because there's an error in function declaration in clipbrd.vb file
        If Clipboard.GetDataObject?.GetDataPresent(DataFormats.Dib) Then
            Call OpenClipboard(OwnerWindow)

            DIBHandle = GetClipboardData(vbCFDIB)
            Call RecognizeBarCodesAndShowResults(DIBHandle)

            ' The clipboard keeps ownership of its handle, so it is not freed here, and it is used
            ' only while the clipboard is open.
            Call CloseClipboard()

        Else
            MsgBox("No BMP in clipboard !")
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Load an image from a file and recognize code

        Dim Dlg As New OpenFileDialog

        Dlg.ShowDialog()
        ' An empty FileName also covers a cancelled dialog.
        If Dlg.FileName <> "" Then


            DIBHandle = BCR_LoadImage(BCRSession, Dlg.FileName)
            If DIBHandle <> 0 Then
                Call RecognizeBarCodesAndShowResults(DIBHandle)

                ' Images loaded by the library are freed by the library once recognition is done.
                Call BCR_FreeImage(BCRSession, DIBHandle)
            Else
                DIBHandle = 0
            End If
        Else
            MsgBox("Image not loaded !")

        End If

    End Sub
    Private BCRSession As Integer
    Private Dummy As Integer
    Private Property vbCFDIB As Integer
    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' We can initialize the BCR library once for all just after the form loaded
        BCRSession = BCR_Init("demo", "demo")

    End Sub

    Private Sub Form1_closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' We can store the session of BCR library instead of init for each image loaded
        Call BCR_Done(BCRSession)

    End Sub

    Private DIBHandle As Integer
End Class
