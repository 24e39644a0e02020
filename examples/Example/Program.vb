Imports DorteTia.VB6Library

' Runs a few of the library's jobs on the words given on the command line and prints the results.
Module Program
    Sub Main(args As String())
        InitializeLibrary(Nothing, Nothing, "example.chm", 0, 0)
        Console.WriteLine("EXEName: " & App6.EXEName & ", HelpFile: " & App6.HelpFile)
        Console.WriteLine("Scripting.Dictionary registered: " & VB6Utils.TypesWithProgID.ContainsKey("scripting.dictionary"))

        Dim words As String() = If(args.Length > 0, args, New String() {"Hello", "world"})
        Dim dict As Object = CreateObject6("Scripting.Dictionary")
        For Each word As String In words
            dict(UCase6(word)) = Len6(word)
        Next
        For Each key As Object In dict.Keys
            Console.WriteLine(key & " has " & CStr6(dict(key)) & " letters; Mid6(.., 2, 3) = " & Mid6(key, 2, 3))
        Next
        Console.WriteLine("Null + 1 is Null: " & IsNull6(VB6Variant.Null + 1))
    End Sub
End Module
