Imports System.Reflection
Imports System.Runtime.InteropServices

Public Module VB6SpecialMethods

#Region "Conditional compilation constants"

    ' ConditionalBreakLevel constant (used in code in conjunction with the ConditionalBreak method)
    Friend WarningLevel As Integer = DebugHelpers.ConditionalBreakLevel

#End Region


#Region "InitializeLibrary method"


    ' Client mode constants
    Friend ClientAssembly As [Assembly]
    Friend ClientProcess As System.Diagnostics.Process
    Friend ClientInfo As Object
    Public ClientApplication As Object
    Friend ClientHelpFile As String = ""
    Friend ClientHelpContextID As Integer

    ' Lock to ensure that only one thread will be attempting to initialize at any one time.
    ' This will ensure that, when we exit the initialize method, we are guaranteed to have
    ' already established everything.
    Private initializeLock As Object = New Object()

    ''' <summary>
    ''' Initializes the DorteTia.VB6Library library. It must be called from the main entry
    ''' method of your project (Sub Main, UserControl's Initialize, class' Class_Initialize) before 
    ''' any other method is invoked.
    ''' </summary>
    ''' <param name="openForms">A Collection object containing the list of all the Forms
    ''' of your project which should be recognized as Forms.</param>
    ''' <param name="info">An Object variable containing the Application object of your project.</param>
    ''' <param name="helpFile">A String with the name (without path) of the CHM file containing
    ''' the help of your application.</param>
    ''' <param name="helpContextID">A Long with the ID of the Application Help contents file (e.g. a .CHM file).</param>
    ''' <param name="uniqueId">A unique identifier for your project, used to isolate the automatically generated BAS class.
    ''' Every project should use a guid generator (such as http://www.guidgenerator.com/online-guid-generator.aspx)
    ''' to assign a unique identifier to your project.</param>
    Public Sub InitializeLibrary(openForms As Object, info As Object, helpFile As String, helpContextID As Integer, uniqueId As Long)
        ' GetCallingAssembly is evaluated here so the assembly that called this overload, not
        ' this library, becomes the client assembly.
        InitializeLibrary([Assembly].GetCallingAssembly(), Process.GetCurrentProcess(), openForms, info, helpFile, helpContextID, uniqueId)
    End Sub

    ''' <summary>
    ''' Initializes the DorteTia.VB6Library library. It must be called from the main entry
    ''' method of your project (Sub Main, UserControl's Initialize, class' Class_Initialize) before 
    ''' any other method is invoked.
    ''' </summary>
    ''' <param name="assembly">The Assembly below which the library is used</param>
    ''' <param name="process">The Process below which the library is used</param>
    ''' <param name="openForms">A Collection object containing the list of all the Forms
    ''' of your project which should be recognized as Forms.</param>
    ''' <param name="info">An Object variable containing the Application object of your project.</param>
    ''' <param name="helpFile">A String with the name (without path) of the CHM file containing
    ''' the help of your application.</param>
    ''' <param name="helpContextID">A Long with the ID of the Application Help contents file (e.g. a .CHM file).</param>
    ''' <param name="uniqueId">A unique identifier for your project, used to isolate the automatically generated BAS class.
    ''' Every project should use a guid generator (such as http://www.guidgenerator.com/online-guid-generator.aspx)
    ''' to assign a unique identifier to your project.</param>
    Public Sub InitializeLibrary(assembly As [Assembly], process As Process, openForms As Object, info As Object, helpFile As String, helpContextID As Integer, uniqueId As Long)
        ' The lock makes a concurrent caller wait until initialization has finished. That
        ' caller then finds ClientAssembly set and returns without initializing again.
        SyncLock initializeLock
            ' Perform the initialization
            InitializeLibrary_Core(assembly, process, openForms, info, helpFile, helpContextID, uniqueId)
        End SyncLock
    End Sub

    Private Sub InitializeLibrary_Core(assembly As [Assembly], process As Process, openForms As Object, info As Object, helpFile As String, helpContextID As Integer, uniqueId As Long)
        ' see whether we need add the AssemblyResolve handler;
        ' will ensure that we resolve DorteTia libraries from embedded resources
        If ClientAssembly Is Nothing Then
            ' The handler is attached before the design-mode return and before
            ' ParseClientAssembly, so embedded libraries can already be resolved while the
            ' client assembly is parsed.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AppDomain_AssemblyResolve
        End If

        ' see whether we are in design mode
        If VB6Utils.IsDesignMode Then Return

        ' only allow the initialization to occur if ClientAssembly hasn't already been set
        If ClientAssembly IsNot Nothing Then Return

        ' perform initialization
        Dim id As New LibraryInitializer()
        id.SetId([assembly], GetType(VB6Utils), uniqueId)

        ' the CLIENT code
        ClientAssembly = [assembly]
        ClientProcess = process
        ClientInfo = info
        ' These client values are set only on the first initialization that gets past the
        ' early returns.
        ClientHelpFile = helpFile
        ClientHelpContextID = helpContextID

        ' parse the assembly
        VB6Utils.ParseClientAssembly()

        ' This runs only on the first non-design-mode initialization, because later calls
        ' return early once ClientAssembly is set.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf VB6Errors.UnhandledExceptionHandler
    End Sub

    Private ResolvedAssemblies As New StringDictionary(Of [Assembly])

    Private Function AppDomain_AssemblyResolve(sender As Object, e As ResolveEventArgs) As [Assembly]
        ' The version, culture and key parts after the first comma are dropped, and then every
        ' "DorteTia." is removed. For example, "DorteTia.Controls, Culture=neutral" becomes the
        ' key "Controls".
        Dim asmName As String = e.Name.Split(","c)(0)
        asmName = asmName.Replace("DorteTia.", "")

        Dim asm As [Assembly] = Nothing
        If ResolvedAssemblies.TryGetValue(asmName, asm) Then
            Return asm
        End If

        For Each ca As [Assembly] In AppDomain.CurrentDomain.GetAssemblies()
            ' Matching ignores case and the bare "System" alternative is unanchored, so any
            ' assembly whose full name contains "system" anywhere is skipped, along with
            ' mscorlib, Microsoft.* and __TempAsm<digits> assemblies.
            Dim rex = "(mscorlib|System|^System\.|^Microsoft\.|__TempAsm\d)"
            If Text.RegularExpressions.Regex.IsMatch(ca.GetName().FullName, rex, Text.RegularExpressions.RegexOptions.IgnoreCase) Then Continue For
            ' Any exception from one assembly is swallowed so the scan continues with the next
            ' one. Dynamic assemblies, for instance, throw NotSupportedException from
            ' GetManifestResourceNames.
            Try
                ' retrieve the manifest resource names
                Dim resourceNames As String() = ca.GetManifestResourceNames()
                For i = 0 To resourceNames.Length - 1
                    Dim resourceName = resourceNames(i)
                    If IsDllFile(resourceName) Then
                        Dim nameComponents = resourceName.Split("."c)
                        ' The resource is matched on its second-to-last dot-separated segment,
                        ' so "Root.Libs.Controls.dll" answers a request for "Controls". Exit
                        ' For leaves only the resource loop. The outer loop keeps scanning, so
                        ' a later assembly with a matching resource replaces asm.
                        If nameComponents.Length >= 2 AndAlso EqualStrings(nameComponents(nameComponents.Length - 2), asmName) Then
                            asm = AssemblyLoader.LoadFromManifestResources(ca, resourceName)
                            DebugHelpers.Trace(1, "AssemblyResolve: " & e.Name & " -> " & resourceName)
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
        Next

        If asm Is Nothing Then DebugHelpers.Trace(1, "AssemblyResolve: " & e.Name & " ->  (failed)")
        ' The result is stored even when it is Nothing, under the shortened name.
        ResolvedAssemblies.Add(asmName, asm)

        Return asm
    End Function

    ''' <summary>
    ''' ClientInfo is read late-bound. When it is Nothing, the folder of ClientAssembly is used,
    ''' so InitializeLibrary must have run first.
    ''' </summary>
    Friend Function ClientInfo_DirectoryPath() As String
        If ClientInfo IsNot Nothing Then
            Return CStr(ClientInfo.DirectoryPath)
        Else
            Return IO.Path.GetDirectoryName(ClientAssembly.Location)
        End If
    End Function

    Friend Function ClientInfo_Title() As String
        If ClientInfo IsNot Nothing Then
            Return CStr(ClientInfo.Title)
        Else
            ' An assembly without AssemblyTitleAttribute yields an empty title.
            Dim attr = GetCustomAttribute(Of AssemblyTitleAttribute)(ClientAssembly)
            If attr Is Nothing Then Return ""
            Return attr.Title
        End If
    End Function

