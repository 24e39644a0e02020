#Disable Warning IDE1006 ' Naming Styles
#Disable Warning CA1008 ' Enums should have zero value
#Disable Warning CA1027 ' Mark enums with FlagsAttribute
#Disable Warning CA1707 ' Identifiers should not contain underscores

''' <summary>
''' Scripting runtime enumerations, kept with their original numeric values so values stored or
''' passed by migrated code keep their meaning.
''' </summary>
Public Class Scripting
   <VB6Object("Scripting.CompareMethod")>
   Public Enum CompareMethod
      BinaryCompare = 0
      TextCompare = 1
      DatabaseCompare = 2
   End Enum

   <VB6Object("Scripting.DriveTypeConst")>
   Public Enum DriveTypeConst
      UnknownType = 0
      Removable = 1
      Fixed = 2
      Remote = 3
      CDRom = 4
      RamDisk = 5
   End Enum

   ''' <summary>
   ''' Each value is a single bit, so values combine with Or; for example ReadOnly Or Hidden gives
   ''' 3.
   ''' </summary>
   <VB6Object("Scripting.FileAttribute")>
   Public Enum FileAttribute
      [Normal] = 0
      [ReadOnly] = 1
      Hidden = 2
      [System] = 4
      Volume = 8
      [Directory] = 16
      Archive = 32
      [Alias] = 1024
      Compressed = 2048
   End Enum

   <VB6Object("Scripting.IOMode")>
   Public Enum IOMode
      ''' <summary>
      ''' ForAppending is 8, so each mode is a distinct bit.
      ''' </summary>
      ForReading = 1
      ForWriting = 2
      ForAppending = 8
   End Enum

   <VB6Object("Scripting.SpecialFolderConst")>
   Public Enum SpecialFolderConst
      WindowsFolder = 0
      SystemFolder = 1
      TemporaryFolder = 2
   End Enum

   <VB6Object("Scripting.StandardStreamTypes")>
   Public Enum StandardStreamTypes
      StdIn = 0
      StdOut = 1
      StdErr = 2
   End Enum

   <VB6Object("Scripting.Tristate")>
   Public Enum Tristate
      ''' <summary>
      ''' TristateMixed and TristateUseDefault share -2, so a stored -2 converts back to either
      ''' name.
      ''' </summary>
      TristateMixed = -2
      TristateUseDefault = -2
      TristateTrue = -1
      TristateFalse = 0
   End Enum
End Class
#Enable Warning IDE1006 ' Naming Styles
#Enable Warning CA1008 ' Enums should have zero value
#Enable Warning CA1027 ' Mark enums with FlagsAttribute
#Enable Warning CA1707 ' Identifiers should not contain underscores
