' Exposes the namespace and the assembly that contain VB6Utils as public module fields, set when
' the module initializes.
Imports System.Reflection

Public Module ExternalObjectsHelpers

	Public LibraryNamespace As String = GetType(VB6Utils).Namespace
#If NETFRAMEWORK Then
    Public LibraryAssembly As [Assembly] = GetType(VB6Utils).Assembly
#Else
    Public LibraryAssembly As Assembly = GetType(VB6Utils).GetTypeInfo().Assembly
#End If

	Sub SetDefaultObjectTypes()

	End Sub

End Module