#End Region


#Region "AutoNew6 method"

    ''' <summary>
    ''' Creates a new instance of type T if obj is null; otherwise, returns obj unchaged.
    ''' </summary>
    ''' <typeparam name="T">The type of the object to create.</typeparam>
    ''' <param name="obj">The object to create the new instance for.</param>
    Public Function AutoNew6(Of T As New)(ByRef obj As T) As T
        ' obj is ByRef so the caller's variable keeps the new instance, emulating a VB6 As New
        ' variable.
        If obj Is Nothing Then
            obj = New T()
        End If
        Return obj
    End Function

#End Region

#Region "ByVal6 method"

    ''' <summary>
    ''' Returns the object passed by value unchanged.
    ''' </summary>
    ''' <typeparam name="T">The type of the object being passed by value.</typeparam>
    Public Function ByVal6(Of T)(obj As T) As T
        Return obj
    End Function

#End Region

#Region "ConditionalBreak method"

    ''' <summary>
    ''' Used in conjunction with the WarningLevel field; always returns False.
    ''' </summary>
    Public Function ConditionalBreak(level As Integer) As Boolean
        With level
        End With
        Return False
    End Function

#End Region

#Region "KeepAliveObjects6 property"

    ''' <summary>
    ''' Each thread gets its own list. It is created lazily in the getter because a ThreadStatic
    ''' field starts as Nothing on every thread.
    ''' </summary>
    <ThreadStatic>
    Private m_KeepAliveObjects6 As List(Of Object)

    Public ReadOnly Property KeepAliveObjects6 As List(Of Object)
        Get
            If m_KeepAliveObjects6 Is Nothing Then
                m_KeepAliveObjects6 = New List(Of Object)
            End If
            Return m_KeepAliveObjects6
        End Get
    End Property

