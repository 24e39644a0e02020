' Declares Win32 and OLE Automation entry points used for device contexts, device capabilities,
' locale data and VARIANT formatting, and adds a handle counter that forces garbage collection as
' handles pile up. HandleCollector keeps a shared, growable array of HandleType entries, and
' RegisterType hands out 1-based ids into it. Add and Remove take such an id, subtract one to
' reach the entry, and adjust that entry's live count. When a count passes its threshold, a full
' collection runs and the threshold is raised relative to the current count. All members are
' shared, and the private constructor blocks instances.
Namespace Compatibility.VB6
Friend NotInheritable Class NativeMethods

    Friend Shared NullIntPtr As New IntPtr(0)
    Friend Shared InvalidIntPtr As New IntPtr(-1)

#Region "User32 dll"
    ''' <param name="hWnd">A handle to the window whose device context is to be retrieved. If this value is <c>NULL</c>, <see cref="GetDC"/> retrieves the device context for the entire screen.</param>
    ''' <returns>
    ''' If the function succeeds, the return value is a handle to the device context for the specified window's client area.
    ''' <para>If the function fails, the return value is <c>NULL</c>.</para>
    ''' </returns>
    Friend Declare Auto Function GetDC Lib "user32" (ByVal hWnd As IntPtr) As IntPtr

#End Region

#Region "GDI32 dll"
    ''' <returns>For nonraster devices, the return value is dependent on the particular information requested.</returns>
    Friend Declare Auto Function GetDeviceCaps Lib "gdi32" (ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer

#End Region

#Region "Kernel32 dll"
    ''' <summary>
    ''' GetLocaleInfoA is the ANSI form, so the locale text comes back through the ByRef string in
    ''' the system code page, with cchData giving the buffer size in characters.
    ''' </summary>
    Friend Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" (ByVal lcid As Integer, _
                                                                          ByVal LCType As Integer, _
                                                                          ByRef lpLCData As String, _
                                                                          ByVal cchData As Integer) As Integer
    Friend Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer

#End Region

#Region "User32 dll"
    ''' <summary>
    ''' A device context obtained from GetDC has to be handed back through ReleaseDC with the same
    ''' window handle.
    ''' </summary>
    Friend Declare Auto Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

#End Region

#Region "OleAut32 dll"

    ''' <summary>
    ''' The Unicode form formats the VARIANT that pvariant points to with the format string and
    ''' returns the text through sb; the Integer result is an HRESULT.
    ''' </summary>
    Friend Declare Unicode Function VarFormat Lib "oleaut32.dll" (ByVal pvariant As IntPtr, _
                                                   ByRef sFmt As String, _
                                                   ByVal dow As Integer, _
                                                   ByVal woy As Integer, _
                                                   ByVal dwFlags As Integer, _
                                                   ByRef sb As String) As Integer

    ''' <summary>
    ''' VariantInit prepares the memory at the pointer as an empty VARIANT; VariantClear releases
    ''' whatever the VARIANT holds, so each initialised VARIANT should be cleared after use.
    ''' </summary>
    Friend Declare Function VariantClear Lib "oleaut32.dll" (ByVal pObject As IntPtr) As Integer

    Friend Declare Sub VariantInit Lib "oleaut32.dll" (ByVal pObject As IntPtr)

#End Region

#Region "Handle Collector"

    ''' <summary>This class allows us to track what kinds of handles we are using in what frequency.</summary>
    Friend NotInheritable Class HandleCollector
        Private Shared m_handleTypeCount As Integer = 0
        Private Shared m_handleTypes As HandleType() = Nothing
        ''' <summary>
        ''' Guards only the growth of the shared array and its count in RegisterType; each
        ''' HandleType locks itself for its own counters.
        ''' </summary>
        Private Shared m_syncObject As New Object()

        ''' <summary>
        ''' The type argument must be an id returned by RegisterType, because the array holds
        ''' entries at zero-based positions id minus one.
        ''' </summary>
        Friend Shared Function Add(ByVal handle As IntPtr, ByVal type As Integer) As IntPtr

            m_handleTypes(type - 1).Add(handle)
            Return handle
        End Function

        Friend Shared Function RegisterType(ByVal typeName As String, ByVal expense As Integer, ByVal initialThreshold As Integer) As Integer
            SyncLock m_syncObject
                ' The array is created on the first call, when it is still Nothing, and grown
                ' whenever it is full. ReDim sets the upper bound, so count plus 10 gives room for
                ' 11 entries.
                If 0 = m_handleTypeCount OrElse m_handleTypeCount = m_handleTypes.Length Then
                    ReDim Preserve m_handleTypes(m_handleTypeCount + 10)
                End If

                m_handleTypes(m_handleTypeCount) = New HandleType(typeName, expense, initialThreshold)
                m_handleTypeCount += 1

                ' The count after the increment is returned, so the first type gets id 1, which is
                ' why Add and Remove subtract one.
                Return m_handleTypeCount
            End SyncLock
        End Function

        Friend Shared Function Remove(ByVal handle As IntPtr, ByVal type As Integer) As IntPtr
            Return m_handleTypes(type - 1).Remove(handle)
        End Function

        Private Class HandleType
            Public ReadOnly m_name As String
            Private ReadOnly m_deltaPercent As Integer
            Dim m_handleCount As Integer
            Dim m_threshHold As Integer

            Public Sub New()
            End Sub

            Public Sub New(ByVal Name As String, ByVal expense As Integer, ByVal initialThreshold As Integer)

                m_name = Name
                m_threshHold = initialThreshold
                m_handleCount = 0
                ' A higher expense leaves a smaller growth margin after each collection, so
                ' costlier handles trigger collections sooner.
                m_deltaPercent = 100 - expense
            End Sub

            Public Sub Add(ByVal handle As IntPtr)

                SyncLock Me
                    m_handleCount += 1
                    If NeedCollection() Then
                        System.GC.Collect()
                        Collected()
                    End If
                End SyncLock
            End Sub

            Public Sub Collected()

                SyncLock Me
                    ' For the GDI type registered below (expense 90, threshold 50), the margin is
                    ' 10 percent. The 51st Add exceeds 50, forces a collection, and sets the
                    ' threshold to 51 + Round(5.1) = 56.
                    m_threshHold = m_handleCount + CInt(Math.Round(m_handleCount * m_deltaPercent / 100))
                End SyncLock
            End Sub

            Public Function NeedCollection() As Boolean

                SyncLock Me
                    Return m_handleCount > m_threshHold
                End SyncLock
            End Function

            Public Function Remove(ByVal handle As IntPtr) As IntPtr
                SyncLock Me
                    ' Only the count drops; the threshold stays as it is until the next
                    ' collection, and the handle is returned unchanged so a call can wrap this
                    ' method.
                    m_handleCount -= 1
                    Return handle
                End SyncLock
            End Function
        End Class
    End Class

    Friend NotInheritable Class CommonHandles
        ''' <summary>
        ''' The id is registered when the class is first initialised, with expense 90 and a starting
        ''' threshold of 50 handles.
        ''' </summary>
        Public Shared ReadOnly GDI As Integer = HandleCollector.RegisterType("GDI", 90, 50)

        Private Sub New()
        End Sub
    End Class

    Public Delegate Sub HandleChangeEventHandler(ByVal handleType As String, ByVal handleValue As IntPtr, ByVal currentHandleCount As Integer)

#End Region

#Region "Structures"

    Friend Structure FILETIME
        Friend dwLowDateTime As Integer
        Friend dwHighDateTime As Integer
    End Structure

#End Region

    Private Sub New()
    End Sub

End Class
End Namespace
