' Stand-in for the COM component "VB6SupportLib.Printer", which VB6Printer creates with CreateObject
' and which can't be had here. It keeps the page state, lays printed text on pages and sends them
' to the named printer through System.Drawing.Printing (CUPS under Mono). Positions are in twips.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

<ProgId("VB6SupportLib.Printer")>
Public Class Printer
    Private Const TwipsPerPoint As Single = 20
    ' VB6's print zones are 14 columns wide.
    Private Const ZoneColumns As Integer = 14

    Private Structure PlacedText
        Public Text As String
        Public X As Single
        Public Y As Single
    End Structure

    Private ReadOnly settings As New PrinterSettings
    Private ReadOnly textFont As New Font(FontFamily.GenericSansSerif, 10)
    Private pages As New List(Of List(Of PlacedText)) From {New List(Of PlacedText)}

    Public Property CurrentX As Single
    Public Property CurrentY As Single
    Public Property DrawMode As Short = 13
    Public Property DrawStyle As Short
    Public Property DrawWidth As Short = 1
    Public Property FillStyle As Short = 1

    Public Sub SetPrinterByName(printerName As String)
        settings.PrinterName = printerName
    End Sub

    Public ReadOnly Property DeviceName As String
        Get
            Return settings.PrinterName
        End Get
    End Property

    ' CUPS drives every printer here, as winspool does on Windows.
    Public ReadOnly Property DriverName As String
        Get
            Return "cups"
        End Get
    End Property

    Public ReadOnly Property Port As String
        Get
            Return "ipp://localhost/printers/" & settings.PrinterName
        End Get
    End Property

    ' There is no Windows device context.
    Public ReadOnly Property hDC As Integer
        Get
            Return 0
        End Get
    End Property

    ' vbPRCMMonochrome is 1 and vbPRCMColor 2.
    Public Property ColorMode As Short
        Get
            Return If(settings.DefaultPageSettings.Color, 2S, 1S)
        End Get
        Set(value As Short)
            settings.DefaultPageSettings.Color = (value = 2)
        End Set
    End Property

    Public Property Copies As Short
        Get
            Return settings.Copies
        End Get
        Set(value As Short)
            settings.Copies = value
        End Set
    End Property

    ' vbPRDPSimplex is 1, vbPRDPHorizontal 2 and vbPRDPVertical 3.
    Public Property Duplex As Short
        Get
            Select Case settings.Duplex
                Case Printing.Duplex.Horizontal : Return 2
                Case Printing.Duplex.Vertical : Return 3
                Case Else : Return 1
            End Select
        End Get
        Set(value As Short)
            settings.Duplex = If(value = 2, Printing.Duplex.Horizontal, If(value = 3, Printing.Duplex.Vertical, Printing.Duplex.Simplex))
        End Set
    End Property

    Public Sub DoPrint(text As String)
        pages.Last().Add(New PlacedText With {.Text = text, .X = CurrentX, .Y = CurrentY})
        CurrentX += TextWidth(text)
    End Sub

    Public Sub DoPrintLine(text As String)
        DoPrint(text)
        CurrentX = 0
        CurrentY += TextHeight("X")
    End Sub

    ' A negative column moves to the next print zone; Tab(n) moves to column n, on the next line
    ' when the current position is already past it.
    Public Sub DoPrintTab(column As Integer)
        Dim columnWidth As Single = TextWidth("0")
        If column < 0 Then
            CurrentX = (Math.Floor(CurrentX / (columnWidth * ZoneColumns)) + 1) * columnWidth * ZoneColumns
        Else
            Dim x As Single = Math.Max(column - 1, 0) * columnWidth
            If x < CurrentX Then CurrentY += TextHeight("X")
            CurrentX = x
        End If
    End Sub

    Public Sub NewPage()
        pages.Add(New List(Of PlacedText))
        CurrentX = 0
        CurrentY = 0
    End Sub

    Public Sub KillDoc()
        pages = New List(Of List(Of PlacedText)) From {New List(Of PlacedText)}
        CurrentX = 0
        CurrentY = 0
    End Sub

    Public Sub EndDoc()
        ' A page begun by NewPage and left empty is not printed.
        If pages.Count > 1 AndAlso pages.Last().Count = 0 Then pages.RemoveAt(pages.Count - 1)
        Dim pageIndex As Integer = 0
        Using document As New PrintDocument()
            document.PrinterSettings = settings
            AddHandler document.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    e.Graphics.PageUnit = GraphicsUnit.Point
                    For Each placed In pages(pageIndex)
                        e.Graphics.DrawString(placed.Text, textFont, Brushes.Black, placed.X / TwipsPerPoint, placed.Y / TwipsPerPoint)
                    Next
                    pageIndex += 1
                    e.HasMorePages = pageIndex < pages.Count
                End Sub
            document.Print()
        End Using
        KillDoc()
    End Sub

    Public Function TextWidth(text As String) As Single
        Return Measure(text).Width
    End Function

    Public Function TextHeight(text As String) As Single
        Return Measure(text).Height
    End Function

    ' Trailing spaces are measured too, as they take room on the line.
    Private Function Measure(text As String) As SizeF
        Using image As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(image),
              format As New StringFormat(StringFormat.GenericTypographic)
            format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            g.PageUnit = GraphicsUnit.Point
            Dim size As SizeF = g.MeasureString(text, textFont, PointF.Empty, format)
            Return New SizeF(size.Width * TwipsPerPoint, size.Height * TwipsPerPoint)
        End Using
    End Function

    Public Function ScaleX(value As Single, fromScale As Integer, toScale As Integer) As Single
        Return Convert(value, fromScale, toScale, 120)
    End Function

    Public Function ScaleY(value As Single, fromScale As Integer, toScale As Integer) As Single
        Return Convert(value, fromScale, toScale, 240)
    End Function

    ' Converts between VB6's scale modes through twips. A scale left out (-32768) is vbHimetric
    ' when converting from, and the printer's own twips when converting to.
    Private Function Convert(value As Single, fromScale As Integer, toScale As Integer, twipsPerCharacter As Single) As Single
        If fromScale = -32768 Then fromScale = 8
        Return value * TwipsPerUnit(fromScale, twipsPerCharacter) / TwipsPerUnit(toScale, twipsPerCharacter)
    End Function

    Private Function TwipsPerUnit(scaleMode As Integer, twipsPerCharacter As Single) As Single
        Select Case scaleMode
            Case 2 : Return TwipsPerPoint
            Case 3 : Return 1440 / 96
            Case 4 : Return twipsPerCharacter
            Case 5 : Return 1440
            Case 6 : Return 1440 / 25.4F
            Case 7 : Return 1440 / 2.54F
            Case 8 : Return 1440 / 2540.0F
            Case Else : Return 1
        End Select
    End Function
End Class