#End Region

#Region "InvokeMethod method"

    ''' <summary>
    ''' Only instance methods are found. Nothing is returned when no method has this name, and a
    ''' Nothing obj throws.
    ''' </summary>
    Public Function InvokeMethod6(obj As Object, methodName As String, ParamArray arguments As Object()) As Object
        Dim method = obj.[GetType]().GetMethod(methodName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        If method Is Nothing Then
            Return Nothing
        End If
        Return method.Invoke(obj, arguments)
    End Function

#End Region

#Region "IsTypeOf6 methods"

    ''' <summary>
    ''' A VB6Variant is unwrapped before testing. Object matches any reference type except
    ''' String. An interface matches any implementing type, and any other type needs an exact
    ''' match, so subclasses don't count. A Nothing obj throws.
    ''' </summary>
    Public Function IsTypeOf6(obj As Object, type As Type) As Boolean
        Dim objtype = obj.[GetType]()
        ' check whether the variable is VB6Variant and, if so, inspect the stored value
        If objtype.Equals(GetType(VB6Variant)) Then
            Return IsTypeOf6(CType(obj, VB6Variant).Value, type)
        ElseIf type.Equals(GetType(Object)) Then
            Return Not objtype.Equals(GetType(String)) AndAlso Not objtype.IsValueType
        ElseIf type.IsInterface Then
            Return type.IsAssignableFrom(objtype)
        Else
            Return objtype.Equals(type)
        End If
    End Function

#End Region

#Region "GetDefaultMember6 methods"

    ''' <summary>
    ''' An empty VB6Variant is turned into the VB6 default for T. Numeric types get a boxed
    ''' Integer 0 rather than a value of type T. Date gets 30 December 1899, the OLE Automation
    ''' date zero. Any other T falls through to the normal default-member lookup.
    ''' </summary>
    Public Function GetDefaultMember6(Of T)(obj As Object, ParamArray args As Object()) As Object
        If obj IsNot Nothing AndAlso TypeOf obj Is VB6Variant Then
            If CType(obj, VB6Variant).IsEmpty Then
                Dim type = GetType(T)
                If type.Equals(GetType(String)) OrElse type.Equals(GetType(StringBuilder6)) Then
                    Return ""
                ElseIf type.Equals(GetType(Byte)) OrElse type.Equals(GetType(SByte)) OrElse
                    type.Equals(GetType(Short)) OrElse type.Equals(GetType(Int32)) OrElse type.Equals(GetType(Int64)) OrElse
                    type.Equals(GetType(UShort)) OrElse type.Equals(GetType(UInteger)) OrElse type.Equals(GetType(ULong)) OrElse
                    type.Equals(GetType(Single)) OrElse type.Equals(GetType(Double)) Then
                    Return 0
                ElseIf type.Equals(GetType(Decimal)) Then
                    Return CDec(0)
                ElseIf type.Equals(GetType(Char)) Then
                    Return ChrW(0)
                ElseIf type.Equals(GetType(Boolean)) Then
                    Return False
                ElseIf type.Equals(GetType(Date)) Then
                    Return EmptyDate6
                Else
                    Return GetDefaultMember6(obj, args)
                End If
            End If
        End If
        Return GetDefaultMember6(obj, args)
    End Function

    ''' <summary>
    ''' Retrieves the value stored in the default member of the passed object.
    ''' </summary>
    ''' <param name="obj">The object for which retrieve the default member's value.</param>
    ''' <param name="args">The arguments to pass for indexed default members.</param>
    Public Function GetDefaultMember6(obj As Object, ParamArray args As Object()) As Object
        ' nothing to do for primitive types or when the object is Missing Argument Type
        If Functions.IsPrimitiveType(obj) OrElse VB6VariantMethods.IsMissing6(obj) Then Return obj
        Dim mbr As MemberInfo

        ' most common checks
        If TypeOf obj Is VB6Variant Then
            Return GetDefaultMember6(CType(obj, VB6Variant).Value, args)
        ElseIf TypeOf obj Is IVB6FixedString Then
            Return CType(obj, IVB6FixedString).Value
        ElseIf obj.[GetType]().Name.StartsWith("VB6FixedString_") AndAlso obj.[GetType]().GetProperty("Value") IsNot Nothing Then
            Return obj.[GetType]().InvokeMember("Value", BindingFlags.GetProperty, Nothing, obj, Nothing)
        End If

        ' check whether the object is an Array
        If TypeOf obj Is Array Then
            ' With no indices, the whole array is returned as a copy. With indices, for
            ' example (1, 2, "x") on a rank-2 array, element (1, 2) is read and "x" is applied
            ' to its default member.
            If args Is Nothing OrElse args.Length = 0 Then
                Return CloneArray6(obj)
            Else
                Dim array = CType(obj, Array)
                Dim otherIndices As Object() = Nothing
                Return GetDefaultMember6(array.GetValue(GetIndicesArray(args, array.Rank, otherIndices)), otherIndices)
            End If
        ElseIf TypeOf obj Is IVB6Array Then
            If args Is Nothing OrElse args.Length = 0 Then
                Return CloneArray6(obj)
            Else
                Dim array = CType(obj, IVB6Array)
                Dim otherIndices As Object() = Nothing
                Return GetDefaultMember6(array.GetValue(GetIndicesArray(args, array.Rank, otherIndices)), otherIndices)
            End If
        ElseIf obj.[GetType]().IsEnum Then
            ' An enum's default value is its numeric value.
            Return CInt6(obj)
        End If

        Dim value As Object
        mbr = GetDefaultMemberInfo(obj)
        If mbr Is Nothing Then
            value = obj
        ElseIf TypeOf mbr Is FieldInfo Then
            value = CType(mbr, FieldInfo).GetValue(obj)
        ElseIf TypeOf mbr Is PropertyInfo Then
            Dim pi = CType(mbr, PropertyInfo)
            If args Is Nothing OrElse args.Length = 0 Then
                ' An indexed default property read without arguments cannot produce a value,
                ' so the object itself is returned.
                If pi.GetIndexParameters().Length > 0 Then
                    ' data not returned (missing arguments)
                    Return obj
                End If
            End If
            value = pi.GetValue(obj, args)
        ElseIf TypeOf mbr Is MethodInfo Then
            Dim mi = CType(mbr, MethodInfo)
            If args Is Nothing OrElse args.Length = 0 Then
                If mi.GetParameters().Length > 0 Then
                    ' data not returned (missing arguments)
                    Return obj
                End If
            End If
            value = mi.Invoke(obj, args)
        Else
            Return obj
        End If

        ' check whether the value is a Color class
        If TypeOf value Is Drawing.Color Then
            value = ToOleColor6(CType(value, Drawing.Color))
        ElseIf TypeOf value Is Array Then
            value = CloneArray6(value)
        End If

        Return value
    End Function

    Friend Function GetDefaultMemberIfObject(value As Object) As Object
        value = GetVB6VariantValue(value)
        ' Arrays are returned as they are. Only non-array objects are reduced to their default
        ' member.
        If value IsNot Nothing AndAlso IsObject6(value) AndAlso Not IsArray6(value) Then
            value = GetDefaultMember6(value)
        End If
        Return value
    End Function

    ''' <summary>
    ''' A ThreadStatic initializer runs only on the thread that initializes the module. Every
    ''' other thread starts with Nothing, which is why GetDefaultMemberInfo creates the
    ''' dictionary lazily.
    ''' </summary>
    <ThreadStatic>
    Private DefaultMemberInfos As New Dictionary(Of Type, MemberInfo)

    Friend Function GetDefaultMemberInfo(obj As Object) As MemberInfo
        If DefaultMemberInfos Is Nothing Then
            DefaultMemberInfos = New Dictionary(Of Type, MemberInfo)
        End If
        Dim type = obj.[GetType]()
        Dim info As MemberInfo = Nothing
        If Not DefaultMemberInfos.TryGetValue(type, info) Then
            info = GetDefaultMemberInfo(type)
            DefaultMemberInfos.Add(type, info)
        ElseIf type.FullName = "System.__ComObject" Then
            Throw New ArgumentException("Default member discovery for System.__ComObject objects isn't supported.")
        End If
        Return info
    End Function

    ''' <summary>
    ''' Retrieve the default member for the specified type. It's similar to VB6 default member
    ''' resolution, i.e. looks for the following, in order:
    ''' - a VB6ObjectAttribute custom attribute specifying a DefaultMember;
    ''' - the field/method/property marked as DefaultMemberAttribute
    ''' - the member marked with the DefaultPropertyAttribute.
    ''' </summary>
    ''' <param name="type"></param>
    Private Function GetDefaultMemberInfo(type As Type) As MemberInfo
        ' retrieve the VB6Object custom attribute defined on the type, and extract the DefaultMember value
        Dim attr = GetCustomAttribute(Of VB6ObjectAttribute)(type)
        If attr IsNot Nothing AndAlso Not String.IsNullOrEmpty(attr.DefaultMember) Then
            ' return the defined default member
            Return type.GetMember(attr.DefaultMember)(0)
        End If
        Dim members = type.GetDefaultMembers()
        If members IsNot Nothing AndAlso members.Length > 0 Then
            ' return the implied default member
            Return members(0)
        End If
        ' no default member; see whether the DefaultPropertyAttribute has been applied
        Dim defaultPropertyAttr = GetCustomAttribute(Of ComponentModel.DefaultPropertyAttribute)(type)
        If defaultPropertyAttr IsNot Nothing Then
            Return type.GetProperty(defaultPropertyAttr.Name)
        End If

        ' last attempt: scan all methods or properties decorated with DispIdAttribute = 0
        Dim dispIdAttr As Runtime.InteropServices.DispIdAttribute = Nothing
        Dim properties = type.GetProperties()
        ' A nonzero Length converts to True here. Properties are scanned before methods.
        ' DispId 0 is the COM DISPID_VALUE default member.
        If properties.Length Then
            For Each mbr As MemberInfo In properties
                If TryGetCustomAttribute(mbr, dispIdAttr) AndAlso dispIdAttr.Value = 0 Then Return mbr
            Next
        End If
        Dim methods = type.GetMethods()
        If methods.Count Then
            For Each mbr As MemberInfo In methods
                If TryGetCustomAttribute(mbr, dispIdAttr) AndAlso dispIdAttr.Value = 0 Then Return mbr
            Next
        End If

        ' give up
        Return Nothing
    End Function

    ''' <summary>
    ''' The first numargs arguments become integer array indices and the rest go to
    ''' otherIndices, to be applied to the element's own default member. With rank 2, args {1,
    ''' 2, 5} gives indices {1, 2} and otherIndices {5}. Args {4} gives indices {4, 0}, because
    ''' missing indices stay 0. CInt throws on a non-numeric index.
    ''' </summary>
    Private Function GetIndicesArray(args As Object(), numargs As Integer, ByRef otherIndices() As Object) As Integer()
        Dim indices(numargs - 1) As Integer
        If args.Length <= numargs Then
            otherIndices = New Object() {}
        Else
            otherIndices = New Object(args.Length - numargs - 1) {}
        End If
        For i = 0 To args.Length - 1
            If i < numargs Then
                indices(i) = CInt(args(i))
            Else
                otherIndices(i - numargs) = args(i)
            End If
        Next
        Return indices
    End Function

