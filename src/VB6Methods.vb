' Holds application-level objects and one helper. App6 is built per thread on first read from the
' client assembly and its info. Clipboard6 is created lazily and shared across threads.
' AppActivate6 activates a window by process ID when its argument is numeric, and by title
' otherwise.
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic

Partial Public Module VB6Methods

    Friend ApplicationIsExiting As Boolean

    <ThreadStatic>
    Private m_App6 As VB6App
    Public ReadOnly Property App6() As VB6App
        Get
            If m_App6 Is Nothing Then
                m_App6 = New VB6App(VB6SpecialMethods.ClientAssembly, VB6SpecialMethods.ClientInfo)
            End If
            Return m_App6
        End Get
    End Property

    Private m_Clipboard6 As VB6Clipboard
    Public ReadOnly Property Clipboard6() As VB6Clipboard
        Get
            If m_Clipboard6 Is Nothing Then
                m_Clipboard6 = New VB6Clipboard()
            End If
            Return m_Clipboard6
        End Get
    End Property

    Public Sub AppActivate6(titleOrProcessID As Object, Optional wait As Boolean = False)
        If Not IsNumeric(titleOrProcessID) Then
            VB.AppActivate(FixNullString0(titleOrProcessID))
        Else
            VB.AppActivate(CInt(titleOrProcessID))
        End If
    End Sub

End Module
