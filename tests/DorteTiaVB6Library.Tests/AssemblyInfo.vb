Imports Xunit

' The library registers the VB6Object types only of assemblies that carry this attribute.
<Assembly: VB6SupportLibrary("DorteTia.VB6Library.Tests")>
' The library keeps process-wide state (the client assembly, open file numbers, the clipboard).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
