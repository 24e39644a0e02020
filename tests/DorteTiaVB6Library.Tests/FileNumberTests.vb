Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

''' <summary>
''' FileGet6 and FilePut6 use Read and Write for this record type. Id is written before Name, and
''' the reads must keep that same order. Read builds and returns a new Person, which the caller
''' stores.
''' </summary>
Public Structure Person
    Implements IVB6FileGetPut
    Public Id As Integer
    Public Name As String

    Public Function Read(fileNumber As Integer, recordNumber As Long, arrayIsDynamic As Boolean, stringIsFixedLength As Boolean) As Object Implements IVB6FileGetPut.Read
        Dim result As New Person
        FileGet6(fileNumber, result.Id)
        FileGet6(fileNumber, result.Name)
        Return result
    End Function

    Public Sub Write(fileNumber As Integer, recordNumber As Long, arrayIsDynamic As Boolean, stringIsFixedLength As Boolean) Implements IVB6FileGetPut.Write
        FilePut6(fileNumber, Id)
        FilePut6(fileNumber, Name)
    End Sub
End Structure

Public Class FileNumberTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder, made in the constructor. Dispose first closes every file
    ''' number, which is process-wide state, so no number stays open into the next test before the
    ''' folder is deleted.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "vb6files-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        FileReset6()
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SequentialFilesWriteAndReadBack()
        Dim file As String = Path.Combine(folder, "seq.txt")
        Dim n As Integer = FreeFile6()
        FileOpen6(n, file, OpenMode.Output)
        ' FileWriteLine6 quotes strings and separates fields with commas; FilePrintLine6 writes
        ' the text raw. FileInput6 reads back one field at a time, unquoted, and FileLineInput6
        ' reads the whole remaining line.
        FileWriteLine6(n, "abc", 42)
        FilePrintLine6(n, "Hello")
        FileClose6(n)
        Assert.Equal({"""abc"",42", "Hello"}, IO.File.ReadAllLines(file))

        FileOpen6(n, file, OpenMode.Input)
        Dim text As String = Nothing, number As Integer
        FileInput6(n, text)
        FileInput6(n, number)
        Assert.Equal("abc", text)
        Assert.Equal(42, number)
        Assert.Equal("Hello", FileLineInput6(n))
        Assert.True(EOF6(n))
        FileClose6(n)
        Dim parsed As Double = -1
        ' The file is opened on a dedicated thread. The quoted "abc" field read into a Double
        ' yields 0. Afterwards n is closed, so EOF6 raises 52. Opening a missing file for input
        ' raises 53.
        Task.Factory.StartNew(Sub()
                                  FileOpen6(n, file, OpenMode.Input)
                                  FileInput6(n, parsed)
                                  FileClose6(n)
                              End Sub, TaskCreationOptions.LongRunning).Wait()
        Assert.Equal(0.0, parsed)
        Assert.Equal(52, RaisedError(Function() EOF6(n)))
        Assert.Equal(53, RaisedError(Sub() FileOpen6(n, Path.Combine(folder, "missing.txt"), OpenMode.Input)))
    End Sub

    <Fact>
    Public Sub RandomFilesAlignToRecords()
        Dim n As Integer = FreeFile6()
        ' Records are 16 bytes. 42 goes into record 1, and the unnumbered put goes into record 2.
        ' LOF is 16 bytes of record 1 plus 4 bytes of the Integer in record 2, giving 20. After
        ' reading record 1, Loc6 is 1.
        FileOpen6(n, Path.Combine(folder, "rnd.dat"), OpenMode.Random, RecordLength:=16)
        Assert.Equal(1L, FileSeek6(n))
        FilePut6(n, 42, 1)
        FilePut6(n, 43)
        Assert.Equal(20L, LOF6(n))
        Dim value As Integer
        FileGet6(n, value, 2)
        Assert.Equal(43, value)
        FileGet6(n, value, 1)
        Assert.Equal(42, value)
        Assert.Equal(1L, Loc6(n))
        ' The three-Integer array, 12 bytes, fits in record 2 and is read back into a fixed
        ' three-element array. Reading a string at record 5, past the end, empties it and sets
        ' EOF.
        FilePut6(n, New Integer() {7, 8, 9}, 2)
        Dim numbers(2) As Integer
        FileGet6(n, numbers, 2)
        Assert.Equal({7, 8, 9}, numbers)
        Dim text As String = Space(2)
        FileGet6(n, text, 5)
        Assert.Equal("", text)
        Assert.True(EOF6(n))
        FileClose6(n)
    End Sub

    <Fact>
    Public Sub BinaryFilesHoldStringsAndRecords()
        Dim n As Integer = FreeFile6()
        FileOpen6(n, Path.Combine(folder, "bin.dat"), OpenMode.Binary)
        ' In Binary mode the string is written without a length prefix, as five bytes. Reading
        ' into a five-character string fills it, and the variant that follows starts at byte 6.
        FilePut6(n, "hello")
        FileSeek6(n, 1)
        Dim text As String = New String(" "c, 5)
        FileGet6(n, text)
        Assert.Equal("hello", text)
        Dim variantValue As Object = CVar6(5)
        FilePut6(n, variantValue)
        ' The True marks the array as dynamic, so FileGet6 can rebuild it into a Nothing variable,
        ' read sequentially after the variant.
        FilePut6(n, New Integer() {1, 2, 3}, , True)
        FileSeek6(n, 6)
        Dim back As Object = New VB6Variant()
        FileGet6(n, back)
        Assert.Equal(5, CInt(back))
        Dim numbers As Integer() = Nothing
        FileGet6(n, numbers, , True)
        Assert.Equal({1, 2, 3}, numbers)
        FileClose6(n)

        FileOpen6(n, Path.Combine(folder, "people.dat"), OpenMode.Random, RecordLength:=32)
        Dim ann As New Person With {.Id = 1, .Name = "Ann"}
        Dim bob As New Person With {.Id = 2, .Name = "Bob"}
        FilePut6(n, ann, 1)
        FilePut6(n, bob, 2)
        Dim record As Object = New Person
        FileGet6(n, record, 2)
        Assert.Equal(bob, record)
        FileGet6(n, record, 1)
        Assert.Equal(ann, record)
        ' The Person array is stored from record 3 onward. Reading record 3 as a single Person
        ' gives its first element, and a two-element array gets both.
        FilePut6(n, New Person() {ann, bob}, 3)
        FileGet6(n, record, 3)
        Assert.Equal(ann, record)
        Dim people(1) As Person
        FileGet6(n, people, 3)
        Assert.Equal({ann, bob}, people)
        FileClose6(n)
    End Sub

    <Fact>
    Public Sub BinaryReadsStopAtTheEnd()
        Dim file As String = Path.Combine(folder, "end.dat")
        Dim n As Integer = FreeFile6()
        FileOpen6(n, file, OpenMode.Binary)
        Dim typed As VB6Variant = CVar6(5S)
        FilePut6(n, typed)
        FileClose6(n)
        ' The stored variant is a two-byte type code (2) followed by the Short 5, both
        ' little-endian.
        Assert.Equal(New Byte() {2, 0, 5, 0}, IO.File.ReadAllBytes(file))
        FileOpen6(n, file, OpenMode.Binary)
        Dim back As New VB6Variant
        FileGet6(n, back)
        Assert.Equal(5S, back.Value)
        ' A read past the end zeroes the Short instead of leaving 99, and turns the held variant
        ' into Empty.
        Dim count As Short = 99
        FileGet6(n, count)
        Assert.Equal(0S, count)
        Dim held As Object = CVar6(True)
        FileGet6(n, held)
        Assert.True(IsEmpty6(held))
        FileClose6(n)

        IO.File.WriteAllText(file, "abcdef")
        FileOpen6(n, file, OpenMode.Binary)
        Dim pieces As New List(Of String), text As String = Space(2)
        ' EOF6 becomes true only after a read hits the end. After "ef" it is still false, so the
        ' loop reads a fourth, empty piece. The count limit stops the loop if EOF never turns
        ' true.
        Do While Not EOF6(n) AndAlso pieces.Count < 5
            FileGet6(n, text)
            pieces.Add(text)
        Loop
        Assert.Equal({"ab", "cd", "ef", ""}, pieces)
        FileSeek6(n, 1)
        ' Each fixed-length string takes as many characters as its length, three apiece.
        Dim texts As VB6FixedString() = {New VB6FixedString(3), New VB6FixedString(3)}
        FileGet6(n, texts)
        Assert.Equal({"abc", "def"}, texts.Select(Function(t) t.Value))
        FileClose6(n)
    End Sub

    <Fact>
    Public Sub FileStatementsWorkByPath()
        Dim sub1 As String = Path.Combine(folder, "sub")
        MkDir6(sub1)
        IO.File.WriteAllText(Path.Combine(sub1, "a.txt"), "abc")
        ' FileDateTime6 on a folder gives its creation time. Dir6 with a pattern returns the first
        ' match, Dir6() the next, and "" when none are left. The order is not fixed, hence the
        ' sort.
        FileCopy6(Path.Combine(sub1, "a.txt"), Path.Combine(sub1, "b.txt"))
        IO.File.WriteAllText(Path.Combine(sub1, "c.log"), "")
        Assert.Equal(3L, FileLen6(Path.Combine(sub1, "b.txt")))
        Assert.Equal(Directory.GetCreationTime(sub1), FileDateTime6(sub1))
        Dim found As New List(Of String) From {Dir6(Path.Combine(sub1, "*.txt"))}
        found.Add(Dir6())
        Assert.Equal("", Dir6())
        found.Sort()
        Assert.Equal({"a.txt", "b.txt"}, found)
        SetAttr6(Path.Combine(sub1, "b.txt"), FileAttribute.ReadOnly)
        Assert.Equal(FileAttribute.ReadOnly, GetAttr6(Path.Combine(sub1, "b.txt")))
        ' The attribute goes back to Normal before Kill6 deletes the files.
        SetAttr6(Path.Combine(sub1, "b.txt"), FileAttribute.Normal)
        Dim original As String = CurDir6()
        ' The current directory is process-wide, so it is restored. While in sub1, the first
        ' folder entry Dir6 lists is ".".
        ChDir6(sub1)
        Assert.Equal(sub1, CurDir6())
        Assert.Equal(".", Dir6("*.*", FileAttribute.Directory))
        ChDir6(original)
        Kill6(Path.Combine(sub1, "*.*"))
        RmDir6(sub1)
        Assert.False(Directory.Exists(sub1))
    End Sub
End Class
