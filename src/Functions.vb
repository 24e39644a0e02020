' Helper functions for converting VB6-style code and values to .NET. They trim and match strings,
' wrap reflection calls for attributes, properties and late-bound methods, and turn VB6 type names
' into .NET types. They also build default values and structure instances.
' ConvertTypeNameToNetType looks a name up in three places in turn: a fixed table of built-in
' names, then the per-thread VB6ObjectAttributes dictionary through FindVB6ObjectAttribute, then
' VB6Utils.TypesWithProgID. IsUdtType, IsUdtTypeRequiringInitialization, CreateInitializeUDT and
' GetDefaultValue work together on structures that have a Boolean constructor, and they call it
' with the shared udtConstructorArgs array.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions

#Disable Warning IDE1006 ' Naming Styles

Friend Module Functions
   ''' <summary>
   ''' Matches the whole name without regard to case, with an optional namespace prefix. For example
   ''' "VB6LinePP" and "DorteTia.VBPowerPack2.VB6LinePP" match, but "VB6LinePPX" does not.
   ''' </summary>
   Private rePowerPack As New Regex("^(DorteTia\.VBPowerPack2?\.)?(VB6LinePP|VB6ShapePP|VB6ShapeOvalPP|VB6CommonDialogPP|VB6PrinterPP|VB6PrintersPP|VB6WinsockPP)$",
                                    RegexOptions.IgnoreCase Or RegexOptions.Compiled)

   ''' <summary>
   ''' ThreadStatic gives each thread its own dictionary. A field initializer would run on one
   ''' thread only, so the getter below creates the dictionary on first use on each thread.
   ''' </summary>
   <ThreadStatic>
   Private m_VB6ObjectAttributes As Dictionary(Of Type, VB6ObjectAttribute)
   Public ReadOnly Property VB6ObjectAttributes As Dictionary(Of Type, VB6ObjectAttribute)
      Get
         If m_VB6ObjectAttributes Is Nothing Then m_VB6ObjectAttributes = New Dictionary(Of Type, VB6ObjectAttribute)
         Return m_VB6ObjectAttributes
      End Get
   End Property

   ' CreateInitializeUDT requires an array with one boolean element set to True
   Private udtConstructorArgs() As Object = {True}

   ''' <summary>
   ''' No separator goes between the elements. Regex.Escape turns line breaks and other white space
   ''' into escape sequences, so the result is one line. CodeStringToArray undoes this by unescaping
   ''' and then splitting.
   ''' </summary>
   Public Function ArrayToCodeString(array As String()) As String
      Return Regex.Escape(String.Join("", array))
   End Function

   ''' <summary>
   ''' The index is zero-based. An index outside the values throws IndexOutOfRangeException.
   ''' </summary>
   Public Function Choose(Of T)(index As Integer, ParamArray values() As T) As T
      Return values(index)
   End Function

   Public Function CodeStringToArray(code As String) As String()
      Return Regex.Unescape(code).Split(vbCrLf)
   End Function

   Public Function ConvertTypeNameToNetType(typeName As String, Optional defaultResultType As Type = Nothing,
                                            Optional resolveInterfaceToClass As Boolean = False) As Type
      Dim isArray As Boolean = False
      Dim res As Type = Nothing
      ' Lowering the name makes the built-in table and the TypesWithProgID lookup match without
      ' regard to case. For example "String()" becomes "string()", then "string", and comes out as
      ' String().
      typeName = typeName.ToLower
      If typeName.EndsWith("()") Then
         ' handle arrays of objects
         isArray = True
         typeName = DeleteFromEnd(typeName, 2)
      End If
      Select Case typeName
         Case "boolean" : res = GetType(Boolean)
         Case "byte" : res = GetType(Byte)
         ' VB6 Integer is 16-bit and Long is 32-bit, so they map to Short and Integer, not to the
         ' .NET types with the same names.
         Case "integer" : res = GetType(Short)
         Case "long" : res = GetType(Integer)
         Case "single" : res = GetType(Single)
         Case "double" : res = GetType(Double)
         Case "date" : res = GetType(Date)
         Case "currency" : res = GetType(Decimal)
         Case "string" : res = GetType(String)
         Case "object", "variant" : res = GetType(Object)
         Case "ole_color" : res = GetType(Color)
         Case "ole_tristate" : res = GetType(Integer)
         Case "ole_optexclusive" : res = GetType(Boolean)
      End Select
      If res Is Nothing Then
         ' Passing True lets an attribute's MappingType replace the type that carries the
         ' attribute.
         FindVB6ObjectAttribute(typeName, res, True)
      End If
      If res Is Nothing Then
         VB6Utils.TypesWithProgID.TryGetValue(typeName, res)
      End If
      ' Only a resolved name becomes an array type. The defaultResultType fallback is returned as
      ' it is, even for "xxx()".
      If res IsNot Nothing Then
         If isArray Then res = res.MakeArrayType
      End If
      If res Is Nothing Then res = defaultResultType
      If res IsNot Nothing Then
         ' if type is a DLL interface, return respective class
         ' for supported library results:
         If res.IsInterface Then
            ' For an interface marked with UseClassSuffix, the class is looked up in the same
            ' assembly by adding "Class" to the full name, so N.Foo becomes N.FooClass. If no such
            ' type exists, the interface itself is returned.
            If resolveInterfaceToClass Then
               Dim attr = GetCustomAttribute(Of VB6AnnotationAttribute)(res)
               If attr IsNot Nothing AndAlso attr.UseClassSuffix Then
                  Dim type As Type = res.Assembly.GetType(res.FullName & "Class")
                  If type IsNot Nothing Then res = type
               End If
            End If
         End If
      End If
      Return res
   End Function

   Public Sub CreateInitializeUDT(Of T)(ByRef udt As T, requiresInitialization As Boolean)
      If Not requiresInitialization Then
         ' With no arguments, a structure comes back with all its fields at their defaults. The
         ' other branch calls the structure's single-Boolean constructor with True.
         udt = Activator.CreateInstance(GetType(T), BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
      Else
         udt = Activator.CreateInstance(GetType(T), BindingFlags.CreateInstance, Nothing, udtConstructorArgs, Nothing)
      End If
   End Sub

   ' delete to and including first substring from text:
   Public Function DeleteBeforeSubstring(text As String, substring As String) As String
      ' Only the first occurrence counts. ("a.b.c", ".") gives "b.c", and text without the
      ' substring comes back unchanged.
      Dim pos As Integer = text.IndexOf(substring)
      If pos >= 0 Then
         text = text.Substring(pos + substring.Length)
      End If
      Return text
   End Function

   Public Function DeleteDelimiters(text As String,
                                    Optional leftDelimiter As String = Nothing,
                                    Optional rightDelimiter As String = Nothing) As String
      ' Exactly one character is removed at each end, whatever the length of the delimiters. An
      ' empty delimiter skips its check. ("'abc'", "'") gives "abc", ("abc", "'") gives "abc", and
      ' a text shorter than two characters is never cut.
      If leftDelimiter IsNot Nothing Then
         If rightDelimiter Is Nothing Then rightDelimiter = leftDelimiter
         If leftDelimiter.Length > 0 AndAlso Not text.StartsWith(leftDelimiter) Then Return text
         If rightDelimiter.Length > 0 AndAlso Not text.EndsWith(rightDelimiter) Then Return text
         If text.Length >= 2 Then
            text = text.Substring(1, text.Length - 2)
         End If
         Return text
      Else
         ' With no left delimiter, the first and last characters are removed without any check.
         If text.Length >= 2 Then
            text = text.Substring(1, text.Length - 2)
         End If
         Return text
      End If
   End Function

   Public Function DeleteFromEnd(text As String, numChars As Integer) As String
      ' If numChars is larger than the length, the text comes back unchanged rather than empty:
      ' ("ab", 3) gives "ab".
      If text.Length >= numChars Then
         text = text.Substring(0, text.Length - numChars)
      End If
      Return text
   End Function

   Public Function DeleteSuffix(text As String, ParamArray suffixes() As String) As String
      ' The first matching suffix in argument order wins, and only one suffix is removed. Unlike
      ' EndsWithAnyOf, the test here is case-sensitive.
      For Each suffix In suffixes
         If text.EndsWith(suffix) Then Return DeleteFromEnd(text, suffix.Length)
      Next
      Return text
   End Function

   Public Sub DisposeClear(Of T As IDisposable)(ByRef obj As T)
      ' Exceptions from Dispose are swallowed. In that case obj keeps its reference, because the
      ' assignment is skipped.
      Try
         If obj IsNot Nothing Then
            obj.Dispose()
         End If
         obj = Nothing
      Catch ex As Exception
      End Try
   End Sub

   Public Function EmbedInParenthesis(text As String) As String
      Return "(" & text & ")"
   End Function

   Public Function EndsWithAnyOf(text As String, ParamArray values() As String) As Boolean
      ' Both sides are lowered, so the test ignores case.
      text = text.ToLower
      For Each value In values
         If text.EndsWith(value.ToLower) Then Return True
      Next
      Return False
   End Function

   Public Function EqualStrings(s1 As String, s2 As String) As Boolean
      ' The comparison ignores case. Two Nothing values count as equal.
      Return String.Compare(s1, s2, True) = 0
   End Function

   Public Function FilterAmpersands(text As String) As String
      ' Removes each "&" that is not followed by another "&". In "Save && Exit" the first "&"
      ' stays and the second goes, which gives "Save & Exit". "&File" becomes "File".
      Return Regex.Replace(FixNullString(text), "&(?!&)", "")
   End Function

   Public Function FindVB6ObjectAttribute(typeName As String, Optional ByRef type As Type = Nothing, Optional getMappingType As Boolean = False) As VB6ObjectAttribute
      ' A linear scan in dictionary order. The first attribute whose TypeName or AlternateName
      ' matches (ignoring case) wins. With no match, type is left untouched and Nothing is
      ' returned.
      For Each kv In VB6ObjectAttributes
         Dim attr = kv.Value
         If IsAnyOf(typeName, attr.TypeName, attr.AlternateName) Then
            type = kv.Key
            If getMappingType AndAlso attr.MappingType IsNot Nothing Then type = attr.MappingType
            Return attr
         End If
      Next
      Return Nothing
   End Function

   Public Function FixNullString(value As String) As String
      If value Is Nothing Then value = ""
      Return value
   End Function

   Public Function FixNullString(value As Object) As String
      ' The variant is unwrapped first. Byte arrays are then decoded to text instead of giving the
      ' type name that ToString would return.
      value = VB6VariantMethods.GetVB6VariantValue(value)
      Dim array = TryCast(value, Byte())
      If array IsNot Nothing Then Return VB6Support.ByteArrayToString6(array)
      If value Is Nothing Then Return ""
      Return value.ToString
   End Function

   Public Function GetAssemblyTypes(asm As Assembly, Optional includePrivateTypes As Boolean = False) As Type()
      DebugHelpers.Trace(2, "Parsing types in assembly '{0}'", asm.Location)
      Try
         ' Any failure yields an empty array instead of an exception. Types that did load before a
         ' ReflectionTypeLoadException are not returned.
         Return If(includePrivateTypes, asm.GetTypes(), asm.GetExportedTypes())
      Catch ex As Exception
         DebugHelpers.Trace(2, "{2} while extracting types from assembly '{0}' :{1}", asm.FullName, ex.Message, ex.GetType.Name)
         If TypeOf ex Is ReflectionTypeLoadException Then
            For Each subEx In CType(ex, ReflectionTypeLoadException).LoaderExceptions
               DebugHelpers.Trace(2, "  {0}", subEx.Message)
            Next
         End If
         Return {}
      End Try
   End Function

   Public Function GetCustomAttribute(Of T As Attribute)(mi As MemberInfo) As T
      ' Returns Nothing when the attribute is absent.
      If Not Attribute.IsDefined(mi, GetType(T)) Then Return Nothing
      Return CType(Attribute.GetCustomAttribute(mi, GetType(T)), T)
   End Function
   Public Function GetCustomAttribute(Of T As Attribute)(asm As Assembly) As T
      If Not Attribute.IsDefined(asm, GetType(T)) Then Return Nothing
      Return CType(Attribute.GetCustomAttribute(asm, GetType(T)), T)
   End Function
   Public Function GetCustomAttribute(Of T As Attribute)(pi As ParameterInfo) As T
      If Not Attribute.IsDefined(pi, GetType(T)) Then Return Nothing
      Return CType(Attribute.GetCustomAttribute(pi, GetType(T)), T)
   End Function

   Public Function GetCustomAttributes(Of T As Attribute)(mi As MemberInfo) As T()
      Return CType(Attribute.GetCustomAttributes(mi, GetType(T)), T())
   End Function

   Public Function GetDefaultValue(type As Type, Optional defValue As Object = Nothing) As Object
      ' obtain default value for type
      If Not type.IsArray Then
         ' Matching uses the short type name only. Every numeric name yields a boxed Byte zero,
         ' not a zero of the requested type.
         Select Case type.Name.ToLower
            Case "integer", "int16", "int32", "int64", "long", "single", "double", "byte", "decimal", "short" : defValue = CByte(0)
            Case "boolean" : defValue = False
            Case "date", "datetime" : defValue = EmptyDate6
            ' A Variant reads back as Empty.
            Case "vb6variant" : defValue = New VB6Variant()
            Case "string", "stringbuilder6" : defValue = ""
            Case Else
               ' A VB6FixedString needs a template in defValue, whose length the new instance
               ' copies. Without a template this throws.
               If type.Equals(GetType(VB6FixedString)) Then
                  If defValue Is Nothing Then
                     Throw New Exception("Unable to determine default value")
                  Else
                     defValue = New VB6FixedString(CType(defValue, VB6FixedString).Value.Length)
                  End If
                  Return defValue
               ElseIf GetType(IVB6FixedString).IsAssignableFrom(type) Then
                  defValue = Activator.CreateInstance(type)
                  Return defValue
               ElseIf type.IsEnum Then
                  ' Enums are handled before the structure checks, because IsUdtType also accepts
                  ' user enums.
                  defValue = 0
               ElseIf Not IsUdtType(type) Then
                  ' return default value
               ElseIf Not IsUdtTypeRequiringInitialization(type) Then
                  ' create a default structure:
                  defValue = Activator.CreateInstance(type)
               Else
                  ' create an initialized structure:
                  defValue = type.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, udtConstructorArgs)
               End If
         End Select
      End If
      ' Arrays and non-structure types get back the defValue passed in, which is Nothing by
      ' default.
      Return defValue
   End Function

   ' searchpattern: regex used to match the assembly file name (without extension)
   Public Function GetDllList(dirName As String, Optional searchoption As SearchOption = SearchOption.TopDirectoryOnly, Optional searchPattern As String = Nothing) As String()
      Dim dlls As New List(Of String)
      ' IsDllFile checks the name again because a three-letter extension pattern in GetFiles also
      ' matches longer extensions such as ".dllx". The pattern is tested against the name without
      ' its extension, ignoring case.
      For Each dll In Directory.GetFiles(dirName, "*.dll", searchoption)
         If IsDllFile(dll) Then
            If searchPattern Is Nothing OrElse Regex.IsMatch(Path.GetFileNameWithoutExtension(dll), searchPattern, RegexOptions.IgnoreCase) Then
               dlls.Add(dll)
            End If
         End If
      Next
      Return dlls.ToArray
   End Function

   Public Function GetProperty(obj As Object, propertyName As String, Optional defaultValue As Object = Nothing) As Object
      If obj Is Nothing Then Return defaultValue
      Try
         ' Only public instance properties are found. Any exception, including an ambiguous match,
         ' gives defaultValue.
         Dim pi = obj.GetType.GetProperty(propertyName)
         Return If(pi IsNot Nothing, pi.GetValue(obj, Nothing), defaultValue)
      Catch ex As Exception
         Return defaultValue
      End Try
   End Function

   Public Function IIF(Of T)(expression As Boolean, trueValue As T, falseValue As T) As T
      ' Unlike the If operator, both values are evaluated by the caller before the choice is made.
      If expression Then Return trueValue Else Return falseValue
   End Function

   Public Function InvokeMethod(obj As Object, methodName As String, ParamArray args() As Object) As Object
      ' This is late-bound. An exception thrown inside the method arrives wrapped in
      ' TargetInvocationException.
      Return obj.GetType.InvokeMember(methodName, BindingFlags.InvokeMethod, Nothing, obj, args)
   End Function

   Public Function IsAnyOf(search As String, ParamArray values() As String) As Boolean
      For i = 0 To values.Length - 1
         If EqualStrings(search, values(i)) Then Return True
      Next
      Return False
   End Function

   Public Function IsDefinedInCAPowerPack(typeName As String) As Boolean
      Return rePowerPack.IsMatch(typeName)
   End Function

   Public Function IsDllFile(fileName As String) As Boolean
      Return fileName.ToLower.EndsWith(".dll")
   End Function

   Public Function IsFixedStringType(type As Type) As Boolean
      Return GetType(IVB6FixedString).IsAssignableFrom(type)
   End Function

   Public Function IsFontTypeName(text As String) As Boolean
      Return Regex.IsMatch(text, "^(stdole\.)?(StdFont|Font|IFont)$", RegexOptions.IgnoreCase)
   End Function

   Public Function IsPictureTypeName(text As String) As Boolean
      Return Regex.IsMatch(text, "^(stdole\.)?(StdPicture|Picture|IPicture|PictureDisp|IPictureDisp|Image|Bitmap)$", RegexOptions.IgnoreCase)
   End Function

   Public Function IsPrimitiveType(value As Object) As Boolean
      ' True for Nothing, strings and CLR primitives such as Integer, Boolean, Char and Double.
      ' False for Decimal and Date, which are not primitives.
      Return Not (value IsNot Nothing AndAlso TypeOf (value) IsNot String AndAlso Not value.GetType.IsPrimitive)
   End Function

   Public Function IsQuoteDelimited(text As String) As Boolean
      ' Needs at least two characters. Because "." does not match a newline, multi-line text
      ' fails.
      Return Regex.IsMatch(text, "^"".*""$")
   End Function

   Public Function IsSpecialCSharpClassName(className As String) As Boolean
      Return IsAnyOf(className, "Program", "Settings", "Resources")
   End Function

   ''' <summary>
   ''' Decimal and DateTime are excluded because they are in the System namespace. User-defined
   ''' enums still pass this test.
   ''' </summary>
   Public Function IsUdtType(type As Type) As Boolean
      ' decide whether type is an UDT to apply special handling:
      Return type.IsValueType AndAlso Not type.IsPrimitive AndAlso Not type.FullName.StartsWith("System.")
   End Function

   Public Function IsUdtTypeRequiringGetPut(type As Type) As Boolean
      ' Records are read and written field by field through their own IVB6FileGetPut.
      Return GetType(IVB6FileGetPut).IsAssignableFrom(type)
   End Function

   Public Function IsUdtTypeRequiringInitialization(type As Type) As Boolean
      ' This is the constructor that udtConstructorArgs supplies True to.
      Return IsUdtType(type) AndAlso type.GetConstructor(New Type() {GetType(Boolean)}) IsNot Nothing
   End Function

   Public Function ParseEnum(Of T)(text As String) As T
      ' Matching ignores case. Numeric strings and comma-separated names are also accepted, and an
      ' unknown name throws.
      Return [Enum].Parse(GetType(T), text, True)
   End Function

   Public Function ProperCase(text As String) As String
      Return StrConv(text, VbStrConv.ProperCase)
   End Function

   Public Function RemoveDictionaryValue(Of K, V)(dict As Dictionary(Of K, V), value As V) As Boolean
      Dim key As K = Nothing
      For Each kv In dict
         ' Only the first entry with an equal value is removed. The method returns right after
         ' Remove, so the enumerator is never advanced after the dictionary changes.
         If kv.Value.Equals(value) Then
            key = kv.Key
            If key IsNot Nothing Then dict.Remove(key)
            Return key IsNot Nothing
         End If
      Next
      Return False
   End Function

   Public Function SetProperty(obj As Object, propertyName As String, val As Object) As Boolean
      If obj Is Nothing Then Return False
      Try
         Dim pi As PropertyInfo = Nothing
         Dim tt = obj.GetType
         ' The search walks from the runtime type up through the base types with DeclaredOnly. The
         ' most-derived declaration wins, and a property hidden in a subclass does not cause an
         ' ambiguous match.
         While pi Is Nothing AndAlso tt IsNot Nothing
            pi = tt.GetProperty(propertyName, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
            tt = tt.BaseType
         End While
         If pi IsNot Nothing Then
            ' The value is converted to the property's type before SetValue. A failed conversion
            ' or setter returns False.
            If pi.PropertyType.Equals(GetType(Boolean)) Then
               val = CBool(val)
            ElseIf pi.PropertyType.IsEnum Then
               val = CInt(val)
            ElseIf GetType(IConvertible).IsAssignableFrom(pi.PropertyType) Then
               val = Convert.ChangeType(val, pi.PropertyType)
            End If
            pi.SetValue(obj, val, Nothing)
            Return True
         End If
         Return False
      Catch ex As Exception
         Return False
      End Try
   End Function

   Public Function SplitLines(text As String) As String()
      ' Splits only on CR LF pairs, so a lone LF stays inside a line. Nothing gives one empty
      ' element.
      Return FixNullString(text).Split(New String() {vbCrLf}, StringSplitOptions.None)
   End Function

   Public Function StartsEndsWith(text As String, startText As String, Optional endText As String = Nothing) As Boolean
      ' endText defaults to startText: ("[x]", "[", "]") and ("'x'", "'") are both True.
      If endText Is Nothing Then endText = startText
      If text.StartsWith(startText) AndAlso text.EndsWith(endText) Then Return True
      Return False
   End Function

   Public Function StartsWithAnyOf(text As String, ParamArray values() As String) As Boolean
      text = text.ToLower
      For Each value In values
         If text.StartsWith(value.ToLower) Then Return True
      Next
      Return False
   End Function

   Public Function StripRedundantWhiteSpaces(text As String) As String
      ' Trims, then collapses runs of two or more white-space characters into one space. "a\t\tb"
      ' becomes "a b", but a single tab stays a tab.
      Return Regex.Replace(text.Trim, "\s{2,}", " ")
   End Function

   Public Function ToDegrees(radians As Double) As Single
      ' The Double result is narrowed to Single on return.
      Return radians * 180 / Math.PI
   End Function

   Public Function ToInteger(value As UInteger) As Integer
      ' Reinterprets the bits instead of converting, so it avoids the overflow CInt would raise.
      ' &HFFFFFFFFUI gives -1 and 2147483648 gives -2147483648.
      Return BitConverter.ToInt32(BitConverter.GetBytes(value), 0)
   End Function

   Public Function TryGetCustomAttribute(Of T As Attribute)(mi As MemberInfo, ByRef attr As T) As Boolean
      attr = GetCustomAttribute(Of T)(mi)
      Return attr IsNot Nothing
   End Function

End Module

#Enable Warning IDE1006 ' Naming Styles
