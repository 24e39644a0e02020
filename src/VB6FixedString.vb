Imports System.Runtime.InteropServices

''' <summary>
''' Represents a <c>VB6 Fixed String</c>
''' </summary>
Public Class VB6FixedString
    Implements IVB6FixedString
    Implements ICloneable

    ''' <summary>
    ''' After construction and after every setter, Buffer holds exactly BufferSize characters.
    ''' </summary>
    Private Buffer As String
    Private BufferSize As Integer

    ''' <summary>
    ''' Initializes a new instance of the <see cref="VB6FixedString"/> class with the specified number of elements.
    ''' </summary>
    Public Sub New(size As Integer)
        BufferSize = size
        ' A new fixed string starts as BufferSize null characters.
        Buffer = GetEmptyBuffer(size)
    End Sub

    ''' <summary>
    ''' Creates a deep copy of the current <see cref="VB6FixedString"/> instance.
    ''' </summary>
    ''' <returns>A deep copy of the current <see cref="VB6FixedString"/> instance.</returns>
    Public Function Clone() As VB6FixedString
        ' Return strongly typed result to users.
        Return New VB6FixedString(BufferSize) With {.Value = Me.Value}
    End Function
    ''' <summary>
    ''' The ICloneable member stays private and returns the typed deep copy.
    ''' </summary>
    Private Function CloneObj() As Object Implements ICloneable.Clone
        ' Return deep copy as ICloneable for correct interface implementation.
        Return Me.Clone()
    End Function

    ''' <summary>
    ''' Returns an empty VB6 FixedString buffer.
    ''' </summary>
    Public Shared Function GetEmptyBuffer(size As Integer) As String
        Return New String(ControlChars.NullChar, size)
    End Function

    ''' <summary>
    ''' Manipulates the specified string accordingly to the VB6 FixedString rules:
    ''' The string is truncated if necessary to fit into the specified buffer length.
    ''' If the size of the string is less than the specified buffer length, the remaining 
    ''' space is filled with <c>vbNullChar</c> characters.
    ''' </summary>
    Public Shared Function MakeAsciiZ(value As String, size As Integer) As String
        ' Trailing whitespace is trimmed before null padding; null characters are not
        ' whitespace, so they stay. Example: ("ab  ", 5) gives "ab" plus three nulls.
        Return Truncate(Functions.FixNullString(value).TrimEnd(), size, ControlChars.NullChar)
    End Function

    ''' <summary>
    ''' Converts a <c>VB6FixedString </c> object to a <see cref="System.String" />.
    ''' </summary>
    Public Shared Widening Operator CType(string1 As VB6FixedString) As String
        Return string1.Value
    End Operator

    ''' <summary>
    ''' Converts a <see cref="VB6Variant"/> to a <c>VB6FixedString </c> object.
    ''' </summary>
    Public Shared Widening Operator CType(var As VB6Variant) As VB6FixedString
        Return VB6Variant.ConvertToType(Of VB6FixedString)(var)
    End Operator

    ''' <summary>
    ''' Converts a <c>VB6FixedString </c> object to a <see cref="VB6Variant"/>.
    ''' </summary>
    Public Shared Widening Operator CType(obj As VB6FixedString) As VB6Variant
        Return VB6Variant.ConvertFromType(obj)
    End Operator

    ''' <summary>
    ''' Returns a string representing the value of the fixed string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Value
    End Function

    ''' <summary>
    ''' Manipulates the specified string accordingly to the VB6 FixedString and the VB6 ASCIIZ FixedString rules:
    ''' The string is truncated if necessary to fit into the specified buffer length.
    ''' If the size of the string is less than the specified buffer length, the remaining 
    ''' space is filled with <c>vbNullChar</c> or <c>Space (" ")</c> characters.
    ''' </summary>
    Public Shared Function Truncate(value As String, size As Integer, Optional padChar As Char = " "c) As String
        ' Nothing gives size pad characters, and longer input is cut. Example with size 4:
        ' "abcdef" gives "abcd", and "ab" gives "ab  ".
        If (value Is Nothing) Then
            Return New String(padChar, size)
        ElseIf (value.Length > size) Then
            Return value.Remove(size)
        Else
            Return value.PadRight(size, padChar)
        End If
    End Function

    <DispId(0)>
    Public Property Value As String Implements IVB6FixedString.Value
        Get
            Return Truncate(Me.Buffer, BufferSize, ControlChars.NullChar)
        End Get
        Set(value As String)
            ' Value pads with spaces like a classic fixed-length string; ValueAsciiZ pads with
            ' null characters.
            Me.Buffer = Truncate(value, BufferSize)
        End Set
    End Property

    Public Property ValueAsciiZ As String
        Get
            ' Trailing spaces are trimmed and refilled with nulls: "ab  " at size 4 reads as
            ' "ab" plus two nulls.
            Return Truncate(Me.Buffer.TrimEnd(), BufferSize, ControlChars.NullChar)
        End Get
        Set(value As String)
            Me.Buffer = Truncate(value, BufferSize, ControlChars.NullChar)
        End Set
    End Property

End Class