#End Region

#Region "GetParamArray6 method"

    ''' <summary>
    ''' Only trailing Nothing entries are trimmed, so {a, Nothing, b, Nothing} becomes {a,
    ''' Nothing, b}. If every entry is Nothing, the array is returned at its full length.
    ''' </summary>
    Public Function GetParamArray6(Of T As Class)(ParamArray args As T()) As T()
        Dim nothingTval As T = Nothing
        For i = args.Length - 1 To 0 Step -1
            If Not Object.Equals(args(i), nothingTval) Then
                ' ReDim Preserve allocates a new array, so an array passed in explicitly by
                ' the caller keeps its length.
                ReDim Preserve args(i)
                Exit For
            End If
        Next
        Return args
    End Function

#End Region

#Region "GetReturnLabel method"

    ''' <summary>
    ''' This emulates Return after GoSub. An empty stack raises VB6 error 3 instead of letting
    ''' Pop throw InvalidOperationException.
    ''' </summary>
    Public Function GetReturnLabel6(returnStack As Stack(Of Integer)) As Integer
        If returnStack.Count = 0 Then
            Err.Raise(3, Description:="Return without Gosub")
        End If
        Return returnStack.Pop()
    End Function

#End Region

#Region "SetDefaultMember6 methods"

    ''' <summary>
    ''' Sets a value into the default member of the passed object.
    ''' </summary>
    Public Sub SetDefaultMember6(obj As Object, index As Object, value As Object)
        SetDefaultMember6_Core(obj, New Object() {index}, value)
    End Sub

    Public Sub SetDefaultMember6(obj As Object, index As Object, index2 As Object, value As Object)
        SetDefaultMember6_Core(obj, New Object() {index, index2}, value)
    End Sub

    Public Sub SetDefaultMember6(obj As Object, index As Object, index2 As Object, index3 As Object, value As Object)
        SetDefaultMember6_Core(obj, New Object() {index, index2, index3}, value)
    End Sub

    ''' <summary>
    ''' The last argument is always the value and any before it are indices, so args must hold
    ''' at least one element. When obj is Nothing or an array and every argument has the same
    ''' runtime type as the first, obj is replaced by a copy of args instead of an element being
    ''' set. For example, args {1, 2, 3} makes obj a three-element array. The scan also stops,
    ''' still counting as a match, at the first non-last argument that is Nothing or
    ''' non-numeric.
    ''' </summary>
    Public Sub SetDefaultMember6(ByRef obj As Object, ParamArray args As Object())
        If obj Is Nothing OrElse IsArray(obj) Then
            If args.Length > 1 Then
                Dim isMultidimensional As Boolean = True
                For i = 0 To args.Length - 1
                    If (i < args.Length - 1) AndAlso (args(i) Is Nothing OrElse Not IsNumeric(args(i))) Then Exit For
                    If Not args(i).[GetType]().Equals(args(0).[GetType]()) Then
                        isMultidimensional = False
                        Exit For
                    End If
                Next
                If isMultidimensional Then
                    obj = VB6Support.CloneArray6(args, False)
                    Return
                End If
            End If
        End If
        If args.Length <> 1 Then
            Dim val As Object = args(args.Length - 1)
            ReDim Preserve args(args.Length - 2)
            SetDefaultMember6_Core(obj, args, val)
        Else
            SetDefaultMember6_Core(obj, Nothing, args(0))
        End If
    End Sub

    Private Sub SetDefaultMember6_Core(ByRef obj As Object, args As Object(), value As Object)
        ' The value is cloned first so that an assigned array becomes an independent copy, as
        ' with VB6 array assignment.
        value = CloneArray6(value)

        ' A primitive obj has no default member, so the caller's variable is replaced through
        ' ByRef.
        If Functions.IsPrimitiveType(obj) Then
            obj = value
            Return
        End If

        If args Is Nothing Then args = New Object() {}

        Dim val As Object
        Dim mbr As MemberInfo

        ' check whether the variable is VB6Variant and, if so, inspect the stored value
        If TypeOf obj Is VB6Variant Then
            Dim vari = CType(obj, VB6Variant)
            If Not Functions.IsPrimitiveType(vari.Value) Then
                ' Growing args by one slot and putting the value last matches the layout the
                ' ParamArray overload expects. For example, {1, 2} becomes {1, 2, value}.
                ReDim Preserve args(args.Length)
                args(args.Length - 1) = value
                val = vari.Value
                SetDefaultMember6(val, args)
            Else
                ' replace the value not the variant
                obj = CType(New VB6Variant(value), VB6Variant)
            End If
            ' all other checks are skipped because vari.Value holds the actual value and thus will be
            ' processed in the next SetDefaultMember6 call
        ElseIf TypeOf obj Is Array Then
            If args Is Nothing OrElse args.Length = 0 Then
                obj = value
                Return
            End If
            Dim array = CType(obj, Array)
            Dim otherIndices As Object() = Nothing
            Dim indices = GetIndicesArray(args, array.Rank, otherIndices)
            ' Indices beyond the array's rank are forwarded, together with the value, to the
            ' element's default member.
            If otherIndices.Length Then
                ' empty Redim the array and preserves
                ReDim Preserve otherIndices(otherIndices.Length)
                otherIndices(otherIndices.Length - 1) = value
                val = array.GetValue(indices)
                SetDefaultMember6(val, otherIndices)
            Else
                ' set the value in the array
                value = ConvertValue(value, array.[GetType]().GetElementType())
                val = array.GetValue(indices)
                ' An element that is Nothing or not an object is stored directly. An object
                ' element keeps its identity, and the value goes into its default member
                ' instead.
                If val Is Nothing OrElse Not IsObject6(val) Then
                    array.SetValue(value, indices)
                Else
                    val = array.GetValue(indices)
                    SetDefaultMember6(val, value)
                End If
            End If
            Return
        ElseIf TypeOf obj Is IVB6Array Then
            If args Is Nothing OrElse args.Length = 0 Then
                obj = value
                Return
            End If
            Dim array = CType(obj, IVB6Array)
            Dim otherIndices As Object() = Nothing
            Dim indices = GetIndicesArray(args, array.Rank, otherIndices)
            If otherIndices.Length Then
                ReDim Preserve otherIndices(otherIndices.Length)
                otherIndices(otherIndices.Length - 1) = value
                val = array.GetValue(indices)
                SetDefaultMember6(val, otherIndices)
            Else
                value = ConvertValue(value, array.[GetType]().GetElementType())
                If Not IsObject6(array.GetValue(indices)) Then
                    array.SetValue(value, indices)
                Else
                    val = array.GetValue(indices)
                    SetDefaultMember6(val, value)
                End If
            End If
            Return
        End If

        mbr = GetDefaultMemberInfo(obj)

        If mbr Is Nothing Then
            obj = value

        ElseIf TypeOf mbr Is PropertyInfo Then
            Dim pi = CType(mbr, PropertyInfo)
            ' The number of supplied indices must equal the property's index parameter count.
            ' An indexed property with a different count is rejected. For a non-indexed
            ' property, the indices are applied to the default member of the value it returns.
            Dim indexes = pi.GetIndexParameters().Length
            If indexes <> args.Length Then
                ' we have more arguments and the default member is a property
                If indexes Then
                    Throw New ArgumentException("Unsupported syntax")
                Else
                    val = pi.GetValue(obj, Nothing)
                    ReDim Preserve args(args.Length)
                    args(args.Length - 1) = value
                    SetDefaultMember6(val, args)
                End If
            Else
                ' For a read-only property, the value is assigned into the default member of
                ' the object the property returns.
                If Not pi.CanWrite Then
                    val = pi.GetValue(obj, args)
                    SetDefaultMember6(val, value)
                Else
                    value = ConvertValue(value, pi.PropertyType)
                    pi.SetValue(obj, value, args)
                End If
            End If
        ElseIf TypeOf mbr Is FieldInfo Then
            Dim fi = CType(mbr, FieldInfo)
            value = ConvertValue(value, fi.FieldType)
            fi.SetValue(obj, value)
        ElseIf TypeOf mbr Is MethodInfo Then
            ' can't set anything
            Throw New ArgumentException("Default member for type " & obj.[GetType]().FullName & " is a method and can't be assigned")
        Else
            obj = value
        End If
    End Sub

    ''' <summary>
    ''' Values that are not IConvertible are returned unchanged. Convert.ChangeType uses the
    ''' current culture and throws when the value can't be converted, for example a non-numeric
    ''' String to Integer.
    ''' </summary>
    Private Function ConvertValue(value As Object, type As Type) As Object
        If TypeOf value Is Date AndAlso type.Equals(GetType(Double)) Then
            ' perform a Date2Double conversion (assume the Regional Settings)
            value = DateToDouble6(value)

        ElseIf TypeOf value Is Double AndAlso type.Equals(GetType(Date)) Then
            ' perform a Double2Date conversion (assume the Regional Settings)
            value = DoubleToDate6(value)

        ElseIf TypeOf value Is String AndAlso type.Equals(GetType(Byte())) Then
            ' assign a VB6Stream to a Byte array
            value = StringToByteArray6(value)

        ElseIf TypeOf value Is Byte() AndAlso type.Equals(GetType(String)) Then
            ' assign a Byte array to a VB6Stream
            value = ByteArrayToString6(value)

        ElseIf TypeOf value Is IConvertible Then
            ' convert the value
            value = Convert.ChangeType(value, type)

        End If
        Return value
    End Function

#End Region

#Region "SetNothing6 methods"

    ''' <summary>
    ''' Dispose runs before the COM release. The release loop drops the RCW count to zero, so
    ''' any other managed reference to the same COM object can no longer be used. The caller's
    ''' variable is cleared through ByRef.
    ''' </summary>
    Public Sub SetNothing6(Of T)(ByRef obj As T)
        If Not (obj Is Nothing) Then
            Dim disp = TryCast(obj, IDisposable)
            If disp IsNot Nothing Then
                disp.Dispose()
            End If
            If Marshal.IsComObject(obj) Then
                While Marshal.ReleaseComObject(obj) > 0
                End While
            End If
            obj = Nothing
        End If
    End Sub

    Public Sub SetNothing6(ByRef obj1 As Object, ByRef obj2 As Object)
        SetNothing6(obj1)
        SetNothing6(obj2)
    End Sub

    Public Sub SetNothing6(ByRef obj1 As Object, ByRef obj2 As Object, ByRef obj3 As Object)
        SetNothing6(obj1)
        SetNothing6(obj2)
        SetNothing6(obj3)
    End Sub

    Public Sub SetNothing6(ByRef obj1 As Object, ByRef obj2 As Object, ByRef obj3 As Object, ByRef obj4 As Object)
        SetNothing6(obj1)
        SetNothing6(obj2)
        SetNothing6(obj3)
        SetNothing6(obj4)
    End Sub

    Public Sub SetNothing6(ByRef obj1 As Object, ByRef obj2 As Object, ByRef obj3 As Object, ByRef obj4 As Object, ByRef obj5 As Object)
        SetNothing6(obj1)
        SetNothing6(obj2)
        SetNothing6(obj3)
        SetNothing6(obj4)
        SetNothing6(obj5)
    End Sub

    ''' <summary>
    ''' Optional arguments left as Nothing are skipped by the generic overload.
    ''' </summary>
    Public Sub SetNothing6(ByRef obj1 As Object, ByRef obj2 As Object, ByRef obj3 As Object, ByRef obj4 As Object, ByRef obj5 As Object, ByRef obj6 As Object,
                            Optional ByRef obj7 As Object = Nothing, Optional ByRef obj8 As Object = Nothing, Optional ByRef obj9 As Object = Nothing, Optional ByRef obj10 As Object = Nothing,
                            Optional ByRef obj11 As Object = Nothing, Optional ByRef obj12 As Object = Nothing, Optional ByRef obj13 As Object = Nothing, Optional ByRef obj14 As Object = Nothing,
                            Optional ByRef obj15 As Object = Nothing, Optional ByRef obj16 As Object = Nothing, Optional ByRef obj17 As Object = Nothing, Optional ByRef obj18 As Object = Nothing,
                            Optional ByRef obj19 As Object = Nothing, Optional ByRef obj20 As Object = Nothing)
        SetNothing6(obj1)
        SetNothing6(obj2)
        SetNothing6(obj3)
        SetNothing6(obj4)
        SetNothing6(obj5)
        SetNothing6(obj6)
        SetNothing6(obj7)
        SetNothing6(obj8)
        SetNothing6(obj9)
        SetNothing6(obj10)
        SetNothing6(obj11)
        SetNothing6(obj12)
        SetNothing6(obj13)
        SetNothing6(obj14)
        SetNothing6(obj15)
        SetNothing6(obj16)
        SetNothing6(obj17)
        SetNothing6(obj18)
        SetNothing6(obj19)
        SetNothing6(obj20)
    End Sub
#End Region

#Region "SetParamArray6 method"

    ''' <summary>
    ''' Elements are copied into the matching ByRef arguments in order. Elements past index 19
    ''' are ignored, and arguments beyond args' length keep their values. For example, args {a,
    ''' b} sets only arg0 and arg1.
    ''' </summary>
    Public Sub SetParamArray6(Of T)(args As T(), Optional ByRef arg0 As T = Nothing, Optional ByRef arg1 As T = Nothing, Optional ByRef arg2 As T = Nothing, Optional ByRef arg3 As T = Nothing,
                                    Optional ByRef arg4 As T = Nothing, Optional ByRef arg5 As T = Nothing, Optional ByRef arg6 As T = Nothing, Optional ByRef arg7 As T = Nothing,
                                    Optional ByRef arg8 As T = Nothing, Optional ByRef arg9 As T = Nothing, Optional ByRef arg10 As T = Nothing, Optional ByRef arg11 As T = Nothing,
                                    Optional ByRef arg12 As T = Nothing, Optional ByRef arg13 As T = Nothing, Optional ByRef arg14 As T = Nothing, Optional ByRef arg15 As T = Nothing,
                                    Optional ByRef arg16 As T = Nothing, Optional ByRef arg17 As T = Nothing, Optional ByRef arg18 As T = Nothing, Optional ByRef arg19 As T = Nothing)
        ' An empty args gives n = -1, so no argument is touched.
        Dim n = args.Length - 1
        For i = 0 To n
            Select Case i
                Case 0
                    arg0 = args(i)
                Case 1
                    arg1 = args(i)
                Case 2
                    arg2 = args(i)
                Case 3
                    arg3 = args(i)
                Case 4
                    arg4 = args(i)
                Case 5
                    arg5 = args(i)
                Case 6
                    arg6 = args(i)
                Case 7
                    arg7 = args(i)
                Case 8
                    arg8 = args(i)
                Case 9
                    arg9 = args(i)
                Case 10
                    arg10 = args(i)
                Case 11
                    arg11 = args(i)
                Case 12
                    arg12 = args(i)
                Case 13
                    arg13 = args(i)
                Case 14
                    arg14 = args(i)
                Case 15
                    arg15 = args(i)
                Case 16
                    arg16 = args(i)
                Case 17
                    arg17 = args(i)
                Case 18
                    arg18 = args(i)
                Case 19
                    arg19 = args(i)
            End Select
        Next
    End Sub
#End Region

End Module
