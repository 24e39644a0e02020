Imports System.ComponentModel
Imports System.Drawing.Printing

''' <summary>
''' Represents a printer.
''' </summary>
<VB6Object("VB.Printer", DependsOnComClasses:="VB6SupportLib.Printer")>
Public Class VB6Printer

    ''' <summary>
    ''' Represents an unsupported option.
    ''' </summary>
    Private Const MISSINGVAL As Short = -32768

    '''<summary>
    ''' Hosts the underlying printer object.
    '''</summary>
    Private m_Printer As Object

    '''<summary>
    ''' Contains the name of the device to be used when the real printer object is created.
    '''</summary>
    Friend m_DeviceName As String = Nothing

    '''<summary>
    ''' Specifies or determines the color mode when printing with a color printer.
    '''</summary>
    Public Property ColorMode As Short
        Get
            ' Every member below reads or writes through PrinterObject, so the first access
            ' creates the printing component and throws when no device name is known.
            Return PrinterObject.ColorMode
        End Get
        Set(value As Short)
            PrinterObject.ColorMode = value
        End Set
    End Property

    '''<summary>
    ''' Specifies or determines the number of copies to be printed.
    '''</summary>
    Public Property Copies As Short
        Get
            Return PrinterObject.Copies
        End Get
        Set(value As Short)
            PrinterObject.Copies = value
        End Set
    End Property

    '''<summary>
    ''' Specifies or determines the horizontal distance between the left edge 
    ''' of the object and the current drawing position.
    '''</summary>
    Public Property CurrentX As Single
        Get
            Return PrinterObject.CurrentX
        End Get
        Set(value As Single)
            PrinterObject.CurrentX = value
        End Set
    End Property

    '''<summary>
    ''' Specifies or determines the vertical distance between the top edge 
    ''' of the object and the current drawing position.
    '''</summary>
    Public Property CurrentY As Single
        Get
            Return PrinterObject.CurrentY
        End Get
        Set(value As Single)
            PrinterObject.CurrentY = value
        End Set
    End Property

    '''<summary>
    ''' Returns the name of the printing device.
    '''</summary>
    Public ReadOnly Property DeviceName As String
        Get
            ' Returns the stored name without creating the printing component, so it works
            ' even when no component has been created yet.
            If m_DeviceName IsNot Nothing Then Return m_DeviceName
            Return PrinterObject.DeviceName
        End Get
    End Property

    '''<summary>
    ''' Returns or sets the appearance of the output for screen and printer objects
    ''' or the pen when drawing in graphics methods.
    '''</summary>
    Public Property DrawMode As Short
        Get
            Return PrinterObject.DrawMode
        End Get
        Set(value As Short)
            PrinterObject.DrawMode = value
        End Set
    End Property

    '''<summary>
    ''' Returns or sets the line style for output from graphics methods on screen 
    ''' and printer objects.
    '''</summary>
    Public Property DrawStyle As Short
        Get
            Return PrinterObject.DrawStyle
        End Get
        Set(value As Short)
            PrinterObject.DrawStyle = value
        End Set
    End Property

    '''<summary>
    ''' Returns or sets the line width for output from graphics methods on a screen 
    ''' and printer objects.
    '''</summary>
    Public Property DrawWidth As Short
        Get
            Return PrinterObject.DrawWidth
        End Get
        Set(value As Short)
            PrinterObject.DrawWidth = value
        End Set
    End Property

    '''<summary>
    ''' Returns the name of the device driver.
    '''</summary>
    Public ReadOnly Property DriverName As String
        Get
            Return PrinterObject.DriverName
        End Get
    End Property

    '''<summary>
    ''' Determines two-sided (duplex) or one-sided (simplex) printing.
    '''</summary>
    Public Property Duplex As Short
        Get
            Return PrinterObject.Duplex
        End Get
        Set(value As Short)
            PrinterObject.Duplex = value
        End Set
    End Property

    '''<summary>
    ''' Determines the pattern filling a rectangular region drawn by graphics methods on 
    ''' printer objects.
    '''</summary>
    Public Property FillStyle As Short
        Get
            Return PrinterObject.FillStyle
        End Get
        Set(value As Short)
            PrinterObject.FillStyle = value
        End Set
    End Property

    '''<summary>
    ''' Returns the operating system device context (hDC - handle to device context).
    ''' Use this property with graphics methods as you would use the hDC property with 
    ''' similar methods in other programming environments.
    '''</summary>
    Public ReadOnly Property hDC As Integer
        Get
            Return PrinterObject.hDC
        End Get
    End Property

    '''<summary>
    ''' Returns port connection for an device.
    '''</summary>
    Public ReadOnly Property Port As String
        Get
            Return PrinterObject.Port
        End Get
    End Property

    '''<summary>
    ''' Provides the underlying printer object.
    '''</summary>
    Public Property PrinterObject As Object
        Get
            ' The component is created lazily, on first use, from the device name stored at
            ' that moment.
            If m_Printer Is Nothing Then
                ' An empty or missing name, such as when no default printer was found, fails
                ' here on every access instead of creating a component.
                If String.IsNullOrEmpty(m_DeviceName) Then
                    Throw New System.ArgumentException("No default printer")
                End If
                m_Printer = CreateObject("VB6SupportLib.Printer", "")
                m_Printer.SetPrinterByName(m_DeviceName)
            End If
            Return m_Printer
        End Get
        Set(value As Object)
            ' Setting Nothing discards the component; the next read creates a new one from
            ' m_DeviceName.
            m_Printer = value
        End Set
    End Property

    '''<summary>
    ''' Creates a new instance of this class.
    '''</summary>
    Public Sub New()
        MyBase.New()
        ' Starts with the system default printer's name; if that is empty, PrinterObject
        ' throws on first use.
        m_DeviceName = VB6Utils.GetDefaultPrinterName
    End Sub

    '''<summary>
    ''' Creates a new instance of this class.
    '''</summary>
    Friend Sub New(printerName As String)
        MyBase.New()
        m_DeviceName = printerName
    End Sub

    '''<summary>
    ''' Indicates that your application has finished sending output to a printer.
    '''</summary>
    Public Sub EndDoc()
        PrinterObject.EndDoc
    End Sub

    '''<summary>
    ''' Terminates a print job, and clears the contents of the printer's spooler.
    '''</summary>
    Public Sub KillDoc()
        PrinterObject.KillDoc
    End Sub

    '''<summary>
    ''' Advances to a new page on a printer device.
    '''</summary>
    Public Sub NewPage()
        PrinterObject.NewPage
    End Sub

    '''<summary>
    ''' Converts a VB6Variant object into a VB6Printer object.
    '''</summary>
    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6Printer
        Return VB6Variant.ConvertToType(Of VB6Printer)(var)
    End Operator

    '''<summary>
    ''' Converts a VB6Printer object into a VB6Variant object.
    '''</summary>
    Public Shared Widening Operator CType(ByVal obj As VB6Printer) As VB6Variant
        Return VB6Variant.ConvertFromType(obj)
    End Operator

    '''<summary>
    ''' Prints formatted output to a printer.
    '''</summary>
    <VB6Annotation(GraphicMethod:=True)>
    Public Sub Print(ParamArray arguments() As Object)
        PrintCore(arguments)
    End Sub

    Private Sub PrintCore(ParamArray arguments() As Object)
        ' A call with no arguments ends the current line.
        If arguments Is Nothing OrElse arguments.Length = 0 Then PrinterObject.DoPrintLine("") : Return
        For Each arg In arguments
            ' A tab value of 0 means the argument is text; any other value is sent as a tab
            ' position instead of text.
            Dim tab As Integer = Nothing
            Dim prepStr = VB6Utils.PrepareValueForPrint(tab, arg)
            If tab = Nothing Then
                ' Every piece except the last is printed with a line end. The last is printed
                ' without one, so the next Print continues on that line. Example: "a" & vbCrLf
                ' & "b" prints "a" and ends the line, then prints "b" and leaves the line
                ' open.
                Dim strs() As String = Functions.SplitLines(prepStr)
                For e = 0 To strs.Length - 2
                    PrinterObject.DoPrintLine(strs(e))
                Next
                Dim s = strs.Last
                PrinterObject.DoPrint(s)
            Else
                PrinterObject.DoPrintTab(tab)
            End If
        Next
    End Sub

    '''<summary>
    ''' Retrieves the horizontal scale setting for the specified object.
    '''</summary>
    Public Function ScaleX(w As Single, Optional fromScale As Integer = MISSINGVAL, _
       Optional toScale As Integer = MISSINGVAL) As Single
        ' Scale arguments left out are passed on as -32768, which marks them as not given.
        Return PrinterObject.ScaleX(w, fromScale, toScale)
    End Function

    '''<summary>
    ''' Retrieves the vertical scale setting for the specified object.
    '''</summary>
    Public Function ScaleY(h As Single, Optional fromScale As Integer = MISSINGVAL, _
       Optional toScale As Integer = MISSINGVAL) As Single
        ' Scale arguments left out are passed on as -32768, which marks them as not given.
        Return PrinterObject.ScaleY(h, fromScale, toScale)
    End Function

    '''<summary>
    ''' Sets the printer device.
    '''</summary>
    Friend Sub SetPrinterByName(printerName As String)
        ' The stored name is used the next time PrinterObject has to create the component, and a
        ' component already created is switched to it.
        m_DeviceName = printerName
        If m_Printer IsNot Nothing Then m_Printer.SetPrinterByName(printerName)
    End Sub

    '''<summary>
    ''' Returns the height of a text string based on the current font stored in the object's 
    ''' Font.
    '''</summary>
    Public Function TextHeight(str As String) As Single
        Return PrinterObject.TextHeight(str)
    End Function

    '''<summary>
    ''' Returns the main width of a text string based upon the current font stored in 
    ''' the object's Font.
    '''</summary>
    Public Function TextWidth(str As String) As Single
        Return PrinterObject.TextWidth(str)
    End Function

End Class

''' <summary>
''' Provides access to the printer(s).
''' </summary>
<VB6Object("VB.Printers", DefaultMember:="Item")>
Public Class VB6Printers
    Inherits VB6ReadOnlyCollection(Of VB6Printer)

    ''' <summary>
    ''' A separate instance from the entries in the collection, created from the default printer
    ''' name before the constructor runs; Refresh does not replace it.
    ''' </summary>
    Private m_Default As New VB6Printer

    '''<summary>
    ''' Represents the default printer for the system.
    '''</summary>
    Public ReadOnly Property [Default] As VB6Printer
        Get
            Return m_Default
        End Get
    End Property

    '''<summary>
    ''' Provides access to the installed printer(s).
    '''</summary>
    Public Sub New()
        MyBase.New()
        Refresh()
    End Sub

    '''<summary>
    ''' Converts a VB6Variant object into a VB6Printers object.
    '''</summary>
    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6Printers
        Return VB6Variant.ConvertToType(Of VB6Printers)(var)
    End Operator

    '''<summary>
    ''' Converts a VB6Printers object into a VB6Variant object.
    '''</summary>
    Public Shared Widening Operator CType(ByVal obj As VB6Printers) As VB6Variant
        Return VB6Variant.ConvertFromType(obj)
    End Operator

    '''<summary>
    ''' Reloads the installed printers.
    '''</summary>
    Public Sub Refresh()
        ' Clears first so that adding a printer that is already listed does not throw
        ' "Duplicate key".
        Clear()
        For Each printer As String In PrinterSettings.InstalledPrinters
            ' Each installed printer is stored under its name and gets its own instance;
            ' printer names must be unique or Add throws.
            Add(printer, New VB6Printer(printer))
        Next
        ' Reset after the list is rebuilt, so that m_Printers6 is never left holding a value
        ' set before the refresh.
        VB6Methods.m_Printers6 = Nothing
    End Sub

End Class
