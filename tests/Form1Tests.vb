''' <summary>
''' Tests Form1's Button1 in a fresh temporary folder set as the current directory, using
''' ClickButton1 to get the message box text. A timer reads the box's private text field by
''' reflection and closes the box. One test then decodes the written bitmap; the other blocks the
''' write first.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Clicks Button1 of a shown Form1 with the given folder as working folder, and returns the text
    ''' of the message box that the click opens, which a timer reads and closes.
    ''' </summary>
    Private Shared Function ClickButton1(ByVal folder As String) As String
        ' Stays Nothing if no other form appears before the click returns.
        Dim shown As String = Nothing
        Directory.SetCurrentDirectory(folder)
        Using form As New Form1, timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' Any open form other than Form1 is taken to be the message
                                       ' box.
                                       Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form)
                                       If box IsNot Nothing Then
                                           shown = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                           box.Close()
                                       End If
                                   End Sub
            form.Show()
            ' Started before the click, so a tick can read and close the box the click opens.
            timer.Start()
            CType(form.Controls("Button1"), Button).PerformClick()
        End Using
        Return shown
    End Function

    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Public Sub Button1WritesTheTextAsQRCodeWithOneCharacterStarred()
        Dim folder = NewFolder()
        Assert.Equal("SUccess, Trial version will replace some char of input with '*' randomly", ClickButton1(folder))
        Using picture As New Bitmap(Path.Combine(folder, "c:\pic4.bmp"))
            Assert.Equal(New Size(124, 124), picture.Size)
            Dim text = New BarcodeReader().Decode(picture).Text
            Dim star = text.IndexOf("*"c)
            ' If the decoded text is "9012*45678", star is 4, and "901245678" with "*" inserted at
            ' 4 gives it back, so exactly one character is starred.
            Assert.Equal("9012345678".Remove(star, 1).Insert(star, "*"), text)
        End Using
    End Sub

    <Fact>
    Public Sub Button1SaysFailedWhenTheFileCannotBeWritten()
        Dim folder = NewFolder()
        ' A directory already sitting at the bitmap's path keeps the file from being written.
        Directory.CreateDirectory(Path.Combine(folder, "c:\pic4.bmp"))
        Assert.Equal("failed", ClickButton1(folder))
    End Sub
End Class
