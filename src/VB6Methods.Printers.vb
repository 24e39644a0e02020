' Exposes VB6's Printers collection and current Printer as per-thread objects created on first
' read. Assigning Printer6 stores the given printer and clears its PrinterObject. m_Printers6 is
' Friend, so other code in the assembly can also set it.
Imports VB = Microsoft.VisualBasic

Partial Public Module VB6Methods

    <ThreadStatic> Friend m_Printers6 As VB6Printers
    Public ReadOnly Property Printers6() As VB6Printers
        Get
            If m_Printers6 Is Nothing Then
                m_Printers6 = New VB6Printers()
            End If
            Return m_Printers6
        End Get
    End Property

    <ThreadStatic> Private m_Printer6 As VB6Printer
    Public Property Printer6() As VB6Printer
        Get
            If m_Printer6 Is Nothing Then
                m_Printer6 = New VB6Printer
            End If
            Return m_Printer6
        End Get
        Set(ByVal value As VB6Printer)
            m_Printer6 = value
            ' delete any associated printer object
            m_Printer6.PrinterObject = Nothing
        End Set
    End Property

End Module
