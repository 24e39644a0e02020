Imports System.IO
Imports DorteTia.VB6Library

' The library registers the VB6Object types of assemblies that carry this attribute.
<Assembly: VB6SupportLibrary("Example")>

''' <summary>
''' Lets CreateObject6 find this class by ProgID in VB6Utils.TypesWithProgID and build it with
''' Activator.CreateInstance instead of going through COM registration.
''' </summary>
<VB6Object("Example.Greeter")>
Public Class Greeter
    Public Function Greet(name As String) As String
        Return "Hello, " & name
    End Function
End Class

' Runs a few of the library's jobs on the words given on the command line and prints the results.
Module Program
    Sub Main(args As String())
        InitializeLibrary(Nothing, Nothing, "example.chm", 0, 0)
        Console.WriteLine("App: " & App6.EXEName & " " & App6.Major & "." & App6.Minor & "." & App6.Revision & " in " & App6.Path & ", help " & App6.HelpFile)
        Console.WriteLine("Registered: " & String.Join(", ", {"scripting.dictionary", "scripting.filesystemobject", "example.greeter"}.Where(Function(p) VB6Utils.TypesWithProgID.ContainsKey(p))))

        ' With no arguments two sample words are used, so words(0) below always exists.
        Dim words As String() = If(args.Length > 0, args, New String() {"Hello", "world"})
        Dim dict As Object = CreateObject6("Scripting.Dictionary")
        For Each word As String In words
            ' Keys are upper-cased, so words differing only in case share one entry and the later
            ' length replaces the earlier.
            dict(UCase6(word)) = Len6(word)
        Next
        For Each key As Object In dict.Keys
            Console.WriteLine(key & " has " & CStr6(dict(key)) & " letters; Mid6(.., 2, 3) = " & Mid6(key, 2, 3))
        Next
        ' No server name is passed, so the client assembly's ProgID table is consulted before COM.
        Console.WriteLine(CreateObject6("Example.Greeter").Greet(words(0)))
        Console.WriteLine("Null + 1 is Null: " & IsNull6(VB6Variant.Null + 1))

        Dim log As String = Path.Combine(Path.GetTempPath(), "example-events.log")
        App6.StartLogging(log, 2 Or 16)
        For Each word As String In words
            App6.LogEvent(word)
        Next
        ' Reads the log file back only after every word has been passed to LogEvent.
        Console.WriteLine("Log: " & String.Join(" | ", File.ReadAllLines(log)))
    End Sub
End Module
