''' <summary>
''' Provides a VB6 compatible Drives object.
''' </summary>
<VB6Object("Scripting.Drives", DefaultMember:="Item")>
Public Class VB6Drives
    Inherits VB6CaseInsensitiveReadOnlyCollection(Of VB6Drive)

    Default Public Overloads ReadOnly Property Item(key As Object) As VB6Drive
        Get
            ' Strings go to the name lookup and anything else is converted with CInt and used as a
            ' position, so a numeric string such as "1" is treated as a name.
            If TypeOf key Is String Then
                Return Me.Item(CStr(key))
            Else
                Return Me.Item(CInt(key))
            End If
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(key As String) As VB6Drive
        Get
            key = Functions.FixNullString(key).ToLower
            ' An empty key returns Nothing without raising; only a non-empty key that matches no
            ' drive raises 35601.
            If key.Length > 0 Then
                ' Only two characters are compared, so "c:\windows" becomes "c:", and "c" alone
                ' also matches "C:" by prefix; the first matching drive in collection order wins.
                If key.Length > 2 Then key = key.Substring(0, 2)
                For Each drive As VB6Drive In Me
                    If drive.Path.ToLower.StartsWith(key) Then
                        Return drive
                    End If
                Next
                Err.Raise(35601, , "Element not found")
            End If
            Return Nothing

        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(index As Integer) As VB6Drive
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Friend Sub New()
        Dim drives() = Environment.GetLogicalDrives
        For i As Integer = 0 To drives.Length - 1
            Dim drive = drives(i)
            ' Each logical drive name, e.g. "C:\", serves both as the collection key and as the
            ' VB6Drive constructor argument.
            Add(drive, New VB6Drive(drive))
        Next
    End Sub
    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6Drives
        Return VB6Variant.ConvertToType(Of VB6Drives)(var)
    End Operator
    Public Shared Widening Operator CType(ByVal obj As VB6Drives) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6Drives)(obj)
    End Operator

End Class
