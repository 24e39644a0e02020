' Supplies module-level replacements for legacy string, byte and pointer built-ins. Byte-oriented
' members treat strings as UTF-16 with two bytes per character: InputB6, LeftB6 and MidB6 turn
' byte counts into characters by integer division, RightB6 by rounding, and LenB6 doubles
' character counts, while AscB6, ChrB6 and InstrB6 work on the real bytes from Encoding.Unicode.
' Calendar6 and IMEStatus6 report fixed zeros, and ObjPtr6 and StrPtr6 throw
' NotSupportedException. The typed VarPtr6 overloads report an unsupported member through
' VB6Errors and then read an address through a user32 CallWindowProc callback.
Imports System.Text
Imports System.Runtime.InteropServices


Public Module VB6ObsoleteMethods

#Region "Obsolete methods"

    '''<exclude/>
    <Obsolete("The Calendar property isn't supported. The Calendar6 replacement property always returns 0 (vbCalGreg). " &
        "Assigning a non-zero value to this property throws an exception.")>
    Public Property Calendar6() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            ' Zero is accepted silently; any other value goes to VB6Errors.UnsupportedMember with
            ' the same text as the Obsolete message.
            If value <> 0 Then
                VB6Errors.UnsupportedMember(Nothing, "The Calendar property isn't supported. The Calendar6 " &
                    "replacement property always returns 0 (vbCalGreg). " &
                    "Assigning a non-zero value to this property throws an exception.")
            End If
        End Set
    End Property

    '''<exclude/>
    Public Function AscB6(ByVal text As String) As Byte
        ' Converts the argument to VB6Variant and hands it to VB6VariantMethods.IsNull6; a true
        ' result goes to VB6Errors.InvalidUseOfNull before the empty check runs.
        If VB6VariantMethods.IsNull6(CType(text, VB6Variant)) Then VB6Errors.InvalidUseOfNull(Nothing)
        ' A Nothing or empty string goes to VB6Errors.InvalidProcedureCall, since it has no first
        ' byte to return.
        If String.IsNullOrEmpty(text) Then VB6Errors.InvalidProcedureCall(Nothing)
        ' Encoding.Unicode is little-endian UTF-16, so this is the low byte of the first code
        ' unit: "A" (U+0041) gives 65, and U+0141 gives &H41 as well.
        Return Encoding.Unicode.GetBytes(text)(0)
    End Function

    '''<exclude/>
    Public Function ChrB6(ByVal code As Byte) As String
        ' Builds the little-endian pair {code, 0}, so the result is one character whose code
        ' equals the byte: 65 gives "A" and 200 gives U+00C8.
        Return Encoding.Unicode.GetString(New Byte() {code, 0})
    End Function

    '''<exclude/>
    <Obsolete("The IMEStatus function isn't supported. The IMEStatus6 replacement method always returns 0. " &
        "In .NET, this functionality is replaced by the DefaultImeMode property of most controls " &
        "and by the ImeMode enumeration, both in the System.Windows.Forms namespace.")>
    Public Function IMEStatus6() As Integer
        Return 0
    End Function

    '''<exclude/>
    <Obsolete("The InputB function isn't supported. The InputB6 replacement method behave like InputString, except it takes the length in bytes instead of characters.")>
    Public Function InputB6(ByVal number As Integer, ByVal filenum As Integer) As String
        ' Whole characters are read: 4 bytes read 2 characters, 3 bytes read 1, and 5 bytes read 2.
        Return FileSystem.InputString(filenum, number \ 2)
    End Function

    '''<exclude/>
    Public Function InstrB6(ByVal text As String, ByVal search As String,
        Optional ByVal compare As CompareMethod = CompareMethod.Binary) As Integer
        ' Without a start argument the search begins at byte 1.
        Return InstrB6_Core(1, text, search, compare)
    End Function

    '''<exclude/>
    Public Function InstrB6(ByVal start As Integer, ByVal text As String,
        ByVal search As String, Optional ByVal compare As CompareMethod = CompareMethod.Binary) As Integer
        ' Start is a 1-based byte offset, so an even start such as 2 begins at the high byte of
        ' character 1, and a match may begin at either byte of a character.
        Return InstrB6_Core(start, text, search, compare)
    End Function

    ''' <summary>
    ''' Returns the 1-based byte position of the first match within the UTF-16 bytes of text, or 0
    ''' when there is none. Each occurrence of search's first byte is found with Array.IndexOf and
    ''' the remaining bytes are compared one by one; a mismatch moves on to the next occurrence. For
    ''' example, InstrB6("AB", "B") searches 41 00 42 00 for 42 00 and returns 3.
    ''' </summary>
    Private Function InstrB6_Core(ByVal start As Integer, ByVal text As String, ByVal search As String,
        Optional ByVal compare As CompareMethod = CompareMethod.Binary) As Integer
        ' Start is a 1-based byte position; values below 1 go to VB6Errors.InvalidProcedureCall
        ' before anything else is checked.
        If start < 1 Then VB6Errors.InvalidProcedureCall(Nothing)
        ' Empty or Nothing text finds nothing and returns 0, even when search is empty too.
        If String.IsNullOrEmpty(text) Then Return 0
        ' An empty search with non-empty text returns start unchanged, even when start lies past
        ' the last byte, because the length check comes later.
        If String.IsNullOrEmpty(search) Then Return start

        ' Text comparison lowercases both strings with the current culture's rules before they
        ' become bytes, so "A" and "a" yield the same byte pair.
        If compare = CompareMethod.Text Then
            text = text.ToLower
            search = search.ToLower
        End If

        ' Encoding.Unicode gives two bytes per UTF-16 code unit, so "AB" becomes 41 00 42 00 and a
        ' non-empty search always has at least two bytes.
        Dim bytes As Byte() = Encoding.Unicode.GetBytes(text)
        Dim searchBytes As Byte() = Encoding.Unicode.GetBytes(search)
        ' Stops the zero-based index start - 1 from exceeding the array length, which
        ' Array.IndexOf would reject; such a start returns 0.
        If start > bytes.Length Then Return 0
        ' IndexOf returns -1 when the first byte is absent, which ends the loop and leads to the
        ' final return of 0.
        Dim index As Integer = Array.IndexOf(bytes, searchBytes(0), start - 1)
        While index <> -1
            ' searchBytes has at least two bytes, so this loop body always runs at least once per
            ' candidate position.
            For b As Integer = 1 To searchBytes.Length - 1
                ' Running off the end of text counts as a mismatch, so a partial match at the tail
                ' is skipped and the scan resumes from index + 1.
                If index + b >= bytes.Length OrElse bytes(index + b) <> searchBytes(b) Then
                    index = Array.IndexOf(bytes, searchBytes(0), index + 1)
                    Exit For
                ElseIf b = searchBytes.Length - 1 Then
                    ' index is the zero-based position of the first matching byte, so adding 1
                    ' gives the 1-based result.
                    Return index + 1
                End If
            Next
        End While

        ' the search byte not found
        Return index + 1
    End Function

    <Obsolete("The LeftB function isn't supported. The LeftB6 replacement method behaves like Left, " &
        "except it takes the length in bytes instead of characters.")>
    Public Function LeftB6(ByVal text As String, ByVal length As Integer) As String
        ' Whole characters are kept: 3 bytes keep 1 character, 5 bytes keep 2, and 6 bytes keep 3.
        Return Left(text, length \ 2)
    End Function

    <Obsolete("The LenB function isn't supported. The LenB6 replacement method returns twice the number of the " &
        "characters (if used with string arguments) or delegates to the System.Runtime.InteropServices.Marshal.SizeOf method " &
        "(if used with Structure arguments).")>
    Public Function LenB6(ByVal text As String) As Integer
        ' Len returns 0 for a Nothing string, so LenB6 of Nothing gives 0, and "abc" gives 6.
        Return Len(text) * 2
    End Function

    <Obsolete("The LenB function isn't supported. The LenB6 replacement method returns twice the number of the " &
        "characters (if used with string arguments) or delegates to the System.Runtime.InteropServices.Marshal.SizeOf method " &
        "(if used with Structure arguments).")>
    Public Function LenB6(ByVal [struct] As Object) As Integer
        ' A string boxed as Object still counts two bytes per character; anything else goes to
        ' Marshal.SizeOf, which gives the unmanaged size of the value's marshaled layout, for
        ' example 4 for a boxed Integer, and throws ArgumentNullException for Nothing.
        If [struct] IsNot Nothing AndAlso TypeOf ([struct]) Is String Then
            Return Len([struct].ToString()) * 2
        Else
            Return Marshal.SizeOf([struct])
        End If
    End Function

    <Obsolete("The MidB function isn't supported. The MidB6 replacement method behaves like Mid, except it takes the start argument in bytes instead of characters.")>
    Public Function MidB6(ByVal text As String, ByVal start As Integer) As String
        ' (start + 1) \ 2 maps a byte position to the character holding it: bytes 1 and 2 give
        ' character 1, bytes 3 and 4 give character 2. A start of 0 maps to 0, which Mid rejects
        ' with ArgumentException.
        Return Mid(text, (start + 1) \ 2)
    End Function

    <Obsolete("The MidB function isn't supported. The MidB6 replacement method behaves like Mid, except it takes the start argument in bytes instead of characters.")>
    Public Function MidB6(ByVal text As String, ByVal start As Integer, ByVal length As Integer) As String
        ' Start maps as in the overload above, and length counts whole characters, so
        ' MidB6(s, 3, 4) returns characters 2 to 3.
        Return Mid(text, (start + 1) \ 2, length \ 2)
    End Function

    ''' <summary>
    ''' Throws the same NotSupportedException as ObjPtr6.
    ''' </summary>
    Friend Function ObjPtr_Core(ByVal var As Object) As Integer
        Throw New NotSupportedException("The ObjPtr function isn't supported.")
    End Function
    <Obsolete("The ObjPtr function isn't supported. The ObjPtr6 replacement method always throws an exception.")>
    Public Function ObjPtr6(ByVal var As Object) As Integer
        Throw New NotSupportedException("The ObjPtr function isn't supported.")
    End Function

    <Obsolete("The RightB function isn't supported. The RightB6 replacement method behaves like Right, " &
        "except it takes the length in bytes instead of characters.")>
    Public Function RightB6(ByVal text As String, ByVal length As Integer) As String
        ' CInt rounds halves to even, so 3 bytes keep 2 characters, 5 keep 2 and 7 keep 4, whereas
        ' LeftB6's integer division keeps 1, 2 and 3.
        Return Right(text, CInt(length / 2))
    End Function

    ''' <summary>
    ''' Throws the same NotSupportedException as StrPtr6.
    ''' </summary>
    Friend Function StrPtr_Core(ByVal var As Object) As Integer
        Throw New NotSupportedException("The StrPtr function isn't supported.")
    End Function
    <Obsolete("The StrPtr function isn't supported. The StrPtr6 replacement method always throws an exception.")>
    Public Function StrPtr6(ByVal var As String) As Integer
        Throw New NotSupportedException("The StrPtr function isn't supported.")
    End Function

    ''' <summary>
    ''' Throws NotSupportedException for any argument; the Object overload of VarPtr6 relies on it.
    ''' </summary>
    Friend Function VarPtr_Core(ByVal var As Object) As Integer
        Throw New NotSupportedException("The VarPtr function isn't supported.")
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Byte) As Integer
        ' The unsupported-member report comes before any native call is made.
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        ' Passes var ByRef, so the marshaler hands CallWindowProc a pointer to the marshaled
        ' value. CallWindowProc calls VarPtrCallback with that pointer as its first argument, and
        ' the callback's return becomes the result. The overloads below work the same way and
        ' differ only in the ByRef type.
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As SByte) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Short) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As UShort) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Integer) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As UInteger) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Long) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As ULong) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Single) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Double) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Decimal) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Date) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByRef var As Char) As Integer
        VB6Errors.UnsupportedMember(Nothing, "The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")
        Return CallWindowProc(AddressOf VarPtrCallback, var, 0, 0, 0)
    End Function
    <Obsolete("The VarPtr function isn't supported. The VarPtr6 replacement method always throws an exception.")>
    Public Function VarPtr6(ByVal var As Object) As Integer
        ' Object arguments go to VarPtr_Core, which throws NotSupportedException, so CInt never
        ' receives a value.
        Return CInt(VarPtr_Core(var))
    End Function

    ''' <summary>
    ''' Matches the four-argument procedure shape that CallWindowProc invokes, with 32-bit values in
    ''' and a 32-bit result out; only the first argument carries data.
    ''' </summary>
    Private Delegate Function VarPtrCallbackDelegate(ByVal address As Integer, ByVal unused1 As Integer,
        ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    ''' <summary>
    ''' There is one declaration per ByRef type, so each VarPtr6 overload binds to a CallWindowProc
    ''' whose second parameter has exactly its argument's type, and Visual Basic creates no
    ''' temporary copy for the ByRef argument.
    ''' </summary>
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Byte,
        ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As SByte,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Short,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As UShort,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Integer,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As UInteger,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Long,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As ULong,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Single,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Double,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Decimal,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Date,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
    ''' <summary>
    ''' Declared Unicode so the Char is marshaled as a two-byte UTF-16 value rather than being
    ''' converted to a one-byte ANSI character, as the default Ansi declarations would do.
    ''' </summary>
    Private Declare Unicode Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal wndProc As VarPtrCallbackDelegate, ByRef var As Char,
    ByVal unused1 As Integer, ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer

    ''' <summary>
    ''' Receives the pointer that CallWindowProc passes as its first argument; the other three
    ''' arguments are the zeros VarPtr6 supplies.
    ''' </summary>
    Private Function VarPtrCallback(ByVal address As Integer, ByVal unused1 As Integer,
        ByVal unused2 As Integer, ByVal unused3 As Integer) As Integer
        ' Echoes the received pointer, which is how the address travels back out through
        ' CallWindowProc's return value.
        Return address
    End Function

#End Region

End Module
