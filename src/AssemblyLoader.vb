' Loads assemblies by name, from raw bytes, from files or from embedded resources, and records the
' file each file-based load came from in a map shared by all threads. GetLocation reads that path
' back, which matters for assemblies loaded from bytes because they carry no file location of
' their own. When NoLocks is set, file loads read the bytes instead of opening the file as an
' assembly, so the file stays unlocked. LoadAssemblyFile then reuses an earlier copy recorded for
' the same path. Most loaders swallow exceptions and return Nothing unless throwIfError is set.
Imports System.IO
Imports System.Reflection

Public Class AssemblyLoader
   ''' <summary>
   ''' Set from DebugHelpers.AssemblyNoLock when the class is first used. Because it is a public
   ''' field, callers can change it later, and LoadFile and LoadFrom read it on every call.
   ''' </summary>
   Public Shared NoLocks As Boolean

   Shared Sub New()
      NoLocks = DebugHelpers.AssemblyNoLock
   End Sub

   Public Shared Function GetLocation(asm As Assembly) As String
      Dim value As String = Nothing
      ' Assemblies that were never recorded here, for example those loaded by the runtime itself,
      ' fall back to their own Location.
      If AssemblyInfos.TryGetValue(asm, value) Then
         Return value
      Else
         Return asm.Location
      End If
   End Function

   Public Shared Function IsValidAssembly(fileName As String) As Boolean
      ' This check really loads the file into the application domain and records its location, so
      ' a valid file stays loaded afterward.
      Return LoadAsBytes(fileName) IsNot Nothing
   End Function

   Public Shared Function Load(asmName As AssemblyName, Optional throwIfError As Boolean = False) As Assembly
      Try
         Return Assembly.Load(asmName)
      Catch ex As Exception
         If throwIfError Then Throw
         Return Nothing
      End Try
   End Function

   Public Shared Function Load(fullName As String, Optional throwIfError As Boolean = False) As Assembly
      Try
         Return Assembly.Load(fullName)
      Catch ex As Exception
         If throwIfError Then Throw
         Return Nothing
      End Try
   End Function

   Public Shared Function Load(bytes() As Byte, Optional throwIfError As Boolean = False) As Assembly
      Try
         Return Assembly.Load(bytes)
      Catch ex As Exception
         If throwIfError Then Throw
         Return Nothing
      End Try
   End Function

   Public Shared Function LoadAsBytes(fileName As String) As Assembly
      Try
         If File.Exists(fileName) Then
            Dim res = Assembly.Load(File.ReadAllBytes(fileName))
            SetLocation(res, fileName)
            Return res
         Else
            Return Nothing
         End If
      Catch ex As Exception
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' One map serves every thread, so a location recorded on one thread is seen on another and an
   ''' assembly loaded there is reused.
   ''' </summary>
   Private Shared ReadOnly AssemblyInfos As New Concurrent.ConcurrentDictionary(Of Assembly, String)

   ''' <summary>
   ''' Reuses an assembly already recorded for this file, because every load from
   ''' bytes yields a separate assembly whose types do not match an earlier copy. Reading the bytes
   ''' leaves the file unlocked.
   ''' </summary>
   Private Shared Function LoadAssemblyFile(fileName As String) As Assembly
      ' Scans every recorded pair, comparing paths with EqualStrings, so the cost grows with the
      ' number of loaded files.
      For Each kvp In AssemblyInfos
         If EqualStrings(kvp.Value, fileName) Then
            Return kvp.Key
         End If
      Next
      Return Assembly.Load(File.ReadAllBytes(fileName))
   End Function

   Public Shared Function LoadFile(fileName As String, Optional throwIfError As Boolean = False,
                                   Optional useLoadFrom As Boolean = False) As Assembly
      Dim asm As Assembly = Nothing
      Try
         If Not NoLocks Then
            ' Assembly.LoadFrom is used only when the caller asks for it and
            ' DebugHelpers.UseLoadFrom also agrees. Otherwise the exact file is loaded with
            ' Assembly.LoadFile.
            If useLoadFrom AndAlso DebugHelpers.UseLoadFrom() Then
               asm = Assembly.LoadFrom(fileName)
            Else
               asm = Assembly.LoadFile(fileName)
            End If
         Else
            asm = LoadAssemblyFile(fileName)
         End If
         SetLocation(asm, fileName)
      Catch ex As Exception
         If throwIfError Then Throw
      End Try
      Return asm
   End Function

   Public Shared Sub SetLocation(asm As Assembly, fileName As String)
      ' The first path recorded for an assembly is kept. A later call with a different path never
      ' replaces it; it only breaks into the debugger when ConditionalBreak(1) allows.
      If Not AssemblyInfos.ContainsKey(asm) Then
         AssemblyInfos.TryAdd(asm, fileName)
      Else
         If Not EqualStrings(AssemblyInfos(asm), fileName) AndAlso VB6SpecialMethods.ConditionalBreak(1) Then
            Debugger.Break()
         End If
      End If
   End Sub

   Public Shared Function LoadFrom(fileName As String, Optional throwIfError As Boolean = False) As Assembly
      Dim asm As Assembly = Nothing
      Try
         If Not NoLocks Then
            asm = Assembly.LoadFrom(fileName)
         Else
            asm = LoadAssemblyFile(fileName)
         End If
         SetLocation(asm, fileName)
      Catch ex As Exception
         DebugHelpers.Trace(2, "Exception while loading assembly '{0}': {1}", fileName, ex.Message)
         If throwIfError Then Throw
      End Try
      Return asm
   End Function

   Public Shared Function LoadFromManifestResources(resAsm As Assembly, resName As String) As Assembly
      ' The whole resource is read into one array sized from the stream length. The resulting
      ' assembly is not recorded in the location map.
      Using br As BinaryReader = New BinaryReader(resAsm.GetManifestResourceStream(resName))
         Dim asmBytes(0 To br.BaseStream.Length - 1) As Byte
         br.Read(asmBytes, 0, asmBytes.Length)
         Return Assembly.Load(asmBytes)
      End Using
   End Function
End Class
