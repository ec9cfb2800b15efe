Imports WindowsApplication1.BCRDemo.BCRDemo

''' <summary>
''' Drives Form1 through reflection on its non-public members and reuses the recognition session the
''' form opens, so tests see what the form itself shows.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' These flags reach private instance members such as msgbox_text, BCRSession and
    ''' RecognizeBarCodesAndShowResults.
    ''' </summary>
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>
    ''' Runs Action while a timer reads the text of each message box and closes every modal form,
    ''' so a file dialog is cancelled; returns the texts in order.
    ''' </summary>
    Private Shared Function Messages(ByVal Action As Action) As List(Of String)
        Dim Texts As New List(Of String)
        Using Watch As New Timer With {.Interval = 50}
            ' A Windows Forms timer ticks through the message loop, which a modal dialog keeps
            ' pumping, so ticks still fire while Action is blocked in that dialog.
            AddHandler Watch.Tick, Sub()
                                       ' The list is copied first because closing a form changes
                                       ' Application.OpenForms during the loop.
                                       For Each Shown As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           Dim Text = Shown.GetType().GetField("msgbox_text", Members)
                                           If Text IsNot Nothing Then Texts.Add(CStr(Text.GetValue(Shown)))
                                           ' Closing the modal form ends its modal loop, so Action
                                           ' can return.
                                           If Shown.Modal Then Shown.Close()
                                       Next
                                   End Sub
            Watch.Start()
            ' Action runs synchronously on this thread, and disposing the timer at End Using stops
            ' further reads.
            Action()
        End Using
        Return Texts
    End Function

    Private Shared Function Session(ByVal Form As Form1) As Integer
        ' Helpers pass this handle to the library, so their images belong to the same session the
        ' form opened.
        Return CInt(GetType(Form1).GetField("BCRSession", Members).GetValue(Form))
    End Function

    Private Shared Function LoadImage(ByVal Form As Form1, ByVal Name As String) As Integer
        ' Test images come from an Images folder next to the test assembly.
        Dim Folder = Path.GetDirectoryName(GetType(Form1Tests).Assembly.Location)
        Return BCR_LoadImage(Session(Form), Path.Combine(Folder, "Images", Name))
    End Function

    ''' <summary>
    ''' Shows Form1, loads the image on its session and runs Form1's own recognition on it.
    ''' </summary>
    Private Shared Function Recognize(ByVal Name As String) As List(Of String)
        Using Form As New Form1
            Form.Show()
            Dim Image = LoadImage(Form, Name)
            Dim Run = GetType(Form1).GetMethod("RecognizeBarCodesAndShowResults", Members)
            ' Invoking inside Messages lets each message box the method raises be read and
            ' dismissed.
            Recognize = Messages(Sub() Run.Invoke(Form, New Object() {Image}))
            ' The image is freed on its own session before the form is closed.
            BCR_FreeImage(Session(Form), Image)
            Form.Close()
        End Using
    End Function

    <Fact>
    Public Sub Start_ShowsWindowWhoseSessionRecognizesUntilClosed()
        Dim Form As New Form1
        Form.Show()
        Dim Image = LoadImage(Form, "both.bmp")
        Dim Opened = Session(Form)
        Assert.Equal("BCR Demo", Form.Text)
        Assert.Equal(2, Form.Controls.OfType(Of Button).Count())
        ' Kept as a lambda so the same call can be repeated after the form is closed.
        Dim RecognizeBoth = Function() BCR_RecognizeEx(Opened, Image, BCR_2of5Interlaved + BCR_Code39, 4, 3, 16, 2, 1, BCR_NORMAL_QUALITY, BCR_LeftToRight + BCR_RightToLeft, BCR_CHECKDIGIT_ENABLED)
        Assert.Equal(2, RecognizeBoth())
        Form.Close()
        ' Once the form is closed, its session gives -1 instead of the two codes found above.
        Assert.Equal(-1, RecognizeBoth())
        BCR_FreeImage(Opened, Image)
    End Sub

    <Fact>
    Public Sub Clipboard_WithoutBitmap_SaysNoBmp()
        Using Form As New Form1
            Form.Show()
            Dim Button1 = CType(Form.Controls("Button1"), Button)
            Clipboard.Clear()
            Assert.Equal({"No BMP in clipboard !"}, Messages(AddressOf Button1.PerformClick))
            ' Text on the clipboard is not a bitmap, so the result matches the empty case.
            Clipboard.SetText("BCR39J")
            Assert.Equal({"No BMP in clipboard !"}, Messages(AddressOf Button1.PerformClick))
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub File_ShowsEachCodeWithTextOrientationAndType()
        Dim Shown = Recognize("both.bmp")
        Assert.Equal(2, Shown.Count)
        ' Matched by substring with no order, so the text before " of" does not matter.
        Assert.Contains(Shown, Function(M) M.Contains(" of  2 is  BCR39J - Orientation: 1 - Type: 32"))
        Assert.Contains(Shown, Function(M) M.Contains(" of  2 is  01234565 - Orientation: 1 - Type: 1"))
    End Sub

    <Fact>
    Public Sub File_UpsideDown_ReadsRightToLeft()
        Dim Shown = Recognize("upsidedown.bmp")
        Assert.Equal(2, Shown.Count)
        ' The upright image gives orientation 1, and this one gives 2 for each code.
        Assert.All(Shown, Sub(M) Assert.Contains("Orientation: 2", M))
    End Sub

    ''' <summary>
    ''' Form1 verifies check digits: codes without one are not recognized.
    ''' </summary>
    <Fact>
    Public Sub File_WithoutValidCode_SaysNoCode()
        Assert.Equal({"No code recognized !"}, Recognize("blank.bmp"))
        Assert.Equal({"No code recognized !"}, Recognize("nocheck.bmp"))
    End Sub

    <Fact>
    Public Sub File_DialogCancelled_SaysImageNotLoaded()
        Using Form As New Form1
            Form.Show()
            Dim Button2 = CType(Form.Controls("Button2"), Button)
            ' Messages closes the modal file dialog, which counts as cancelling it.
            Assert.Equal({"Image not loaded !"}, Messages(AddressOf Button2.PerformClick))
            Form.Close()
        End Using
    End Sub

End Class
