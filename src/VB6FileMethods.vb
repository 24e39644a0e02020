' Wraps the Microsoft.VisualBasic FileSystem file-number calls with a table of its own, indexed by
' file number, that holds an open flag, the requested mode, the record length and an end-of-file
' marker. FileOpen6 must fill a slot before most other calls, because they check it through
' CheckFileNumber. Random files are really opened as Binary, so AlignToRecordBoundary, FileSeek6
' and Loc6 turn record numbers into byte positions and back. FileGet6 and FilePut6 choose a layout
' from the value's runtime type and raise StructureNestLevel while they walk structures or element
' arrays. EOF6, CheckFileEOF, FileSeek6 and FileSetEOF6 share the EOFSeek marker to decide when
' end of file is reported.
Option Strict Off

Imports System.Text

Public Module VB6FileMethods

    ''' <summary>
    ''' Valid file numbers run from 1 to this value. The table below has one more slot than that,
    ''' and slot 0 is never opened because CheckFileNumber rejects 0.
    ''' </summary>
    Private Const MAXFILENUMBER As Integer = 255

    ''' <summary>
    ''' One slot per file number. FileOpen6 fills a slot, FileClose6 resets it to its default
    ''' (IsOpen False), and FileReset6 replaces the whole array. The table knows only about files
    ''' opened through FileOpen6.
    ''' </summary>
    Private OpenFileInfos(MAXFILENUMBER) As OpenFileInfo
    ''' <summary>
    ''' A single counter for the whole module, shared by every file number. It is above zero while a
    ''' structure or an element array is being read or written. While it is raised,
    ''' AlignToRecordBoundary does nothing and IsFixedLengthString no longer treats strings as fixed
    ''' by default.
    ''' </summary>
    Private StructureNestLevel As Integer = 0
    ''' <summary>
    ''' Used by the number parsers so that "." is always the decimal separator, whatever the current
    ''' culture is.
    ''' </summary>
    Private usCulture As New Globalization.CultureInfo("en-US")
    ''' <summary>
    ''' Matches only the leading numeric part of a token: optional spaces, a sign, digits, an
    ''' optional fraction and an optional exponent. For example, "  -3.25xyz" matches "  -3.25". The
    ''' parsers use it as a fallback when the whole token does not parse.
    ''' </summary>
    Private reNumber As New Text.RegularExpressions.Regex("^\s*[+-]?\d+(\.\d+)?([EDed][+-]?\d+)?")

    ''' <summary>
    ''' Mode keeps the mode the caller asked for, even though a Random file is opened as Binary.
    ''' RecordLength is stored as given, and a value of zero or less means 128. EOFSeek is -1 when
    ''' no end has been seen, a Seek position once EOF6 first sees the end, and Long.MaxValue after
    ''' a read found the file already at its end.
    ''' </summary>
    Private Structure OpenFileInfo
        Public IsOpen As Boolean
        Public Mode As OpenMode
        Public RecordLength As Integer
        Public EOFSeek As Long
    End Structure

    ''' <summary>
    ''' Moves a Random file to the start of a record and then sets recordNumber to -1. Later
    ''' FileSystem calls see the file as Binary, so they must read or write at the current position
    ''' instead of taking a record number of their own. With a record length of 128, record 3 gives
    ''' byte offset 256, which is Seek 257.
    ''' </summary>
    Private Sub AlignToRecordBoundary(fileNumber As Integer, ByRef recordNumber As Long)
        CheckFileNumber(fileNumber)
        'only if we're in Random, and not already aligning a structure
        If OpenFileInfos(fileNumber).Mode = OpenMode.Random AndAlso StructureNestLevel <= 0 Then
            Dim recordLen As Integer = GetRecordLength(fileNumber)
            ' Seek is 1-based, so subtracting 1 gives a zero-based byte offset that can be divided
            ' by the record length.
            Dim curByte As Long = FileSystem.Seek(fileNumber) - 1
            Dim destByte As Long = curByte
            If recordNumber >= 0 Then
                destByte = recordLen * (recordNumber - 1)
            ElseIf (curByte Mod recordLen) <> 0 Then
                destByte = (curByte \ recordLen + 1) * recordLen
            End If
            ' Seeks only when the position has to change.
            If destByte <> curByte Then FileSystem.Seek(fileNumber, destByte + 1)

            recordNumber = -1
        End If
    End Sub

    ''' <summary>
    ''' Walks the public fields in the order GetFields returns them and reads each one from a
    ''' BinaryReader over the bytes. In this layout a Boolean takes one byte, and a date is a Double
    ''' passed to DoubleToDate6.
    ''' </summary>
    Private Sub ByteArrayToStructure(Of T)(ByRef [struct] As T, bytes As Byte())
        Dim reader As New IO.BinaryReader(New IO.MemoryStream(bytes))
        Dim fields As System.Reflection.FieldInfo() = [struct].GetType().GetFields()

        For i As Integer = 0 To fields.Length - 1
            Dim fi As Reflection.FieldInfo = fields(i)
            Dim fieldType As Type = fi.FieldType

            Dim readValue As Object = Nothing
            If fieldType.Equals(GetType(Boolean)) Then
                readValue = reader.ReadBoolean()

            ElseIf fieldType.Equals(GetType(Short)) Then
                readValue = reader.ReadInt16()

            ElseIf fieldType.Equals(GetType(Integer)) Then
                readValue = reader.ReadInt32()

            ElseIf fieldType.Equals(GetType(Long)) Then
                readValue = reader.ReadInt64()

            ElseIf fieldType.Equals(GetType(Single)) Then
                readValue = reader.ReadSingle()

            ElseIf fieldType.Equals(GetType(Double)) Then
                readValue = reader.ReadDouble()
            ElseIf fieldType.Equals(GetType(DateTime)) Then
                readValue = VB6Support.DoubleToDate6(reader.ReadDouble())

            ElseIf fieldType.Equals(GetType(Decimal)) Then
                readValue = reader.ReadDecimal()

            ElseIf fieldType.Equals(GetType(String)) Then
                ' The number of characters read is this string's length. For a ByValTStr field it
                ' is padded to SizeConst, so a SizeConst of 8 reads 8 characters.
                Dim tmp As String = Functions.FixNullString(readValue)
                Dim attr As Runtime.InteropServices.MarshalAsAttribute = Functions.GetCustomAttribute(Of Runtime.InteropServices.MarshalAsAttribute)(fi)
                If Not attr Is Nothing Then
                    Select Case attr.Value
                        Case Runtime.InteropServices.UnmanagedType.ByValTStr
                            tmp = tmp.PadRight(attr.SizeConst)
                    End Select
                End If
                readValue = New String(reader.ReadChars(tmp.Length))

            ElseIf fieldType.Equals(GetType(VB6FixedString)) Then
                Dim tmp As String = DirectCast(readValue, VB6FixedString).Value
                readValue = New String(reader.ReadChars(tmp.Length))

            ElseIf (fieldType.IsArray OrElse fieldType.Equals(GetType(VB6Variant)) OrElse fieldType.Equals(GetType(Object))) Then
                Throw New ArgumentException("Unable to read or write structures containing one or more arrays, VB6Variant, or Object elements")
            Else
                Throw New ArgumentException("Unable to read or write structures containing elements of type " & fieldType.FullName)
            End If

            ' Stores the value back into the field through reflection.
            fi.SetValue([struct], readValue)
        Next
    End Sub

    ''' <summary>
    ''' Reads one value whose layout is chosen by the runtime type of the current value, so the
    ''' value works as a type template. A null String becomes "" and a null Object becomes Empty6
    ''' first, so that they still match a branch.
    ''' </summary>
    Private Sub ByteArrayToValue(Of T)(ByRef value As T, bytes As Byte(), Optional arrayIsDynamic As Boolean = False, Optional stringIsFixedLength As Boolean = False)
        Dim reader As New IO.BinaryReader(New IO.MemoryStream(bytes))
        Dim newValue As Object = value
        If value Is Nothing Then
            If GetType(T).Equals(GetType(String)) Then
                newValue = ""
            ElseIf GetType(T).Equals(GetType(Object)) Then
                newValue = VB6VariantMethods.Empty6
            End If
        End If

        If TypeOf newValue Is Boolean Then
            ' A Boolean is stored as an Int16, and any nonzero value reads as True.
            ' ValueToByteArray writes 1 for True and 0 for False.
            newValue = (reader.ReadInt16() <> 0)
        ElseIf TypeOf newValue Is Byte Then
            newValue = reader.ReadByte()
        ElseIf TypeOf newValue Is Char Then
            newValue = reader.ReadChar()
        ElseIf TypeOf newValue Is Short Then
            newValue = reader.ReadInt16()
        ElseIf TypeOf newValue Is Integer Then
            newValue = reader.ReadInt32()
        ElseIf TypeOf newValue Is Long Then
            newValue = reader.ReadInt64()
        ElseIf TypeOf newValue Is Single Then
            newValue = reader.ReadSingle()
        ElseIf TypeOf newValue Is Double Then
            newValue = reader.ReadDouble()
        ElseIf TypeOf newValue Is Decimal Then
            newValue = reader.ReadDecimal()

        ElseIf TypeOf newValue Is Date Then
            newValue = VB6Support.DoubleToDate6(reader.ReadDouble())

        ElseIf TypeOf newValue Is String Then
            ' A fixed-length string reads as many characters as the current value holds, so "abc"
            ' reads 3. Otherwise this width is replaced by an Int16 length prefix read from the
            ' stream.
            Dim length As Short = CShort(Functions.IIF(newValue Is Nothing, "", CStr(newValue)).Length)
            If Not stringIsFixedLength Then length = reader.ReadInt16()
            newValue = New String(reader.ReadChars(length))

        ElseIf TypeOf newValue Is VB6FixedString Then
            Dim tmp As New VB6FixedString(newValue.ToString().Length)
            tmp.Value = New String(reader.ReadChars(tmp.Value.Length))

        ElseIf TypeOf newValue Is IVB6FixedString Then
            Dim tmp As IVB6FixedString = DirectCast(Activator.CreateInstance(GetType(T)), IVB6FixedString)
            tmp.Value = New String(reader.ReadChars(tmp.Value.Length))

        ElseIf (TypeOf newValue Is Object OrElse
                TypeOf newValue Is VB6Variant) Then
        ElseIf newValue.GetType().IsArray Then
            Throw New ArgumentException("Unable to read or write arrays.")
        Else
            Throw New ArgumentException("Unable to read/write elements of type " & value.GetType().FullName)
        End If

        ' Closes the reader, which also closes the MemoryStream wrapped around the caller's bytes.
        reader.Close()

        ' Converts the result back to T and hands it out through the ByRef parameter.
        value = CType(newValue, T)
    End Sub

    ''' <summary>
    ''' Like the other wrappers here that take a path, it passes the path through FixNullString0
    ''' before handing it to FileSystem.
    ''' </summary>
    Public Sub ChDir6(path As String)
        FileSystem.ChDir(VB6Support.FixNullString0(path))
    End Sub

    Public Sub ChDrive6(path As String)
        FileSystem.ChDrive(VB6Support.FixNullString0(path))
    End Sub

    ''' <summary>
    ''' Returns True when FileSystem reports end of file. In that case it also marks the slot with
    ''' Long.MaxValue, so that EOF6 and FileSeek6 treat the file as read past its end. Callers use a
    ''' True result to skip the read and return a default value.
    ''' </summary>
    Private Function CheckFileEOF(fileNumber As Integer) As Boolean
        If FileSystem.EOF(fileNumber) = False Then
            CheckFileEOF = False
        Else
            FileSetEOF6(fileNumber)
            CheckFileEOF = True
        End If
    End Function

    ''' <summary>
    ''' Error 52 is raised for numbers outside 1 to 255. Unless checkIsopen is False, it is also
    ''' raised for numbers that were not opened through FileOpen6. Failures only come as raised
    ''' errors, so the True result carries no information.
    ''' </summary>
    Private Function CheckFileNumber(fileNumber As Integer, Optional checkIsopen As Boolean = True) As Boolean
        If fileNumber < 1 OrElse fileNumber > MAXFILENUMBER Then
            Err.Raise(52, , "Bad file name or number")
        ElseIf checkIsopen AndAlso Not OpenFileInfos(fileNumber).IsOpen Then
            Err.Raise(52, , "Bad file name or number")
        End If
        Return True
    End Function

    ''' <summary>
    ''' End of file is reported only after a read has been tried at the end. For example, once
    ''' FileSystem reports the end at Seek 11, the first call stores 11 and returns False. If a
    ''' FileGet6 then finds the end, the marker becomes Long.MaxValue, it no longer equals 11, and
    ''' the next call returns True.
    ''' </summary>
    Public Function EOF6(fileNumber As Integer) As Boolean
        CheckFileNumber(fileNumber)

        ' While FileSystem is not at the end and no read has hit the end, any earlier marker is
        ' cleared, so a later end is detected fresh.
        If FileSystem.EOF(fileNumber) = False AndAlso OpenFileInfos(fileNumber).EOFSeek <> Long.MaxValue Then
            OpenFileInfos(fileNumber).EOFSeek = -1
            EOF6 = False
        Else
            Select Case OpenFileInfos(fileNumber).Mode
                Case OpenMode.Binary, OpenMode.Random
                    Dim curSeek As Long = FileSystem.Seek(fileNumber)
                    If OpenFileInfos(fileNumber).EOFSeek < 0 Then
                        OpenFileInfos(fileNumber).EOFSeek = curSeek
                        EOF6 = False
                    ElseIf OpenFileInfos(fileNumber).EOFSeek = curSeek Then
                        EOF6 = False
                    Else
                        EOF6 = True
                    End If
                ' Input, Output and Append files report the end as soon as FileSystem does.
                Case Else
                    EOF6 = True
            End Select
        End If
    End Function

    ''' <summary>
    ''' Returns the mode the caller asked for, so Random stays Random. FileSystem.FileAttr instead
    ''' sees Binary for these files, because FileOpen6 opens them that way.
    ''' </summary>
    Public Function FileAttr6(fileNumber As Integer) As OpenMode
        CheckFileNumber(fileNumber)
        FileAttr6 = OpenFileInfos(fileNumber).Mode
    End Function

    ''' <summary>
    ''' With no arguments, every number from 1 to 255 is tried. The array has 256 entries, and entry
    ''' 0 stays 0, which is never marked open. Numbers that are not open are skipped without an
    ''' error.
    ''' </summary>
    Public Sub FileClose6(ParamArray fileNumbers() As Integer)
        If fileNumbers Is Nothing OrElse fileNumbers.Length = 0 Then
            ReDim fileNumbers(MAXFILENUMBER)
            For i As Integer = 1 To MAXFILENUMBER
                fileNumbers(i) = i
            Next
        End If
        For Each fileNumber As Integer In fileNumbers
            If OpenFileInfos(fileNumber).IsOpen Then
                FileSystem.FileClose(fileNumber)
                ' Resets the slot to defaults: IsOpen False and EOFSeek 0. FileOpen6 sets EOFSeek
                ' to -1 again when the number is reused.
                OpenFileInfos(fileNumber) = New OpenFileInfo()
            End If
        Next
    End Sub

    Public Sub FileCopy6(source As String, destination As String)
        FileSystem.FileCopy(VB6Support.FixNullString0(source), VB6Support.FixNullString0(destination))
    End Sub

    ''' <summary>
    ''' A position at the end of the file yields "" without reading and sets EOF. A length-prefixed string is
    ''' read as an Int16 length followed by that many characters. A fixed-length one reads as many
    ''' characters as value already holds, so "abc" reads 3.
    ''' </summary>
    Public Sub FileGet6(fileNumber As Integer, ByRef value As String, Optional recordNumber As Long = -1, Optional stringIsFixedLength As Object = Nothing)
        Dim strLength As Short = 0

        ' For a Random file outside a structure, this moves to the record and clears recordNumber,
        ' so the reads below happen at the current position.
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CheckFileEOF(fileNumber) Then
            value = ""
            Exit Sub
        End If

        value = Functions.FixNullString(value)
        ' For a length-prefixed string, the Int16 length is read first. A buffer of that many
        ' spaces is then built, so the fixed-length read below takes exactly that many characters.
        If Not IsFixedLengthString(fileNumber, stringIsFixedLength) Then
            FileSystem.FileGet(fileNumber, strLength, -1)
            value = New String(" "c, strLength)
        End If
        ' Always reads as fixed length, so the width comes from the buffer: either the caller's
        ' string or the prefix-sized one.
        FileSystem.FileGet(fileNumber, value, recordNumber, True)
    End Sub

    ''' <summary>
    ''' Chooses the layout from the runtime type of the value passed in, which is why Nothing is
    ''' rejected. The value that comes back replaces it and may be a different object.
    ''' </summary>
    Public Sub FileGet6(fileNumber As Integer, ByRef value As Object, Optional recordNumber As Long = -1, Optional arrayIsDynamic As Boolean = False, Optional stringIsFixedLength As Boolean = False)
        Dim tmpBoolean As Boolean = False
        Dim tmpByte As Byte = 0
        Dim tmpChar As Char = Nothing
        Dim tmpShort As Short = 0
        Dim tmpInteger As Integer = 0
        Dim tmpLong As Long = 0
        Dim tmpSingle As Single = 0
        Dim tmpDouble As Double = 0
        Dim tmpDecimal As New Decimal
        Dim tmpDate As Double = 0.0
        Dim tmpVar As New VB6Variant

        If value Is Nothing Then Throw New ArgumentException("Value can't be null")

        AlignToRecordBoundary(fileNumber, recordNumber)
        ' The type is taken before the EOF check, so a value at end of file is replaced by a
        ' default of the same type.
        Dim vt As Type = value.GetType()
        If CheckFileEOF(fileNumber) Then
            value = Functions.GetDefaultValue(vt, value)
        ElseIf vt.Equals(GetType(Boolean)) Then
            FileSystem.FileGet(fileNumber, tmpBoolean, recordNumber)
            value = tmpBoolean
        ElseIf vt.Equals(GetType(Byte)) Then
            FileSystem.FileGet(fileNumber, tmpByte, recordNumber)
            value = tmpByte
        ElseIf vt.Equals(GetType(Char)) Then
            FileSystem.FileGet(fileNumber, tmpChar, recordNumber)
            value = tmpChar
        ElseIf vt.Equals(GetType(Short)) Then
            FileSystem.FileGet(fileNumber, tmpShort, recordNumber)
            value = tmpShort
        ElseIf vt.Equals(GetType(Integer)) OrElse vt.IsEnum Then
            FileSystem.FileGet(fileNumber, tmpInteger, recordNumber)
            value = tmpInteger
        ElseIf vt.Equals(GetType(Long)) Then
            FileSystem.FileGet(fileNumber, tmpLong, recordNumber)
            value = tmpLong
        ElseIf vt.Equals(GetType(Single)) Then
            FileSystem.FileGet(fileNumber, tmpSingle, recordNumber)
            value = tmpSingle
        ElseIf vt.Equals(GetType(Double)) Then
            FileSystem.FileGet(fileNumber, tmpDouble, recordNumber)
            value = tmpDouble
        ElseIf vt.Equals(GetType(Decimal)) Then
            FileSystem.FileGet(fileNumber, tmpDecimal, recordNumber)
            value = tmpDecimal
        ElseIf vt.Equals(GetType(Date)) Then
            ' Dates are stored as a Double and converted with DoubleToDate6, matching
            ' DateToDouble6 in FilePut6.
            FileSystem.FileGet(fileNumber, tmpDate, recordNumber)
            value = VB6Support.DoubleToDate6(tmpDate)
        ElseIf vt.Equals(GetType(String)) Then
            Dim tmp As String = Functions.IIF(value Is Nothing, "", CStr(value))
            ' The string is read as fixed length when either flag is set. Otherwise FileSystem
            ' reads its own length descriptor.
            FileSystem.FileGet(fileNumber, tmp, recordNumber, (arrayIsDynamic OrElse stringIsFixedLength))
            value = tmp
        ElseIf vt.Equals(GetType(Object)) Then
            FileSystem.FilePutObject(fileNumber, value, recordNumber)

        ElseIf TypeOf value Is IVB6FixedString Then
            ' Reads as many characters as the fixed string currently holds and then stores them
            ' back into the same object.
            Dim fs As IVB6FixedString = DirectCast(value, IVB6FixedString)
            Dim tmp As String = fs.Value
            FileSystem.FileGet(fileNumber, tmp, recordNumber, True)
            fs.Value = tmp

        ElseIf vt.Equals(GetType(VB6Variant)) Then
            ' Reads the inner value as an object and wraps it in a new VB6Variant.
            Dim storedVariant As VB6Variant = DirectCast(If(value, tmpVar), VB6Variant)
            Dim innerValue As Object = storedVariant.Value
            FileSystem.FileGetObject(fileNumber, innerValue, recordNumber)
            value = New VB6Variant(innerValue)

        ElseIf vt.IsArray Then
            Dim theArray As Array = value
            ' For fixed strings or structures that read themselves, each element is read through
            ' this method, with the first element used to pick the path. That element must exist,
            ' so an empty array cannot take this path.
            If theArray.Rank = 1 Then
                Dim elem As Object = theArray.GetValue(theArray.GetLowerBound(0))
                If TypeOf elem Is IVB6FixedString OrElse TypeOf elem Is IVB6FileGetPut Then
                    Dim i As Integer
                    For i = theArray.GetLowerBound(0) To theArray.GetUpperBound(0)
                        Dim el As Object = theArray.GetValue(i)
                        ' No record number is passed, so the elements are read one after another
                        ' from the current position as fixed-length values.
                        FileGet6(fileNumber, el, , False, True)
                        theArray.SetValue(el, i)
                    Next
                Else
                    ' FileSystem.FileAttr sees the mode that was actually opened, so files opened
                    ' here as Random also report Binary. In Binary, fixed strings are read with no
                    ' array header.
                    If FileSystem.FileAttr(fileNumber) = OpenMode.Binary Then
                        If stringIsFixedLength Then arrayIsDynamic = False
                    End If
                    FileSystem.FileGet(fileNumber, theArray, recordNumber, arrayIsDynamic, stringIsFixedLength)
                End If
            ElseIf theArray.Rank = 2 Then
                ' Elements are read column by column, with the row index changing fastest. This
                ' matches the order FilePut6 writes them.
                If TypeOf theArray.GetValue(theArray.GetLowerBound(0), theArray.GetLowerBound(1)) Is IVB6FixedString Then
                    Dim c As Integer
                    For c = theArray.GetLowerBound(1) To theArray.GetUpperBound(1)
                        Dim r As Integer
                        For r = theArray.GetLowerBound(0) To theArray.GetUpperBound(0)
                            Dim el As Object = theArray.GetValue(r, c)
                            FileGet6(fileNumber, el, , False, True)
                            theArray.SetValue(el, r, c)
                        Next
                    Next
                ElseIf FileSystem.FileAttr(fileNumber) = OpenMode.Binary OrElse arrayIsDynamic = False Then
                    FileSystem.FileGet(fileNumber, theArray, recordNumber, False, stringIsFixedLength)
                Else
                    ' Dynamic arrays in non-Binary files are stored reshaped. After reading,
                    ' SpecialTransposedArray reshapes them back, in the same way FilePut6 reshaped
                    ' them before writing.
                    FileSystem.FileGet(fileNumber, theArray, recordNumber, arrayIsDynamic, stringIsFixedLength)
                    theArray = SpecialTransposedArray(theArray)
                End If
            Else
                ' Arrays of rank 3 or more can be dynamic only in Binary files. Otherwise they are
                ' read without a header.
                If FileSystem.FileAttr(fileNumber) <> OpenMode.Binary Then
                    If arrayIsDynamic Then Throw New ArgumentException("Unable to read 3-dim arrays in Random files.")
                End If
                FileSystem.FileGet(fileNumber, theArray, recordNumber, False, stringIsFixedLength)
            End If
            value = theArray

        ElseIf Functions.IsUdtTypeRequiringGetPut(vt) Then
            ' A record number of zero or more is still present here only when
            ' AlignToRecordBoundary left it alone, which means the file is not Random or a
            ' structure is already being read.
            If recordNumber >= 0 Then
                Dim recno As Long = recordNumber
                If OpenFileInfos(fileNumber).Mode = OpenMode.Random Then
                    recno = (recordNumber - 1) * Runtime.InteropServices.Marshal.SizeOf(value) + 1
                End If
                FileSeek6(fileNumber, recno)
            End If
            ' The Try/Finally lowers the nest level again even when Read throws, so later calls
            ' still align to records.
            Try
                StructureNestLevel += 1
                Dim fgp As IVB6FileGetPut = DirectCast(value, IVB6FileGetPut)
                ' Read returns the new structure, which replaces the boxed value. The structure is
                ' not filled in place.
                value = fgp.Read(fileNumber, recordNumber, arrayIsDynamic, stringIsFixedLength)
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf vt.IsValueType Then
            Throw New ArgumentException("Unable to read structures that don't implement the IVB6FileGetPut interface")
        End If
    End Sub

    ''' <summary>
    ''' For a dynamic array, the header is read first and may replace the array with a new
    ''' zero-based one sized from the file, or with Nothing when rank 0 was stored. Nothing is read
    ''' when the array is Nothing or the file is at its end.
    ''' </summary>
    Public Sub FileGet6(Of T)(fileNumber As Integer, ByRef value As T(), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CBool(arrayIsDynamic) Then FileGetArrayHeader6(fileNumber, value)
        If value Is Nothing OrElse CheckFileEOF(fileNumber) Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            ' The first element's Read is called once for every slot, and each slot takes the
            ' result it returns.
            Dim fgp As IVB6FileGetPut = DirectCast(CObj(value(0)), IVB6FileGetPut)
            Try
                StructureNestLevel += 1
                For i As Integer = 0 To value.GetUpperBound(0)
                    value(i) = CType(fgp.Read(fileNumber, recordNumber, False, False), T)
                Next
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf Not Functions.IsFixedStringType(GetType(T)) Then
            Try
                FileSystem.FileGet(fileNumber, value, , False, stringIsFixedLength)
            Catch e As ArgumentException
                'uses the CLR exception when appropriate
                Throw New IO.EndOfStreamException
            End Try

        Else
            For i As Integer = 0 To value.GetUpperBound(0)
                ' Empty slots are created before reading, because the fixed string's current width
                ' decides how many characters are read.
                If value(i) Is Nothing Then Functions.CreateInitializeUDT(Of T)(value(i), False)
                Dim fs As IVB6FixedString = DirectCast(CObj(value(i)), IVB6FixedString)
                Dim tmp As String = fs.Value
                FileSystem.FileGet(fileNumber, tmp, , True)
                fs.Value = tmp
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like the one-dimensional overload. Slots are visited column by column, with the first
    ''' index changing fastest, which is the order FilePut6 writes them.
    ''' </summary>
    Public Sub FileGet6(Of T)(fileNumber As Integer, ByRef value As T(,), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CBool(arrayIsDynamic) Then FileGetArrayHeader6(fileNumber, value)
        If value Is Nothing OrElse CheckFileEOF(fileNumber) Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            Dim fgp As IVB6FileGetPut = DirectCast(CObj(value(0, 0)), IVB6FileGetPut)
            Try
                StructureNestLevel += 1
                For j As Integer = 0 To value.GetUpperBound(1)
                    For i As Integer = 0 To value.GetUpperBound(0)
                        value(i, j) = CType(fgp.Read(fileNumber, recordNumber, False, False), T)
                    Next
                Next
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf Not Functions.IsFixedStringType(GetType(T)) Then
            Try
                FileSystem.FileGet(fileNumber, value, , False, stringIsFixedLength)
            Catch e As ArgumentException
                'uses the CLR exception when appropriate
                Throw New IO.EndOfStreamException
            End Try

        Else
            For j As Integer = 0 To value.GetUpperBound(1)
                For i As Integer = 0 To value.GetUpperBound(0)
                    If value(i, j) Is Nothing Then Functions.CreateInitializeUDT(Of T)(value(i, j), False)
                    Dim fs As IVB6FixedString = DirectCast(CObj(value(i, j)), IVB6FixedString)
                    Dim tmp As String = fs.Value
                    FileSystem.FileGet(fileNumber, tmp, , True)
                    fs.Value = tmp
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' For rank 3, only plain element types are read, in one FileSystem call. Structures and fixed
    ''' strings are rejected.
    ''' </summary>
    Public Sub FileGet6(Of T)(fileNumber As Integer, ByRef value As T(,,), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CBool(arrayIsDynamic) Then FileGetArrayHeader6(fileNumber, value)
        If value Is Nothing OrElse CheckFileEOF(fileNumber) Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            Throw New ArgumentException("File I/O with UDT arrays with rank > 2 isn't supported")
        ElseIf Functions.IsFixedStringType(GetType(T)) Then
            Throw New ArgumentException("File I/O with arrays of fixed-length strings with rank > 2 isn't supported")
        Else
            Try
                FileSystem.FileGet(fileNumber, value, , False, stringIsFixedLength)
            Catch e As ArgumentException
                'uses the CLR exception when appropriate
                Throw New IO.EndOfStreamException
            End Try
        End If
    End Sub

    ''' <summary>
    ''' For rank 4, the rules are the same as for rank 3: one FileSystem call for plain element
    ''' types, and an exception for structures or fixed strings.
    ''' </summary>
    Public Sub FileGet6(Of T)(fileNumber As Integer, ByRef value As T(,,,), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CBool(arrayIsDynamic) Then FileGetArrayHeader6(fileNumber, value)
        If value Is Nothing OrElse CheckFileEOF(fileNumber) Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            Throw New ArgumentException("File I/O with UDT arrays with rank > 2 isn't supported")
        ElseIf Functions.IsFixedStringType(GetType(T)) Then
            Throw New ArgumentException("File I/O with arrays of fixed-length strings with rank > 2 isn't supported")
        Else
            Try
                FileSystem.FileGet(fileNumber, value, , False, stringIsFixedLength)
            Catch e As ArgumentException
                'uses the CLR exception when appropriate
                Throw New IO.EndOfStreamException
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Binary files and non-dynamic arrays read the items with no header. A dynamic rank-2 array
    ''' goes through a temporary T(,) so that the header can size it, and is then wrapped again with
    ''' FromArray.
    ''' </summary>
    Public Sub FileGet6(Of T)(fileNumber As Integer, ByRef value As VB6Array(Of T), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Boolean = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If Not CheckFileEOF(fileNumber) Then
            If FileSystem.FileAttr(fileNumber) = OpenMode.Binary OrElse arrayIsDynamic = False Then
                FileGet6(Of T)(fileNumber, value.Items, recordNumber, False, stringIsFixedLength)
            Else
                If value.Rank <> 1 Then
                    If value.Rank <> 2 Then Throw New ArgumentException("Unable to write 3-dim arrays in Random files.")
                    Dim arr(value.Length1 - 1, value.Length2 - 1) As T
                    FileGet6(Of T)(fileNumber, arr, recordNumber, True, stringIsFixedLength)
                    value = VB6Array(Of T).FromArray(arr)
                Else
                    FileGet6(Of T)(fileNumber, value.Items, recordNumber, True, stringIsFixedLength)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Header layout: an Int16 rank, then, for each dimension from last to first, an Int32 element
    ''' count and an Int32 lower bound. A stored rank of 0 gives Nothing. Any other rank, or a
    ''' nonzero lower bound, is rejected.
    ''' </summary>
    Public Sub FileGetArrayHeader6(Of T)(fileNumber As Integer, ByRef array As T())
        Dim bSize1 As Integer = 0
        Dim sSize1 As Integer = 0
        Dim eltCount As Short = 0

        FileGet6(fileNumber, eltCount)
        If eltCount = 0 Then
            array = Nothing
        Else
            FileGet6(fileNumber, sSize1)
            FileGet6(fileNumber, bSize1)
            If eltCount <> 1 OrElse bSize1 <> 0 Then Throw New ArgumentException("Invalid .NET array")
            array = VB6ArrayMethods.CreateArray6(Of T)(0, sSize1 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Example: a 3 by 5 array stored as 2, 5, 0, 3, 0 gives sSize2 = 5 and sSize1 = 3, which
    ''' creates an array with bounds (0 To 2, 0 To 4).
    ''' </summary>
    Public Sub FileGetArrayHeader6(Of T)(fileNumber As Integer, ByRef array As T(,))
        Dim bSize1 As Integer = 0
        Dim bSize2 As Integer = 0
        Dim sSize1 As Integer = 0
        Dim sSize2 As Integer = 0
        Dim eltCount As Short = 0

        FileGet6(fileNumber, eltCount)
        If eltCount = 0 Then
            array = Nothing
        Else
            FileGet6(fileNumber, sSize2)
            FileGet6(fileNumber, bSize2)
            FileGet6(fileNumber, sSize1)
            FileGet6(fileNumber, bSize1)
            If eltCount <> 2 OrElse bSize1 <> 0 OrElse bSize2 <> 0 Then Throw New ArgumentException("Invalid .NET array")
            array = VB6ArrayMethods.CreateArray6(Of T)(0, sSize1 - 1, 0, sSize2 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Reads six Int32 values after the rank, third dimension first, and creates a zero-based array
    ''' from the three counts.
    ''' </summary>
    Public Sub FileGetArrayHeader6(Of T)(fileNumber As Integer, ByRef array As T(,,))
        Dim bSize1 As Integer = 0
        Dim bSize2 As Integer = 0
        Dim bSize3 As Integer = 0
        Dim sSize1 As Integer = 0
        Dim sSize2 As Integer = 0
        Dim sSize3 As Integer = 0
        Dim eltCount As Short = 0

        FileGet6(fileNumber, eltCount)
        If eltCount = 0 Then
            array = Nothing
        Else
            FileGet6(fileNumber, sSize3)
            FileGet6(fileNumber, bSize3)
            FileGet6(fileNumber, sSize2)
            FileGet6(fileNumber, bSize2)
            FileGet6(fileNumber, sSize1)
            FileGet6(fileNumber, bSize1)
            If eltCount <> 3 OrElse bSize1 <> 0 OrElse bSize2 <> 0 OrElse bSize3 <> 0 Then Throw New ArgumentException("Invalid .NET array")
            array = VB6ArrayMethods.CreateArray6(Of T)(0, sSize1 - 1, 0, sSize2 - 1, 0, sSize3 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Reads eight Int32 values after the rank, fourth dimension first, and creates a zero-based
    ''' array from the four counts.
    ''' </summary>
    Public Sub FileGetArrayHeader6(Of T)(fileNumber As Integer, ByRef array As T(,,,))
        Dim bSize1 As Integer = 0
        Dim bSize2 As Integer = 0
        Dim bSize3 As Integer = 0
        Dim bSize4 As Integer = 0
        Dim sSize1 As Integer = 0
        Dim sSize2 As Integer = 0
        Dim sSize3 As Integer = 0
        Dim sSize4 As Integer = 0
        Dim eltCount As Short = 0

        FileGet6(fileNumber, eltCount)
        If eltCount = 0 Then
            array = Nothing
        Else
            FileGet6(fileNumber, sSize4)
            FileGet6(fileNumber, bSize4)
            FileGet6(fileNumber, sSize3)
            FileGet6(fileNumber, bSize3)
            FileGet6(fileNumber, sSize2)
            FileGet6(fileNumber, bSize2)
            FileGet6(fileNumber, sSize1)
            FileGet6(fileNumber, bSize1)
            If eltCount <> 4 OrElse bSize1 <> 0 OrElse bSize2 <> 0 OrElse bSize3 <> 0 OrElse bSize4 <> 0 Then Throw New ArgumentException("Invalid .NET array")
            array = VB6ArrayMethods.CreateArray6(Of T)(0, sSize1 - 1, 0, sSize2 - 1, 0, sSize3 - 1, 0, sSize4 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Reads as many characters as value already holds. An empty or null value is left unchanged,
    ''' and nothing is read.
    ''' </summary>
    Friend Sub FileGetDBCString(fileNumber As Integer, ByRef value As String, Optional recordNumber As Long = -1)
        ' Read a string byte per byte, preserving double-byte chars
        If Not String.IsNullOrEmpty(value) Then
            Dim sb As New StringBuilder
            For i As Integer = 1 To value.Length
                Dim tmp As String = Space$(1)
                FileSystem.FileGet(fileNumber, tmp, recordNumber)
                ' The lead-byte test uses the first byte of the character in the system's default
                ' ANSI encoding.
                If APIWrappers.IsDBCSLeadingByte(System.Text.Encoding.Default.GetBytes(tmp)(0)) Then
                    ' it's a two-byte character
                    tmp = Space$(2)
                    ' Steps back one position and rereads with a two-character buffer, so that
                    ' both bytes of the character are decoded together.
                    FileSeek6(fileNumber, FileSeek6(fileNumber) - 1)
                    FileSystem.FileGet(fileNumber, tmp, recordNumber, True)
                End If
                sb.Append(tmp)
            Next
            value = sb.ToString
        End If
    End Sub

    ''' <summary>
    ''' Reads an array of fixed strings, each with the width of its current Value. Empty slots are
    ''' created from fsType, so fsType must be given whenever any slot is Nothing.
    ''' </summary>
    Public Sub FileGetFS6(fileNumber As Integer, ByRef value As IVB6FixedString(), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional fsType As Type = Nothing)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CBool(arrayIsDynamic) Then FileGetArrayHeader6(fileNumber, value)
        If value Is Nothing OrElse CheckFileEOF(fileNumber) Then
        Else
            For i As Integer = 0 To value.GetUpperBound(0)
                If value(i) Is Nothing Then value(i) = DirectCast(Activator.CreateInstance(fsType), IVB6FixedString)
                Dim tmp As String = value(i).Value
                FileSystem.FileGet(fileNumber, tmp, , True)
                value(i).Value = tmp
            Next
        End If
    End Sub

    ''' <summary>
    ''' These overloads read one Input token each after checking the file number. Booleans, chars,
    ''' dates, objects and strings are left to FileSystem.Input.
    ''' </summary>
    Public Sub FileInput6(fileNumber As Integer, ByRef value As Boolean)
        CheckFileNumber(fileNumber)
        FileSystem.Input(fileNumber, value)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Byte)
        CheckFileNumber(fileNumber)
        ' Parsed as a Double and then converted. CByte raises an overflow for values outside 0 to
        ' 255.
        value = CByte(GetFileDoubleValue(fileNumber))
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Char)
        CheckFileNumber(fileNumber)
        FileSystem.Input(fileNumber, value)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Date)
        CheckFileNumber(fileNumber)
        FileSystem.Input(fileNumber, value)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Decimal)
        CheckFileNumber(fileNumber)
        ' Goes through the Decimal parser instead of the Double one.
        value = GetFileDecimalValue(fileNumber)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Double)
        CheckFileNumber(fileNumber)
        value = GetFileDoubleValue(fileNumber)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Integer)
        CheckFileNumber(fileNumber)
        ' CInt rounds to the nearest integer, and halves go to the even neighbour, so "3.7" gives
        ' 4 and "2.5" gives 2.
        value = CInt(GetFileDoubleValue(fileNumber))
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Long)
        CheckFileNumber(fileNumber)
        ' Parsed through the Decimal path rather than the Double path.
        value = CType(GetFileDecimalValue(fileNumber), Long)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Object)
        CheckFileNumber(fileNumber)
        FileSystem.Input(fileNumber, value)
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Short)
        CheckFileNumber(fileNumber)
        value = CShort(GetFileDoubleValue(fileNumber))
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As Single)
        CheckFileNumber(fileNumber)
        value = CSng(GetFileDoubleValue(fileNumber))
    End Sub

    Public Sub FileInput6(fileNumber As Integer, ByRef value As String)
        CheckFileNumber(fileNumber)
        FileSystem.Input(fileNumber, value)
    End Sub

    ''' <summary>
    ''' Reads a plain string and assigns it back through Value. The value must not be Nothing.
    ''' </summary>
    Public Sub FileInput6(fileNumber As Integer, ByRef value As VB6FixedString)
        Dim temp As String = value.Value
        FileInput6(fileNumber, temp)
        value.Value = temp
    End Sub

    ''' <summary>
    ''' Works like the VB6FixedString overload, but through the interface. The value must not be
    ''' Nothing.
    ''' </summary>
    Public Sub FileInput6(fileNumber As Integer, ByRef value As IVB6FixedString)
        Dim temp As String = value.Value
        FileInput6(fileNumber, temp)
        value.Value = temp
    End Sub

    ''' <summary>
    ''' A variable typed VB6Variant would otherwise bind to the String overload. The constraints
    ''' let VB6Variant (an enumerable structure) bind here, while numbers, which widen to
    ''' VB6Variant too, still reach the Object overload.
    ''' </summary>
    Public Sub FileGet6(Of V As {Structure, IEnumerable})(fileNumber As Integer, ByRef value As V, Optional recordNumber As Long = -1)
        Dim tmp As Object = value
        FileGet6(fileNumber, tmp, recordNumber)
        value = DirectCast(tmp, V)
    End Sub

    ''' <summary>
    ''' Matches the FileGet6 overload above. Boxing sends the structure to the Object overload.
    ''' </summary>
    Public Sub FilePut6(Of V As {Structure, IEnumerable})(fileNumber As Integer, value As V, Optional recordNumber As Long = -1)
        FilePut6(fileNumber, CObj(value), recordNumber)
    End Sub

    ''' <summary>
    ''' Reads the token as an Object and wraps it with CVar6.
    ''' </summary>
    Public Sub FileInput6(fileNumber As Integer, ByRef value As VB6Variant)
        Dim tmp As Object = Nothing
        FileInput6(fileNumber, tmp)
        value = VB6VariantMethods.CVar6(tmp)
    End Sub

    ''' <summary>
    ''' Reads exactly charCount characters after checking the file number.
    ''' </summary>
    Public Function FileInputString6(fileNumber As Integer, charCount As Integer) As String
        CheckFileNumber(fileNumber)
        FileInputString6 = FileSystem.InputString(fileNumber, charCount)
    End Function

    Public Function FileLen6(path As String) As Long
        FileLen6 = FileSystem.FileLen(VB6Support.FixNullString0(path))
    End Function

    ''' <summary>
    ''' Returns one line from FileSystem.LineInput.
    ''' </summary>
    Public Function FileLineInput6(fileNumber As Integer) As String
        CheckFileNumber(fileNumber)
        FileLineInput6 = FileSystem.LineInput(fileNumber)
    End Function

    ''' <summary>
    ''' The record arguments in these lock and unlock wrappers are passed to FileSystem unchanged.
    ''' FileSeek6 converts record numbers, but these calls do not.
    ''' </summary>
    Public Sub FileLock6(fileNumber As Integer)
        CheckFileNumber(fileNumber)
        FileSystem.Lock(fileNumber)
    End Sub

    Public Sub FileLock6(fileNumber As Integer, record As Long)
        CheckFileNumber(fileNumber)
        FileSystem.Lock(fileNumber, record)
    End Sub

    Public Sub FileLock6(fileNumber As Integer, fromRecord As Long, toRecord As Long)
        CheckFileNumber(fileNumber)
        FileSystem.Lock(fileNumber, fromRecord, toRecord)
    End Sub

    ''' <summary>
    ''' Only the number's range is checked first, and error 55 is raised when the slot is already
    ''' open. Random becomes Binary for FileSystem, and the share passed is always Shared.
    ''' </summary>
    Public Sub FileOpen6(fileNumber As Integer, fileName As String, mode As OpenMode, Optional access As OpenAccess = OpenAccess.Default, Optional share As OpenShare = OpenShare.Default, Optional RecordLength As Integer = -1)
        CheckFileNumber(fileNumber, False)
        If OpenFileInfos(fileNumber).IsOpen Then Err.Raise(55, , "File already open")
        fileName = VB6Support.FixNullString0(fileName)

        Dim fsMode As OpenMode = Functions.IIF((mode <> OpenMode.Random), mode, OpenMode.Binary)
        FileSystem.FileOpen(fileNumber, fileName, fsMode, access, OpenShare.Shared, RecordLength)
        ' The slot is filled only after FileSystem.FileOpen succeeds, so an open that throws
        ' leaves the number free.
        OpenFileInfos(fileNumber).IsOpen = True
        OpenFileInfos(fileNumber).Mode = mode
        OpenFileInfos(fileNumber).RecordLength = RecordLength
        OpenFileInfos(fileNumber).EOFSeek = -1
    End Sub

    ''' <summary>
    ''' The arguments are converted in place before printing. Empty values print as "", Spc and Tab
    ''' markers pass through, and everything else prints as its display string.
    ''' </summary>
    Public Sub FilePrint6(fileNumber As Integer, ParamArray args() As Object)
        CheckFileNumber(fileNumber)
        ProcessFilePrintArguments(args)

        FileSystem.Print(fileNumber, args)
    End Sub

    ''' <summary>
    ''' Converts the arguments the same way as FilePrint6 and then ends the line.
    ''' </summary>
    Public Sub FilePrintLine6(fileNumber As Integer, ParamArray args() As Object)
        CheckFileNumber(fileNumber)
        ProcessFilePrintArguments(args)

        FileSystem.PrintLine(fileNumber, args)
    End Sub

    Public Sub FilePut6(fileNumber As Integer, ByRef value As String, Optional recordNumber As Long = -1, Optional stringIsFixedLength As Object = Nothing)
        AlignToRecordBoundary(fileNumber, recordNumber)

        value = Functions.FixNullString(value)
        ' Fixed-length strings are written as raw characters, and strings that contain double-byte
        ' characters lose trailing spaces first. Length-prefixed strings are allowed only with no
        ' record number.
        Dim fixedLength As Boolean = IsFixedLengthString(fileNumber, stringIsFixedLength)
        If fixedLength Then
            If APIWrappers.IsDBCSString(value) Then value = RTrim(value)
            FileSystem.FilePut(fileNumber, value, recordNumber, fixedLength)
        Else
            If recordNumber >= 0 Then Throw New ArgumentException("Writing standard strings with RecordNumber >= 0 isn't supported")

            ' VB6 can only write Standard Strings with RecordNumber = -1. It writes a bogus Length information that can be verified
            ' by calling VB6_Len() on it, but can be correctly read by FileGet (i.e. just as a string, not as a var-length or udt).
            ' We need to emulate this behavior.
            Dim tempUDT As New StringUDT With {.value = value}
            ' Wrapping the string in a one-field structure makes FileSystem write it with a
            ' structure's string layout, at the current position.
            FileSystem.FilePut(fileNumber, tempUDT, -1)
        End If
    End Sub

    ''' <summary>
    ''' Chooses the layout from the runtime type of the value, which must not be Nothing.
    ''' </summary>
    Public Sub FilePut6(fileNumber As Integer, value As Object, Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        Dim tmpVar As New VB6Variant, tmpVar2 As VB6Variant, arrDynamic As Boolean = False
        ' arrayIsDynamic counts as True when it is Boolean True or any nonzero numeric value, so 1
        ' and "1" both count.
        If True.Equals(arrayIsDynamic) OrElse IsNumeric(arrayIsDynamic) AndAlso CInt(arrayIsDynamic) <> 0 Then arrDynamic = True
        AlignToRecordBoundary(fileNumber, recordNumber)
        Dim valueType As Type
        If value Is Nothing Then VB6Errors.TypeMismatch(Nothing)
        valueType = value.GetType()
        Dim convVal As Object = value

        If valueType.Equals(GetType(Boolean)) Then
            FileSystem.FilePut(fileNumber, CBool(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Byte)) Then
            FileSystem.FilePut(fileNumber, CByte(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Char)) Then
            FileSystem.FilePut(fileNumber, CChar(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Int16)) Then
            FileSystem.FilePut(fileNumber, CShort(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Integer)) OrElse valueType.IsEnum Then
            FileSystem.FilePut(fileNumber, CInt(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Long)) Then
            FileSystem.FilePut(fileNumber, CLng(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Single)) Then
            FileSystem.FilePut(fileNumber, CSng(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Double)) Then
            FileSystem.FilePut(fileNumber, CDbl(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Decimal)) Then
            FileSystem.FilePut(fileNumber, CDec(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(Date)) Then
            ' Dates are stored as a Double from DateToDouble6.
            FileSystem.FilePut(fileNumber, VB6Support.DateToDouble6(convVal), recordNumber)
        ElseIf valueType.Equals(GetType(String)) Then
            ' The string is written as fixed length when either flag is set.
            FileSystem.FilePut(fileNumber, Functions.FixNullString(convVal), recordNumber, (arrDynamic OrElse stringIsFixedLength))
        ElseIf valueType.Equals(GetType(Object)) Then
            FileSystem.FilePutObject(fileNumber, convVal, recordNumber)

        ElseIf TypeOf value Is IVB6FixedString Then
            FileSystem.FilePut(fileNumber, DirectCast(convVal, IVB6FixedString).Value, recordNumber, True)

        ElseIf valueType.Equals(GetType(VB6Variant)) Then
            tmpVar2 = DirectCast(If(convVal, tmpVar), VB6Variant)
            FileSystem.FilePutObject(fileNumber, tmpVar2.Value, recordNumber)

        ElseIf valueType.IsArray Then
            Dim theArray As Array = DirectCast(convVal, Array)
            ' An empty array writes nothing at all, not even a header.
            If theArray.Length <> 0 Then
                If theArray.Rank = 1 Then
                    'only binary arrays can be written without a header
                    If FileSystem.FileAttr(fileNumber) = OpenMode.Binary Then
                        If stringIsFixedLength Then arrDynamic = False
                    End If

                    ' The first element decides whether every element is written one at a time.
                    Dim elem As Object = theArray.GetValue(theArray.GetLowerBound(0))
                    Dim fsType As Boolean = (TypeOf elem Is IVB6FixedString)
                    If (TypeOf elem Is IVB6FileGetPut OrElse fsType) Then

                        StructureNestLevel += 1
                        For i As Integer = theArray.GetLowerBound(0) To theArray.GetUpperBound(0)
                            ' No record number is passed, so the elements follow one another.
                            ' Fixed strings pass True, so they are written without a prefix.
                            FilePut6(fileNumber, theArray.GetValue(i), , False, fsType)
                        Next
                        StructureNestLevel -= 1
                    Else
                        FileSystem.FilePut(fileNumber, theArray, recordNumber, arrDynamic, stringIsFixedLength)
                    End If

                ElseIf theArray.Rank = 2 Then
                    Dim elem As Object = theArray.GetValue(theArray.GetLowerBound(0), theArray.GetLowerBound(1))
                    Dim fsType As Boolean = (TypeOf elem Is IVB6FixedString)
                    If (TypeOf elem Is IVB6FileGetPut OrElse fsType) Then

                        StructureNestLevel += 1
                        ' The column index is the outer loop, so the first index changes fastest.
                        ' FileGet6 reads in the same order.
                        For j As Integer = theArray.GetLowerBound(1) To theArray.GetUpperBound(1)
                            For i As Integer = theArray.GetLowerBound(0) To theArray.GetUpperBound(0)
                                FilePut6(fileNumber, theArray.GetValue(i, j), , False, fsType)
                            Next
                        Next
                        StructureNestLevel -= 1
                    ElseIf FileSystem.FileAttr(fileNumber) = OpenMode.Binary OrElse Not arrDynamic Then
                        FileSystem.FilePut(fileNumber, theArray, recordNumber, , stringIsFixedLength)
                    Else
                        ' Dynamic arrays in non-Binary files are reshaped before writing, and
                        ' FileGet6 reverses this after reading.
                        theArray = SpecialTransposedArray(theArray)
                        FileSystem.FilePut(fileNumber, theArray, recordNumber, arrDynamic, stringIsFixedLength)
                    End If
                Else
                    ' Rank 3 and above can be dynamic only in Binary files. Otherwise they are
                    ' written without a header.
                    If FileSystem.FileAttr(fileNumber) <> OpenMode.Binary Then
                        If arrDynamic Then Throw New ArgumentException("Unable to write 3-dim arrays in Random files.")
                    End If
                    FileSystem.FilePut(fileNumber, theArray, recordNumber, , stringIsFixedLength)
                End If
            End If

        ElseIf Functions.IsUdtTypeRequiringGetPut(valueType) Then
            ' Here a record number of zero or more means the file is not Random or a structure is
            ' already being written, because AlignToRecordBoundary has already cleared it in the
            ' other cases.
            If recordNumber >= 0 Then
                Dim recNo As Long = recordNumber
                If OpenFileInfos(fileNumber).Mode = OpenMode.Random Then
                    recNo = (recordNumber - 1) * Runtime.InteropServices.Marshal.SizeOf(value) + 1
                End If
                FileSeek6(fileNumber, recNo)
            End If
            ' The structure writes itself through IVB6FileGetPut. The Try/Finally restores the
            ' nest level even if Write throws.
            Try
                StructureNestLevel += 1
                CType(value, IVB6FileGetPut).Write(fileNumber, recordNumber, arrDynamic, stringIsFixedLength)
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf valueType.IsValueType Then
            Throw New ArgumentException("Unable to write structures that don't implement the IVB6FileGetPut interface")
        End If
    End Sub

    ''' <summary>
    ''' A dynamic array writes its header first. A Nothing array then writes nothing more, so only
    ''' the rank-0 header is stored.
    ''' </summary>
    Public Sub FilePut6(Of T)(fileNumber As Integer, value As T(), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If CBool(arrayIsDynamic) Then FilePutArrayHeader6(fileNumber, value)
        If value Is Nothing Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            ' As for a single structure, the raised nest level keeps the fields from realigning.
            Try
                StructureNestLevel += 1
                For i As Integer = 0 To value.GetUpperBound(0)
                    DirectCast(CObj(value(i)), IVB6FileGetPut).Write(fileNumber, recordNumber, False, False)
                Next
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf Not Functions.IsFixedStringType(GetType(T)) Then
            ' Plain element types are written in one call, without FileSystem's own array header.
            FileSystem.FilePut(fileNumber, DirectCast(value, Array), , False, stringIsFixedLength)

        Else
            ' Each fixed string is written as raw characters with no length prefix.
            For i As Integer = 0 To value.GetUpperBound(0)
                FileSystem.FilePut(fileNumber, DirectCast(CObj(value(i)), IVB6FixedString).Value, , True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like the one-dimensional overload, with elements visited column by column so the first
    ''' index changes fastest.
    ''' </summary>
    Public Sub FilePut6(Of T)(fileNumber As Integer, value As T(,), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        If CBool(arrayIsDynamic) Then FilePutArrayHeader6(fileNumber, value)
        If value Is Nothing Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            Try
                StructureNestLevel += 1
                For j As Integer = 0 To value.GetUpperBound(1)
                    For i As Integer = 0 To value.GetUpperBound(0)
                        DirectCast(CObj(value(i, j)), IVB6FileGetPut).Write(fileNumber, recordNumber, False, False)
                    Next
                Next
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf Not Functions.IsFixedStringType(GetType(T)) Then
            FileSystem.FilePut(fileNumber, DirectCast(value, Array), , False, stringIsFixedLength)

        Else
            For j As Integer = 0 To value.GetUpperBound(1)
                For i As Integer = 0 To value.GetUpperBound(0)
                    FileSystem.FilePut(fileNumber, DirectCast(CObj(value(i, j)), IVB6FixedString).Value, , True)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' For rank 3, elements are visited with the first index changing fastest and the last index
    ''' slowest.
    ''' </summary>
    Public Sub FilePut6(Of T)(fileNumber As Integer, value As T(,,), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        If CBool(arrayIsDynamic) Then FilePutArrayHeader6(fileNumber, value)
        If value Is Nothing Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            Try
                StructureNestLevel += 1
                For k As Integer = 0 To value.GetUpperBound(2)
                    For j As Integer = 0 To value.GetUpperBound(1)
                        For i As Integer = 0 To value.GetUpperBound(0)
                            DirectCast(CObj(value(i, j, k)), IVB6FileGetPut).Write(fileNumber, recordNumber, False, False)
                        Next
                    Next
                Next
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf Not Functions.IsFixedStringType(GetType(T)) Then
            FileSystem.FilePut(fileNumber, DirectCast(value, Array), , False, stringIsFixedLength)

        Else
            For k As Integer = 0 To value.GetUpperBound(2)
                For j As Integer = 0 To value.GetUpperBound(1)
                    For i As Integer = 0 To value.GetUpperBound(0)
                        FileSystem.FilePut(fileNumber, DirectCast(CObj(value(i, j, k)), IVB6FixedString).Value, , True)
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' For rank 4, elements are visited in the same order: the first index changes fastest.
    ''' </summary>
    Public Sub FilePut6(Of T)(fileNumber As Integer, value As T(,,,), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Object = False, Optional stringIsFixedLength As Boolean = False)
        If CBool(arrayIsDynamic) Then FilePutArrayHeader6(fileNumber, value)
        If value Is Nothing Then
        ElseIf Functions.IsUdtTypeRequiringGetPut(GetType(T)) Then
            Try
                StructureNestLevel += 1
                For l As Integer = 0 To value.GetUpperBound(3)
                    For k As Integer = 0 To value.GetUpperBound(2)
                        For j As Integer = 0 To value.GetUpperBound(1)
                            For i As Integer = 0 To value.GetUpperBound(0)
                                DirectCast(CObj(value(i, j, k, l)), IVB6FileGetPut).Write(fileNumber, recordNumber, False, False)
                            Next
                        Next
                    Next
                Next
            Finally
                StructureNestLevel -= 1
            End Try

        ElseIf Not Functions.IsFixedStringType(GetType(T)) Then
            FileSystem.FilePut(fileNumber, DirectCast(value, Array), , False, stringIsFixedLength)

        Else
            For l As Integer = 0 To value.GetUpperBound(3)
                For k As Integer = 0 To value.GetUpperBound(2)
                    For j As Integer = 0 To value.GetUpperBound(1)
                        For i As Integer = 0 To value.GetUpperBound(0)
                            FileSystem.FilePut(fileNumber, DirectCast(CObj(value(i, j, k, l)), IVB6FixedString).Value, , True)
                        Next
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Binary files and non-dynamic arrays write the items with no header. A dynamic rank-2 array
    ''' is converted to T(,) so that its header records both dimensions.
    ''' </summary>
    Public Sub FilePut6(Of T)(fileNumber As Integer, value As VB6Array(Of T), Optional recordNumber As Long = -1, Optional arrayIsDynamic As Boolean = False, Optional stringIsFixedLength As Boolean = False)
        AlignToRecordBoundary(fileNumber, recordNumber)
        If FileSystem.FileAttr(fileNumber) = OpenMode.Binary OrElse arrayIsDynamic = False Then
            FilePut6(fileNumber, value.Items, recordNumber, False, stringIsFixedLength)
        Else
            If value.Rank <> 1 Then
                If value.Rank <> 2 Then Throw New ArgumentException("Unable to write 3-dim arrays in Random files.")
                Dim arr(,) As T = CType(value.ToArray(), T(,))
                FilePut6(fileNumber, arr, recordNumber, True, stringIsFixedLength)
            Else
                FilePut6(fileNumber, value.Items, recordNumber, True, stringIsFixedLength)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes an Int16 rank, then, for each dimension from last to first, the count as upper bound
    ''' plus one, followed by a 0 lower bound. For example, a 3 by 5 array writes 2, 5, 0, 3, 0.
    ''' Nothing writes rank 0, which FileGetArrayHeader6 reads back as Nothing.
    ''' </summary>
    Public Sub FilePutArrayHeader6(fileNumber As Integer, array As Array)
        If Not array Is Nothing Then
            FileSystem.FilePut(fileNumber, CShort(array.Rank))
            For i As Integer = array.Rank To 1 Step -1
                FileSystem.FilePut(fileNumber, array.GetUpperBound(i - 1) + 1)
                FileSystem.FilePut(fileNumber, 0)
            Next
        Else
            FileSystem.FilePut(fileNumber, CShort(0))
        End If
    End Sub

    ''' <summary>
    ''' Closes every FileSystem file and replaces the table, so every slot reads as closed.
    ''' </summary>
    Public Sub FileReset6()
        FileSystem.Reset()
        ReDim OpenFileInfos(MAXFILENUMBER)
    End Sub

    Public Sub FileSeek6(fileNumber As Integer, position As Long)
        CheckFileNumber(fileNumber)
        ' For Random files, a record number becomes a byte position. Record 3 with length 128
        ' gives (3 - 1) * 128 + 1 = 257.
        If OpenFileInfos(fileNumber).Mode = OpenMode.Random Then position = (position - 1) * GetRecordLength(fileNumber) + 1
        FileSystem.Seek(fileNumber, position)

        ' Moving before the end clears the marker, so EOF6 starts over and no longer reports the
        ' end.
        If FileSystem.Seek(fileNumber) < FileSystem.LOF(fileNumber) Then OpenFileInfos(fileNumber).EOFSeek = -1
    End Sub

    ''' <summary>
    ''' For Random files, the byte position is turned back into a record number. One is added when a
    ''' read has already hit the end.
    ''' </summary>
    Public Function FileSeek6(fileNumber As Integer) As Long
        CheckFileNumber(fileNumber)
        Dim position As Long = FileSystem.Seek(fileNumber)
        If OpenFileInfos(fileNumber).Mode = OpenMode.Random Then
            Dim recordLen As Integer = GetRecordLength(fileNumber)
            ' A position inside a record counts as the next record.
            position = (position - 1 + (recordLen - 1)) \ recordLen + 1
            If OpenFileInfos(fileNumber).EOFSeek = Long.MaxValue Then position += 1
        End If
        Return position
    End Function

    ''' <summary>
    ''' Marks the slot as read past its end. EOF6 then reports True, and FileSeek6 adds one record.
    ''' The number is not checked.
    ''' </summary>
    Public Sub FileSetEOF6(fileNumber As Integer)
        OpenFileInfos(fileNumber).EOFSeek = Long.MaxValue
    End Sub

    Public Sub FileUnlock6(fileNumber As Integer)
        CheckFileNumber(fileNumber)
        FileSystem.Unlock(fileNumber)
    End Sub

    Public Sub FileUnlock6(fileNumber As Integer, record As Long)
        CheckFileNumber(fileNumber)
        FileSystem.Unlock(fileNumber, record)
    End Sub

    Public Sub FileUnlock6(fileNumber As Integer, fromRecord As Long, toRecord As Long)
        CheckFileNumber(fileNumber)
        FileSystem.Unlock(fileNumber, fromRecord, toRecord)
    End Sub

    Public Sub FileWidth6(fileNumber As Integer, recordWidth As Integer)
        CheckFileNumber(fileNumber)
        FileSystem.FileWidth(fileNumber, recordWidth)
    End Sub

    ''' <summary>
    ''' Empty and Nothing arguments become "", and enums become Integer, so they are written as
    ''' numbers.
    ''' </summary>
    Public Sub FileWrite6(fileNumber As Integer, ParamArray args() As Object)
        CheckFileNumber(fileNumber)
        ProcessFileWriteArguments(args)

        FileSystem.Write(fileNumber, args)
    End Sub

    ''' <summary>
    ''' Converts the arguments the same way as FileWrite6 and then ends the line.
    ''' </summary>
    Public Sub FileWriteLine6(fileNumber As Integer, ParamArray args() As Object)
        CheckFileNumber(fileNumber)
        ProcessFileWriteArguments(args)
        FileSystem.WriteLine(fileNumber, args)
    End Sub

    ''' <summary>
    ''' Returns the lowest number that the table shows as closed. Only a rangeNumber of 0 is
    ''' accepted, and TooManyFiles is raised when all 255 are in use.
    ''' </summary>
    Public Function FreeFile6(Optional rangeNumber As Integer = 0) As Integer
        If rangeNumber <> 0 Then Throw New ArgumentException
        For i As Integer = 1 To MAXFILENUMBER
            If Not OpenFileInfos(i).IsOpen Then
                Return i
            End If
        Next
        VB6Errors.TooManyFiles(Nothing)
    End Function

    Public Function GetAttr6(path As String) As FileAttribute
        GetAttr6 = FileSystem.GetAttr(VB6Support.FixNullString0(path))
    End Function

    ''' <summary>
    ''' Reads one Input token as a string and parses it as a Decimal with the en-US culture. If that
    ''' fails, only the leading numeric part is parsed. A token such as "12abc" gives 12, and a
    ''' token with no leading digits gives 0.
    ''' </summary>
    Private Function GetFileDecimalValue(fileNumber As Integer) As Decimal
        Dim dbl As Double = Nothing
        Dim str As String = Nothing
        FileSystem.Input(fileNumber, str)
        If Decimal.TryParse(str, Globalization.NumberStyles.Float, usCulture, dbl) = False Then
            Dim m As Text.RegularExpressions.Match = reNumber.Match(str)
            If m.Success Then Decimal.TryParse(m.Value, Globalization.NumberStyles.Float, usCulture, dbl)
        End If
        Return dbl
    End Function

    ''' <summary>
    ''' Follows the same steps with the Double parser. For example, "1.5E3" gives 1500, and "  7xyz"
    ''' falls back to the prefix and gives 7.
    ''' </summary>
    Private Function GetFileDoubleValue(fileNumber As Integer) As Double
        'rather than calling GetFileDecimalValue and convert to Double, this function
        'avoids OverflowExceptions that can occur with very large numbers
        Dim dbl As Double = Nothing
        Dim str As String = Nothing
        FileSystem.Input(fileNumber, str)
        If Double.TryParse(str, Globalization.NumberStyles.Float, usCulture, dbl) = False Then
            Dim m As Text.RegularExpressions.Match = reNumber.Match(str)
            If m.Success Then Double.TryParse(m.Value, Globalization.NumberStyles.Float, usCulture, dbl)
        End If
        Return dbl
    End Function

    Private Function GetRecordLength(fileNumber As Integer) As Integer
        Dim recordLen As Integer = OpenFileInfos(fileNumber).RecordLength
        ' Default length is 128.
        If recordLen <= 0 Then recordLen = 128
        Return recordLen
    End Function

    ''' <summary>
    ''' When an explicit argument is given, anything not equal to Boolean False counts as fixed,
    ''' including a boxed Integer 0. Without one, strings are fixed in non-Random files outside
    ''' structures, and length-prefixed in Random files or inside a structure. FileAttr6 also checks
    ''' the file number.
    ''' </summary>
    Private Function IsFixedLengthString(fileNumber As Integer, stringIsFixedLength As Object) As Boolean
        If Not stringIsFixedLength Is Nothing Then
            Return Not stringIsFixedLength.Equals(False)
        ElseIf FileAttr6(fileNumber) <> OpenMode.Random AndAlso StructureNestLevel <= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub Kill6(path As String)
        FileSystem.Kill(VB6Support.FixNullString0(path))
    End Sub

    Public Function Loc6(fileNumber As Integer) As Long
        CheckFileNumber(fileNumber)
        If OpenFileInfos(fileNumber).Mode = OpenMode.Random Then
            ' The number of the last record read or written: the record that holds the last byte.
            Dim recordLen As Integer = GetRecordLength(fileNumber)
            ' With length 128, a byte location of 128 gives record 1 and 200 gives record 2.
            Loc6 = (FileSystem.Loc(fileNumber) + recordLen - 1) \ recordLen
        Else
            Loc6 = FileSystem.Loc(fileNumber)
        End If
    End Function

    Public Function LOF6(fileNumber As Integer) As Long
        CheckFileNumber(fileNumber)
        LOF6 = FileSystem.LOF(fileNumber)
    End Function

    Public Sub MkDir6(path As String)
        FileSystem.MkDir(VB6Support.FixNullString0(path))
    End Sub

    ''' <summary>
    ''' Changes the caller's argument array in place, so FileSystem.Print receives the converted
    ''' values.
    ''' </summary>
    Private Sub ProcessFilePrintArguments(args() As Object)
        Dim i As Integer
        For i = 0 To args.Length - 1
            Dim arg = args(i)
            If VB6VariantMethods.IsEmpty6(arg) Then
                arg = ""
            ElseIf TypeOf arg Is SpcInfo OrElse TypeOf arg Is TabInfo Then
                ' leave unchanged
            Else
                arg = VB6Utils.GetDisplayString(arg)
            End If
            args(i) = arg
        Next
    End Sub

    ''' <summary>
    ''' Changes the argument array in place, so FileSystem.Write receives the converted values.
    ''' </summary>
    Private Sub ProcessFileWriteArguments(args() As Object)
        Dim i As Integer
        For i = 0 To args.Length - 1
            Dim arg = args(i)
            If VB6VariantMethods.IsEmpty6(arg) OrElse arg Is Nothing Then
                arg = ""
            ElseIf arg.GetType.IsEnum Then
                arg = CInt(arg)
            End If
            args(i) = arg
        Next
    End Sub

    Public Sub RmDir6(path As String)
        FileSystem.RmDir(VB6Support.FixNullString0(path))
    End Sub

    Public Sub SetAttr6(path As String, attributes As FileAttribute)
        FileSystem.SetAttr(VB6Support.FixNullString0(path), attributes)
    End Sub

    ''' <summary>
    ''' Swaps the two dimension sizes but keeps the column-major order of the elements, so it
    ''' reshapes rather than transposes. A 2 by 3 source a00, a10, a01, a11, a02, a12 fills a 3 by 2
    ''' result res(0,0) = a00, res(1,0) = a10, res(2,0) = a01, and so on. Zero lower bounds are
    ''' assumed.
    ''' </summary>
    Private Function SpecialTransposedArray(value As Array) As Array
        Dim ur As Integer = 0, uc As Integer = 0
        Dim res As Array = Array.CreateInstance(value.GetType.GetElementType, value.GetUpperBound(1) + 1, value.GetUpperBound(0) + 1)

        For c As Integer = 0 To value.GetUpperBound(1)
            For r As Integer = 0 To value.GetUpperBound(0)
                res.SetValue(value.GetValue(r, c), uc, ur)
                uc += 1
                If uc > res.GetUpperBound(0) Then
                    uc = 0
                    ur += 1
                End If
            Next
        Next

        Return res
    End Function

    ''' <summary>
    ''' Writes each public field in the order GetFields returns them. Non-string fields use
    ''' ValueToByteArray's layout, and strings get an Int16 length prefix unless they are ByValTStr.
    ''' </summary>
    Private Function StructureToByteArray(struct As Object, fileMode As OpenMode) As Byte()
        Dim memoryStream As New IO.MemoryStream()
        Dim writer As New IO.BinaryWriter(memoryStream)
        Dim fields As Reflection.FieldInfo() = struct.GetType().GetFields()

        For i As Integer = 0 To fields.Length - 1

            Dim fi As Reflection.FieldInfo = fields(i)
            Dim t As Type = fi.FieldType
            Dim value As Object = fi.GetValue(struct)

            If Not t.Equals(GetType(String)) Then
                writer.Write(ValueToByteArray(value))
            Else
                Dim tmp As String = Functions.IIF((value Is Nothing), "", CStr(value))
                Dim attr As Runtime.InteropServices.MarshalAsAttribute = Functions.GetCustomAttribute(Of Runtime.InteropServices.MarshalAsAttribute)(fi)
                If attr Is Nothing OrElse attr.Value <> Runtime.InteropServices.UnmanagedType.ByValTStr Then
                    writer.Write(CShort(tmp.Length))
                Else
                    ' A ByValTStr field is padded to SizeConst with no prefix, so "abc" with
                    ' SizeConst 8 becomes 8 characters. PadRight never shortens a string, so a
                    ' longer value is written whole.
                    tmp = tmp.PadRight(attr.SizeConst)
                End If
                ' BinaryWriter's default UTF-8 encoding writes characters outside ASCII as more
                ' than one byte.
                writer.Write(tmp.ToCharArray())
            End If
        Next

        writer.Flush()
        Return memoryStream.ToArray()
    End Function

    ''' <summary>
    ''' Produces the byte layout that ByteArrayToValue reads back. Nulls are first replaced the same
    ''' way ByteArrayToValue replaces them.
    ''' </summary>
    Private Function ValueToByteArray(Of T)(value As T, Optional arrayIsDynamic As Boolean = False, Optional stringIsFixedLength As Boolean = False) As Byte()
        Dim tmpVar As New VB6Variant, tmpVar2 As VB6Variant
        Dim memoryStream As New IO.MemoryStream()
        Dim writer As New IO.BinaryWriter(memoryStream)
        Dim newValue As Object = value

        If value Is Nothing Then
            If GetType(T).Equals(GetType(String)) Then
                newValue = ""
            ElseIf GetType(T).Equals(GetType(Object)) Then
                newValue = VB6VariantMethods.Empty6
            End If
        End If

        If TypeOf newValue Is Boolean Then
            ' Negating CShort(True), which is -1, stores True as 1 and False as 0.
            writer.Write(CShort(-CShort(CBool(newValue))))
        ElseIf TypeOf newValue Is Byte Then
            writer.Write(CType(newValue, Byte))
        ElseIf TypeOf newValue Is Char Then
            writer.Write(CType(newValue, Char))
        ElseIf TypeOf newValue Is Short Then
            writer.Write(CType(newValue, Short))
        ElseIf TypeOf newValue Is Integer Then
            writer.Write(CType(newValue, Integer))
        ElseIf TypeOf newValue Is Long Then
            writer.Write(CType(newValue, Long))
        ElseIf TypeOf newValue Is Single Then
            writer.Write(CType(newValue, Single))
        ElseIf TypeOf newValue Is Double Then
            writer.Write(CType(newValue, Double))
        ElseIf TypeOf newValue Is Decimal Then
            writer.Write(CType(newValue, Decimal))

        ElseIf TypeOf newValue Is Date Then
            writer.Write(VB6Support.DateToDouble6(VB6Methods.CDate6(newValue)))

        ElseIf TypeOf newValue Is String Then
            Dim tmp As String = Functions.IIF((newValue Is Nothing), "", CStr(newValue))
            ' Length-prefixed strings store their length as an Int16 before the characters.
            If Not stringIsFixedLength Then writer.Write(CShort(tmp.Length))
            writer.Write(tmp.ToCharArray())

        ElseIf TypeOf newValue Is IVB6FixedString Then
            writer.Write(DirectCast(newValue, IVB6FixedString).Value.ToCharArray())

        ElseIf TypeOf newValue Is Object Then
            writer.Write(CInt(VB6Methods.VarType6(newValue)))
            writer.Write(ValueToByteArray(newValue))

        ElseIf TypeOf newValue Is VB6Variant Then
            tmpVar2 = DirectCast(If(newValue, tmpVar), VB6Variant)
            writer.Write(CInt(tmpVar2.VarType))
            writer.Write(ValueToByteArray(tmpVar2.Value))

        ElseIf newValue.GetType().IsArray Then
            Throw New ArgumentException("Unable to read or write arrays.")

        Else
            Throw New ArgumentException("Unable to read/write elements of type " & value.GetType().FullName)
        End If

        writer.Close()
        Return memoryStream.ToArray()
    End Function

    ''' <summary>
    ''' A one-field structure that FilePut6 uses to make FileSystem write a plain string with the
    ''' layout it uses for a structure field.
    ''' </summary>
    Private Structure StringUDT
        Dim value As String
    End Structure


End Module
