Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

Public Class WinFormsTests
    <Fact>
    Public Sub ClipboardHoldsTextAndImages()
        Clipboard6.SetText("hi")
        Assert.Equal("hi", Clipboard6.GetText())
        Assert.True(Clipboard6.GetFormat(VBRUN.ClipBoardConstants.vbCFText))
        ' DIB data also reports the vbCFBitmap format. Clear then removes text as well.
        Clipboard6.SetData(New Bitmap(2, 2), VBRUN.ClipBoardConstants.vbCFDIB)
        Assert.True(Clipboard6.GetFormat(VBRUN.ClipBoardConstants.vbCFBitmap))
        Clipboard6.Clear()
        Assert.False(Clipboard6.GetFormat(VBRUN.ClipBoardConstants.vbCFText))
        Clipboard6.SetText("{\rtf1 delta}", VBRUN.ClipBoardConstants.vbCFRTF)
        Assert.True(Clipboard6.GetFormat(VBRUN.ClipBoardConstants.vbCFRTF))
    End Sub

    <Fact>
    Public Sub DoEventsRunsPendingMessages()
        Using form As New Form
            ' BeginInvoke needs a window handle, so the form is shown first.
            form.Show()
            Dim ran As Integer = 0
            form.BeginInvoke(Sub() ran += 1)
            form.BeginInvoke(Sub() ran += 1)
            ' Both queued delegates run within this one call. The return is 1 here with one form
            ' open, and 0 at 402 after the box closes.
            Assert.Equal(1, DoEvents6())
            Assert.Equal(2, ran)
        End Using
    End Sub

    <Fact>
    Public Sub PrinterListsCupsPrintersAndLaysOutText()
        ' The printer list and default name come from System.Drawing.Printing, which CUPS supplies
        ' on this system.
        Assert.Equal(Printing.PrinterSettings.InstalledPrinters.Count, Printers6.Count)
        Assert.Equal(New Printing.PrinterSettings().PrinterName, Printer6.DeviceName)
        ' 1440 twips (vbTwips = 1) make one inch (vbInches = 5).
        Assert.Equal(1.0F, Printer6.ScaleX(1440, 1, 5))
        Assert.True(Printer6.TextWidth("WW") > Printer6.TextWidth("W"))
        ' A number prints with a space before and after it, so X ends at width("a") + width(" 5
        ' ").
        Printer6.Print("a", 5)
        Assert.Equal(Printer6.TextWidth("a") + Printer6.TextWidth(" 5 "), Printer6.CurrentX, 1)
        ' TAB(20) moves to column 20, which is 19 widths of "0" from the left edge.
        Printer6.Print(TAB(20))
        Assert.Equal(19 * Printer6.TextWidth("0"), Printer6.CurrentX, 1)
        ' vbCrLf sets X back to 0 and moves Y down one text height.
        Printer6.Print("x" & vbCrLf)
        Assert.Equal(0.0F, Printer6.CurrentX)
        Assert.Equal(Printer6.TextHeight("X"), Printer6.CurrentY, 1)
        ' TextWidth counts trailing spaces.
        Assert.True(Printer6.TextWidth("7 ") > Printer6.TextWidth("7"))
        ' Print6 with arguments leaves the position after its last item instead of ending the
        ' line. Column 3 lies behind the long text, so TAB(3) moves down a line.
        Printer6.Print("ABCDEFGHIJKLMNOP", TAB(3))
        Assert.Equal(2 * Printer6.TextHeight("X"), Printer6.CurrentY, 1)
        ' Print6 with no arguments ends the line, giving three text heights.
        Printer6.Print()
        Assert.Equal(3 * Printer6.TextHeight("X"), Printer6.CurrentY, 1)
        ' KillDoc discards the page and sets Y back to 0.
        Printer6.KillDoc()
        Assert.Equal(0.0F, Printer6.CurrentY)
        ' The non-public constructor, given an empty printer name, builds a printer whose CurrentX
        ' throws "No default printer".
        Dim unnamed = CType(Activator.CreateInstance(GetType(VB6Printer), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {""}, Nothing), VB6Printer)
        Assert.Equal("No default printer", Assert.Throws(Of ArgumentException)(Function() unnamed.CurrentX).Message)
    End Sub

    <Fact>
    Public Sub EndDocSendsThePagesToThePrinter()
        ' cups-pdf writes each job into the PDF folder of the user who printed it.
        Dim output As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' Files already present are recorded so the new job's PDF can be told apart.
        Dim before As New HashSet(Of String)(If(Directory.Exists(output), Directory.GetFiles(output), {}))
        ' After "Hello" and the line break, 7 and 8 print on the next line, matched at 376.
        Printer6.Print("Hello" & vbCrLf, 7, 8)
        ' A page begun last and left empty isn't printed.
        Printer6.NewPage()
        Printer6.EndDoc()
        Dim written As String = Nothing
        ' Polls up to 100 times, 200 ms apart, about 20 seconds.
        For attempt As Integer = 1 To 100
            If Directory.Exists(output) Then written = Directory.GetFiles(output, "*.pdf").FirstOrDefault(Function(f) Not before.Contains(f))
            If written IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.NotNull(written)
        Threading.Thread.Sleep(500)
        ' pdftotext writes the text to standard output when given "-". pdfinfo's page count of 1
        ' shows the empty last page was dropped.
        Assert.Matches("Hello\s+7 +8", Run("pdftotext", """" & written & """ -"))
        Assert.Matches("Pages: +1\n", Run("pdfinfo", """" & written & """"))
    End Sub

    Private Function Run(command As String, arguments As String) As String
        ' Standard output can only be redirected when UseShellExecute is False.
        Using tool As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Return tool.StandardOutput.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub MsgBoxWaitsForItsAnswer()
        ' This class has no constructor of its own, so the library is set up here.
        InitializeLibrary(Nothing, Nothing, "help.chm", 0, 0)
        ' Closes the box from another thread once it shows, as a user would.
        Dim closer As New Threading.Thread(Sub()
                                               For attempt As Integer = 1 To 100
                                                   Threading.Thread.Sleep(100)
                                                   If Application.OpenForms.Count > 0 Then
                                                       Dim box As Form = Application.OpenForms(0)
                                                       ' Invoke runs Close on the box's own UI thread.
                                                       box.Invoke(Sub() box.Close())
                                                       Exit For
                                                   End If
                                               Next
                                           End Sub)
        closer.Start()
        ' MsgBox6 blocks until the box closes. A box closed without a button press gives Cancel
        ' with OkCancel.
        Assert.Equal(MsgBoxResult.Cancel, MsgBox6("hello", MsgBoxStyle.OkCancel))
        Assert.Equal(0, DoEvents6())
    End Sub
End Class
