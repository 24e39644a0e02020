' Keeps the registry that links VB6-style type names and ProgIDs to .NET types, and the map from
' event handler delegate types to their dispatchers, and raises VB6-style events on components
' through reflection. The shared constructor creates both maps and then parses this library and
' the client assembly. ParseAssembly walks each assembly's types through ProcessType, which fills
' VB6ObjectAttributes, TypesWithProgID and EventDispatchers. DispatchEvent finds an event's
' backing delegate field and hands it to a registered dispatcher or to DynamicInvoke. The rest are
' helpers for VB6 runtime behaviour: OLE color conversion, Print formatting, printer lookup and
' folder listing.
Imports System.IO
Imports System.Reflection
Imports DorteTia.VB6Library.Events
Imports DorteTia.VB6Library.Enums.Conditions
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Public Class VB6Utils

    ''' <summary>
    ''' This is the same dictionary object that Functions owns, so the Add and Remove calls made
    ''' through this property in ProcessType change the map that Functions.FindVB6ObjectAttribute
    ''' searches.
    ''' </summary>
    Public Shared ReadOnly Property VB6ObjectAttributes As Dictionary(Of Type, VB6ObjectAttribute)
        Get
            Return Functions.VB6ObjectAttributes
        End Get
    End Property


#Region "Public constants"

    Public Const VB6ProjectClassName As String = "VB6Project"

#End Region

    ''' <summary>
    ''' Evaluated once, when the type is first initialized, so it does not follow later changes to
    ''' LicenseManager.UsageMode.
    ''' </summary>
    Public Shared IsDesignMode As Boolean = LicenseManager.UsageMode = LicenseUsageMode.Designtime

    ''' <summary>
    ''' Both dictionaries must exist before any ParseAssembly call, because ProcessType writes into
    ''' them. This library is parsed without its references; the client assembly is parsed
    ''' afterwards, with references only if VB6Config.ParseAssembliesAtStartup is set.
    ''' </summary>
    Shared Sub New()
        TypesWithProgID = New StringDictionary(Of Type)
        EventDispatchers = New Dictionary(Of Type, VB6EventDispatcherBase)

        ParseAssembly(GetType(VB6Utils).Assembly, False)

        ParseClientAssembly()
    End Sub

    ''' <summary>
    ''' Any object that is not a Control, including Nothing, counts as not disposed.
    ''' </summary>
    Friend Shared Function ControlIsDisposed(ctrl As Object) As Boolean
        Dim component = TryCast(ctrl, Control)
        If component IsNot Nothing AndAlso component.IsDisposed Then
            Return True
        End If
        Return False
    End Function


#Region "Types with unique ProgId attribute"

    ''' <summary>
    ''' Keys are always lowercased before being added or looked up here, and an existing key is
    ''' never overwritten, so the first type registered under a name keeps it.
    ''' </summary>
    Public Shared ReadOnly TypesWithProgID As StringDictionary(Of Type)

    ''' <summary>
    ''' Types that are neither public nor nested public are skipped together with their nested
    ''' types. When another type already claims the same VB6 TypeName, the higher Priority wins: for
    ''' example, existing 1 and new 1 leaves the old entry in place, while existing 1 and new 2
    ''' removes the old type and its name keys so the new type can be added below.
    ''' </summary>
    Private Shared Sub ProcessType(ty As Type)
        If ty.IsPublic OrElse ty.IsNestedPublic Then
            Dim objAttr As VB6ObjectAttribute = Functions.GetCustomAttribute(Of VB6ObjectAttribute)(ty)
            If objAttr IsNot Nothing Then
                Dim existingType As Type = Nothing
                Dim existingAttr As VB6ObjectAttribute = Functions.FindVB6ObjectAttribute(objAttr.TypeName, existingType, False)
                If existingAttr IsNot Nothing Then
                    If objAttr.Priority <= existingAttr.Priority Then
                        objAttr = Nothing
                    Else
                        VB6ObjectAttributes.Remove(existingType)
                        Dim typeName As String = objAttr.TypeName.ToLower
                        ' Names containing "*" and names whose first dotted part is matched by
                        ' IsAnyOf against VB, VBRUN or VBA are never keyed in TypesWithProgID,
                        ' mirroring the rule used when adding at the block below.
                        If Not String.IsNullOrEmpty(typeName) AndAlso ty.IsClass AndAlso typeName.IndexOf("*"c) < 0 Then
                            Dim libName As String = typeName.Split("."c)(0)
                            If Not Functions.IsAnyOf(libName, New String() {"VB", "VBRUN", "VBA"}) Then
                                If TypesWithProgID.ContainsKey(typeName) Then
                                    TypesWithProgID.Remove(typeName)
                                End If
                                ' The loser's AlternateName is removed as well, so no key keeps
                                ' pointing at the type that was just dropped.
                                typeName = existingAttr.AlternateName.ToLower
                                If TypesWithProgID.ContainsKey(typeName) Then
                                    TypesWithProgID.Remove(typeName)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' A type is registered only once; its lowercased TypeName and, if not empty, its
            ' AlternateName become ProgID keys unless another type already holds them.
            If objAttr IsNot Nothing AndAlso Not VB6ObjectAttributes.ContainsKey(ty) Then
                VB6ObjectAttributes.Add(ty, objAttr)
                Dim progId As String = objAttr.TypeName.ToLower
                If Not String.IsNullOrEmpty(progId) AndAlso ty.IsClass AndAlso progId.IndexOf("*"c) < 0 Then
                    Dim libName As String = progId.Split("."c)(0)
                    If Not Functions.IsAnyOf(libName, New String() {"VB", "VBRUN", "VBA"}) Then
                        If Not TypesWithProgID.ContainsKey(progId) Then
                            TypesWithProgID.Add(progId, ty)
                        End If
                        progId = objAttr.AlternateName.ToLower
                        If Not String.IsNullOrEmpty(progId) AndAlso Not TypesWithProgID.ContainsKey(progId) Then
                            TypesWithProgID.Add(progId, ty)
                        End If
                    End If
                End If
            End If

            ' A standard ProgIdAttribute is registered regardless of VB6ObjectAttribute, and
            ' regardless of the "*" and library-prefix rules above.
            Dim progIdAttr As ProgIdAttribute = Functions.GetCustomAttribute(Of ProgIdAttribute)(ty)
            If progIdAttr IsNot Nothing Then
                Dim progIdValue As String = progIdAttr.Value.ToLower
                If Not TypesWithProgID.ContainsKey(progIdValue) Then
                    TypesWithProgID.Add(progIdValue, ty)
                End If
            End If

            ' A dispatcher serves the handler delegate named after it: VB6IntegerEventDispatcher
            ' serves VB6IntegerEventHandler.
            If ty.IsSubclassOf(GetType(VB6EventDispatcherBase)) AndAlso Not ty.IsAbstract Then
                ' The replace acts on the whole FullName, namespace included, and the handler type
                ' is looked up only in the dispatcher's own assembly. The instance comes from the
                ' parameterless constructor, and a later dispatcher for the same handler type
                ' replaces an earlier one.
                Dim handlerType As Type = ty.Assembly.GetType(ty.FullName.Replace("EventDispatcher", "EventHandler"))
                If handlerType IsNot Nothing Then EventDispatchers(handlerType) = CType(Activator.CreateInstance(ty), VB6EventDispatcherBase)
            End If

            ' Nested types go through the same checks, so one that is not nested public is
            ' ignored.
            For Each nestedType In ty.GetNestedTypes
                ProcessType(nestedType)
            Next
        End If
    End Sub

#End Region

#Region "Event raising"

    ''' <summary>
    ''' Used as a set; an assembly is marked before it is parsed, so cycles among referenced
    ''' assemblies end instead of recursing.
    ''' </summary>
    Private Shared parsedAssemblies As New Dictionary(Of Assembly, Boolean)

    Private Shared Sub ParseAssemblyTypes(asm As Assembly)
        If asm Is Nothing Then
            Exit Sub
        End If

        ' Functions.GetAssemblyTypes receives True only when this is the client assembly.
        For Each ty As Type In Functions.GetAssemblyTypes(asm, asm Is VB6SpecialMethods.ClientAssembly)
            ProcessType(ty)
        Next
    End Sub

    Friend Shared Sub ParseClientAssembly()
        If VB6SpecialMethods.ClientAssembly IsNot Nothing Then
            ParseAssembly(VB6SpecialMethods.ClientAssembly, VB6Config.ParseAssembliesAtStartup)
        End If
    End Sub

    ''' <summary>
    ''' A relative file name is resolved against the client's directory before loading.
    ''' </summary>
    Public Shared Sub ParseAssembly(ByVal fileName As String)
        If Not Path.IsPathRooted(fileName) Then
            fileName = Path.Combine(VB6SpecialMethods.ClientInfo_DirectoryPath, fileName)
        End If

        ParseAssembly(Assembly.LoadFile(fileName))
    End Sub

    Public Shared Sub ParseAssembly(ByVal asm As Assembly)
        ParseAssembly(asm, False)
    End Sub

    ''' <summary>
    ''' Types are processed only for assemblies carrying VB6SupportLibraryAttribute with
    ''' DesignTimeOnly off. Referenced assemblies and every DLL in the same folder are parsed with
    ''' includeReferencedAssemblies False, so the search goes one level deep.
    ''' ExternalObjectsHelpers.SetDefaultObjectTypes runs once for each newly seen assembly, even
    ''' when its types were not processed.
    ''' </summary>
    Friend Shared Sub ParseAssembly(ByVal asm As Assembly, ByVal includeReferencedAssemblies As Boolean)
        If asm IsNot Nothing AndAlso Not parsedAssemblies.ContainsKey(asm) Then
            parsedAssemblies.Add(asm, False)

            Dim attr As VB6SupportLibraryAttribute = Functions.GetCustomAttribute(Of VB6SupportLibraryAttribute)(asm)
            If attr IsNot Nothing AndAlso Not attr.DesignTimeOnly Then
                ParseAssemblyTypes(asm)
            End If

            If includeReferencedAssemblies Then
                For Each asmName In asm.GetReferencedAssemblies
                    ParseAssembly(AssemblyLoader.Load(asmName, False), False)
                Next
                For Each fileName In Functions.GetDllList(Path.GetDirectoryName(AssemblyLoader.GetLocation(asm)), SearchOption.TopDirectoryOnly, Nothing)
                    ParseAssembly(AssemblyLoader.LoadFile(fileName, False, False), False)
                Next
            End If

            ExternalObjectsHelpers.SetDefaultObjectTypes()
        End If
    End Sub

    ''' <summary>
    ''' An empty or relative folder is combined with the client directory. Load failures are handled
    ''' per file: a ReflectionTypeLoadException is traced with each loader message, any other
    ''' exception is dropped, and the loop goes on with the next DLL.
    ''' </summary>
    Public Shared Sub ParseAssembliesInFolder(folderPath As String, Optional recurse As Boolean = False, Optional searchPattern As String = Nothing)
        If String.IsNullOrEmpty(folderPath) OrElse Not Path.IsPathRooted(folderPath) Then
            ' Use App directory if no path info was specified
            folderPath = Path.Combine(VB6SpecialMethods.ClientInfo_DirectoryPath, If(folderPath, ""))
        End If

        Dim folderSearchOption = Functions.IIF(recurse, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
        For Each fileName In Functions.GetDllList(folderPath, folderSearchOption, searchPattern)
            Try
                ParseAssembly(AssemblyLoader.LoadFile(fileName, True, False))
            Catch ex As ReflectionTypeLoadException
                DebugHelpers.Trace("Unable to load assembly {0}", fileName)
                For Each loaderEx In ex.LoaderExceptions
                    DebugHelpers.Trace("   {0}", loaderEx.Message)
                Next
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private Shared FiringPendingEvent As Boolean


#Region "Default event dispatcher"

    ''' <summary>
    ''' Checks run in this order: disposed control, the one-shot IgnoreThisEvent, the timed
    ''' IgnoreEvent pause, the one-shot EventSourceType override, then the field lookup. The
    ''' before-notifier can cancel the event; the after-notifier runs only when a field was found.
    ''' </summary>
    Public Shared Sub DispatchEvent(ctrl As IVB6Component, eventName As String, ParamArray args() As Object)
        If ControlIsDisposed(ctrl) Then
            Exit Sub
        End If

        If Not String.IsNullOrEmpty(IgnoreThisEvent) Then
            ' IgnoreThisEvent matches any control and is cleared on the first match, so it
            ' suppresses exactly one event.
            If eventName = IgnoreThisEvent Then
                IgnoreThisEvent = ""
                Exit Sub
            End If
        End If

        ' The pause applies only to the same object reference and an equal event name before
        ' IgnoreEventTime, and it is cleared once used.
        If IgnoreEventControl IsNot Nothing AndAlso IgnoreEventControl Is ctrl AndAlso Not String.IsNullOrEmpty(IgnoreEventName) AndAlso Functions.EqualStrings(IgnoreEventName, eventName) AndAlso Now < IgnoreEventTime Then
            IgnoreEventControl = Nothing
            IgnoreEventName = ""
            Exit Sub
        End If

        Dim srcType = ctrl.GetType
        Dim arrInd = ctrl.Index

        ' A matching EventSourceType makes the lookup use that type with index -1; either way the
        ' override is cleared, so it affects only this call.
        If EventSourceType IsNot Nothing Then
            If EventSourceType.IsAssignableFrom(srcType) Then
                srcType = EventSourceType
                arrInd = -1
            Else
                If VB6SpecialMethods.ConditionalBreak(BreakOnErrors) Then Debugger.Break()
            End If

            EventSourceType = Nothing
        End If

        ' For a VB Event named X, the compiler-generated backing delegate field is XEvent; the
        ' plain name covers events held directly in delegate fields.
        Dim eventFieldName As String = eventName & "Event"
        Dim fieldFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim field = srcType.GetField(eventFieldName, fieldFlags)
        If field Is Nothing Then
            ' No Event instance if VB6 class has only internal events (?)
            ' Assuming they are converted to delegate fields
            field = srcType.GetField(eventName, fieldFlags)
        End If

        ' When the notifier returns True, the event is cancelled and NotifyAfterEvent is not
        ' called.
        If VB6EventNotifier.NotifyBeforeEvent(ctrl, eventName, args) Then
            Return
        End If


        ' Get inherited events
        If field Is Nothing Then
            ' GetField with NonPublic does not return private fields declared on base classes, so
            ' up to two base levels are searched by hand, as far as there are any.
            srcType = srcType.BaseType
            field = srcType.GetField(eventFieldName, fieldFlags)
            If field Is Nothing Then
                field = srcType.GetField(eventName, fieldFlags)
            End If
            If field Is Nothing AndAlso srcType.BaseType IsNot Nothing Then
                srcType = srcType.BaseType
                field = srcType.GetField(eventFieldName, fieldFlags)
                If field Is Nothing Then
                    field = srcType.GetField(eventName, fieldFlags)
                End If
            End If
        End If

        ' Both branches read the delegate from the field on ctrl and pass it to DispatchEventCore;
        ' an unset field holds Nothing, which DispatchEventCore ignores.
        If field IsNot Nothing Then
            If arrInd >= 0 Then
                Dim invokeTarget = ctrl.Parent
                Dim eventHandler = TryCast(field.GetValue(ctrl), [Delegate])
                DispatchEventCore(eventHandler, args)
            Else
                Dim eventHandler = TryCast(field.GetValue(ctrl), [Delegate])
                DispatchEventCore(eventHandler, args)
            End If
            VB6EventNotifier.NotifyAfterEvent(ctrl, eventName, args)
            Return
        End If

        ' Reached only when no backing field was found on the type or the two searched base
        ' levels.
        If VB6SpecialMethods.ConditionalBreak(BreakOnErrors) Then Debugger.Break()
    End Sub

    ''' <summary>
    ''' Reads the delegate stored in field on ctrl and raises it only if one is set; a missing field
    ''' only triggers the conditional debugger break.
    ''' </summary>
    Private Shared Sub DispatchEventCore(ctrl As Object, field As FieldInfo, args() As Object)
        If field IsNot Nothing Then
            Dim eventHandler = TryCast(field.GetValue(ctrl), [Delegate])
            If eventHandler IsNot Nothing Then
                DispatchEventCore(eventHandler, args)
            End If
        Else
            If VB6SpecialMethods.ConditionalBreak(BreakOnErrors) Then Debugger.Break()
        End If
    End Sub

    ''' <summary>
    ''' Nothing is raised for an empty handler or while the application is exiting. A dispatcher
    ''' registered for the delegate's type is used first; DynamicInvoke is only the fallback.
    ''' </summary>
    Private Shared Sub DispatchEventCore(eventHandler As [Delegate], args() As Object)
        If eventHandler Is Nothing Then
            Exit Sub
        End If

        If VB6Methods.ApplicationIsExiting Then Exit Sub

        Dim dispatcher = CreateEventDispatcher(eventHandler.GetType)
        If dispatcher Is Nothing Then
            If VB6SpecialMethods.ConditionalBreak(DebugEventDispatchers) Then Debugger.Break()
            Try
                eventHandler.DynamicInvoke(args)
            Catch ex As TargetInvocationException
                ' Unwrap exceptions raised in inner event handler(so they can be caught in place by client code)
                Throw ex.InnerException
            End Try
        Else
            ' The dispatcher always receives -1 as the index argument from this path.
            dispatcher.Dispatch(eventHandler, -1, args)
        End If
    End Sub

    ''' <summary>
    ''' Only looks up EventDispatchers and never creates one; an unregistered handler type gives
    ''' Nothing, which sends DispatchEventCore to DynamicInvoke.
    ''' </summary>
    Protected Shared Function CreateEventDispatcher(handlerType As Type) As VB6EventDispatcherBase
        Dim result As VB6EventDispatcherBase = Nothing
        If EventDispatchers.TryGetValue(handlerType, result) = False Then
            If VB6SpecialMethods.ConditionalBreak(DebugEventDispatchers) Then Debugger.Break()
            Return Nothing
        End If
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Keyed by handler delegate type and filled by ProcessType as dispatcher classes are found.
    ''' </summary>
    Friend Shared EventDispatchers As Dictionary(Of Type, VB6EventDispatcherBase)

    Friend Shared EventBits As Integer = -1 - 126

#End Region

#Region "ToOleColor"

    ''' <summary>
    ''' System colors map to the OLE_COLOR form with the high bit set and the system color index in
    ''' the low byte; for example SystemColors.Window gives &amp;H80000005. Color equality also
    ''' compares the known-color identity, so a plain ARGB color equal to a system color's current
    ''' value falls to ColorTranslator.ToOle.
    ''' </summary>
    Public Shared Function ToOleColor(value As Drawing.Color) As Integer
        Select Case value
            Case Drawing.SystemColors.ScrollBar : Return &H80000000
            Case Drawing.SystemColors.Desktop : Return &H80000001
            Case Drawing.SystemColors.ActiveCaption : Return &H80000002
            Case Drawing.SystemColors.InactiveCaption : Return &H80000003
            Case Drawing.SystemColors.Menu : Return &H80000004
            Case Drawing.SystemColors.Window : Return &H80000005
            Case Drawing.SystemColors.WindowFrame : Return &H80000006
            Case Drawing.SystemColors.MenuText : Return &H80000007
            Case Drawing.SystemColors.WindowText : Return &H80000008
            Case Drawing.SystemColors.ActiveCaptionText : Return &H80000009
            Case Drawing.SystemColors.ActiveBorder : Return &H8000000A
            Case Drawing.SystemColors.InactiveBorder : Return &H8000000B
            Case Drawing.SystemColors.AppWorkspace : Return &H8000000C
            Case Drawing.SystemColors.Highlight : Return &H8000000D
            Case Drawing.SystemColors.HighlightText : Return &H8000000E
            Case Drawing.SystemColors.Control : Return &H8000000F
            Case Drawing.SystemColors.ControlDark : Return &H80000010
            Case Drawing.SystemColors.GrayText : Return &H80000011
            Case Drawing.SystemColors.ControlText : Return &H80000012
            Case Drawing.SystemColors.InactiveCaptionText : Return &H80000013
            Case Drawing.SystemColors.ControlLightLight : Return &H80000014
            Case Drawing.SystemColors.ControlDarkDark : Return &H80000015
            Case Drawing.SystemColors.ControlLight : Return &H80000016
            Case Drawing.SystemColors.InfoText : Return &H80000017
            Case Drawing.SystemColors.Info : Return &H80000018
            Case Else : Return Drawing.ColorTranslator.ToOle(value)
        End Select
    End Function

#End Region

#Region "FromOleColor"

    ''' <summary>
    ''' The inverse of ToOleColor for the system color indices 0 to &amp;H18, so converting a value
    ''' there and back returns the same SystemColors entry.
    ''' </summary>
    Public Shared Function FromOleColor(value As Integer) As Drawing.Color
        Select Case value
            Case &H80000000 : Return Drawing.SystemColors.ScrollBar
            Case &H80000001 : Return Drawing.SystemColors.Desktop
            Case &H80000002 : Return Drawing.SystemColors.ActiveCaption
            Case &H80000003 : Return Drawing.SystemColors.InactiveCaption
            Case &H80000004 : Return Drawing.SystemColors.Menu
            Case &H80000005 : Return Drawing.SystemColors.Window
            Case &H80000006 : Return Drawing.SystemColors.WindowFrame
            Case &H80000007 : Return Drawing.SystemColors.MenuText
            Case &H80000008 : Return Drawing.SystemColors.WindowText
            Case &H80000009 : Return Drawing.SystemColors.ActiveCaptionText
            Case &H8000000A : Return Drawing.SystemColors.ActiveBorder
            Case &H8000000B : Return Drawing.SystemColors.InactiveBorder
            Case &H8000000C : Return Drawing.SystemColors.AppWorkspace
            Case &H8000000D : Return Drawing.SystemColors.Highlight
            Case &H8000000E : Return Drawing.SystemColors.HighlightText
            Case &H8000000F : Return Drawing.SystemColors.Control
            Case &H80000010 : Return Drawing.SystemColors.ControlDark
            Case &H80000011 : Return Drawing.SystemColors.GrayText
            Case &H80000012 : Return Drawing.SystemColors.ControlText
            Case &H80000013 : Return Drawing.SystemColors.InactiveCaptionText
            Case &H80000014 : Return Drawing.SystemColors.ControlLightLight
            Case &H80000015 : Return Drawing.SystemColors.ControlDarkDark
            Case &H80000016 : Return Drawing.SystemColors.ControlLight
            Case &H80000017 : Return Drawing.SystemColors.InfoText
            Case &H80000018 : Return Drawing.SystemColors.Info
            Case Else
                If (value And &HF0000000) = &H8000000 Then
                    Return ColorTranslator.FromWin32(value)
                Else
                    Return ColorTranslator.FromOle(value)
                End If
        End Select
    End Function

#End Region

#Region "Default printer"

    ''' <summary>
    ''' A new PrinterSettings is bound to the default printer; any exception, for example when no
    ''' printer is installed, gives an empty string.
    ''' </summary>
    Public Shared Function GetDefaultPrinterName() As String
        Try
            Dim pd As New PrinterSettings
            Return pd.PrinterName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Both names are trimmed and then compared with Functions.EqualStrings; printerName must not
    ''' be Nothing because Trim is called on it.
    ''' </summary>
    Public Shared Function IsDefaultPrinterName(printerName As String) As Boolean
        Return Functions.EqualStrings(printerName.Trim, GetDefaultPrinterName.Trim)
    End Function

#End Region


#Region "Get default object property"

    ''' <summary>
    ''' Returns Nothing when the default member is missing or is not a property.
    ''' </summary>
    Public Shared Function GetDefaultPropertyInfo(ctrl As Object) As PropertyInfo
        Dim pInfo = TryCast(VB6SpecialMethods.GetDefaultMemberInfo(ctrl), PropertyInfo)
        Return pInfo
    End Function

#End Region

#Region "Environment/Global objects"

    ''' <summary>
    ''' StackTrace(2) skips this method and its caller, and the first remaining frame from another
    ''' assembly is taken as the client. Nothing is returned when every frame belongs to this
    ''' library.
    ''' </summary>
    Friend Shared Function GetClientAssembly() As Assembly
        Dim st As New StackTrace(2)
        For index = 0 To st.FrameCount - 1
            Dim ty = st.GetFrame(index).GetMethod.DeclaringType
            Dim asm = ty.Assembly

            If Not asm.Equals(Assembly.GetExecutingAssembly) Then
                Return asm
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the shared Printer6 property from the first type named VisualBasic6_Support or
    ''' VB6Project; errors on a type are swallowed and the search goes on. GetClientAssembly must
    ''' find a client, since GetTypes is called on its result.
    ''' </summary>
    Friend Shared Function GetClientPrinter() As Object
        Dim asmTypes = GetClientAssembly.GetTypes
        For Each cty In asmTypes
            Try
                If cty.Name = "VisualBasic6_Support" OrElse cty.Name = VB6ProjectClassName Then
                    Return cty.InvokeMember("Printer6", BindingFlags.GetProperty, Nothing, Nothing, Nothing)
                End If
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function

#End Region


#Region "Set DoubleClick time and area"

    Public Shared DoubleClickMilliseconds As Integer
    Public Shared DoubleClickArea As Drawing.Size

#End Region

#Region "Pause Events with IgnoreEvent"

    ''' <summary>
    ''' Read by DispatchEvent to pause a single event on one object until IgnoreEventTime.
    ''' </summary>
    Private Shared IgnoreEventControl As Object
    Private Shared IgnoreEventName As String
    Private Shared IgnoreEventTime As Date

#End Region

#Region "Ignore Current Event"

    ''' <summary>
    ''' One-shot override of the type DispatchEvent searches for the event field, used when ctrl is
    ''' assignable to it.
    ''' </summary>
    Friend Shared EventSourceType As Type

    ''' <summary>
    ''' One-shot event name, compared with = rather than EqualStrings, that DispatchEvent swallows
    ''' once for any control.
    ''' </summary>
    Friend Shared IgnoreThisEvent As String = ""

#End Region

#Region "Prepare Printer.Print values"

    ''' <summary>
    ''' tabColumn is reset to 0 on every call and set only for a TAB argument, whose printed text is
    ''' empty. SPC(n) gives n spaces, and everything else goes through GetDisplayString; a Nothing
    ''' argument is treated as an empty string.
    ''' </summary>
    Public Shared Function PrepareValueForPrint(ByRef tabColumn As Integer, arg As Object) As String
        Dim outValue As String

        If arg Is Nothing Then arg = ""
        tabColumn = Nothing

        Select Case True
            Case Else
                outValue = arg.ToString
        End Select

        Dim argTy = arg.GetType()

        Select Case True
            Case argTy.Equals(GetType(TabInfo))
                Dim nTabInfo = DirectCast(arg, Global.Microsoft.VisualBasic.TabInfo)
                tabColumn = nTabInfo.Column
                outValue = ""
            Case argTy.Equals(GetType(SpcInfo))
                Dim pcInfo = DirectCast(arg, Global.Microsoft.VisualBasic.SpcInfo)
                outValue = New String(" "c, pcInfo.Count)
            Case Else
                outValue = GetDisplayString(arg)
        End Select

        Return outValue
    End Function

#End Region

#Region "GetDisplayString"

    Public Shared Function GetDisplayString(value As Object) As String
        ' Default members are resolved first; Nothing raises error 91 and a top-level array raises
        ' a type mismatch.
        value = VB6SpecialMethods.GetDefaultMember6(value)

        If value Is Nothing Then
            Err.Raise(91)
            ' Do not check nested arrays:
            ' PSet has arrays of Variants disguised as objects
        ElseIf value.GetType.IsArray Then
            VB6Errors.TypeMismatch(Nothing)
        End If

        Dim argTy = value.GetType
        Dim outValue As String = value.ToString

        ' Numbers follow VB6 Print spacing: a leading space stands in for the sign, and one space
        ' trails. For example Integer 5 prints " 5 " and -5 prints "-5 ". Empty prints nothing,
        ' Null and DBNull print "Null", and Missing prints "Error 448".
        Select Case True
            Case VB6VariantMethods.IsEmpty6(value)
                outValue = ""
            Case VB6VariantMethods.IsNull6(value), System.DBNull.Value.Equals(value)
                outValue = "Null"
            Case VB6VariantMethods.IsMissing6(value)
                outValue = "Error 448"
            Case TypeOf value Is SpcInfo
                Dim spcInfo = DirectCast(value, SpcInfo)
                ' The count is clamped at 0 and scaled by 1.5, and CInt rounds half to even: Count
                ' 3 gives 4.5, so 4 spaces.
                outValue = New String(" "c, CInt(Math.Max(spcInfo.Count, 0) * 1.5F))
            Case argTy.Equals(GetType(Byte)), argTy.Equals(GetType(Short)), argTy.Equals(GetType(Integer)),
                    argTy.Equals(GetType(Double)), argTy.Equals(GetType(Single))
                If Not outValue.StartsWith("-") Then
                    outValue = " " + outValue
                End If
                outValue &= " "
            ' Trailing zeros are trimmed only from fractional values: 2.50 prints " 2.5 ", while
            ' 3.00 keeps " 3.00 " because it is whole.
            Case argTy.Equals(GetType(Decimal))
                Dim decValue = CDec(value)
                If decValue <> Int(decValue) Then
                    outValue = outValue.TrimEnd("0"c)
                End If
                If Not outValue.StartsWith("-") Then
                    outValue = " " + outValue
                End If
                outValue &= " "
                Return outValue
            ' Enums print their numeric value, so an enum member with value 2 prints " 2 ".
            Case argTy.IsEnum
                outValue = CLng(value).ToString & " "
                If Not outValue.StartsWith("-") Then
                    outValue = " " + outValue
                    Return outValue
                Else : Return outValue
                End If
            ' The text is parsed back with CDate6. A value equal to EmptyDate6 prints only its
            ' time, a midnight time prints only the short date, and any other value keeps its
            ' ToString form; a space is then appended.
            Case argTy.Equals(GetType(Date))

                Dim dateValue = VB6Methods.CDate6(outValue)
                If dateValue = EmptyDate6 Then
                    outValue = dateValue.ToLongTimeString()
                ElseIf dateValue.TimeOfDay.TotalMilliseconds() = 0 Then
                    outValue = dateValue.ToShortDateString()
                End If
                outValue &= " "
                Return outValue
            ' Colors print as their OLE integer, with no padding added.
            Case argTy.Equals(GetType(Drawing.Color))
                Dim _color As Drawing.Color = DirectCast(value, Drawing.Color)
                outValue = VB6Support.ToOleColor6(_color).ToString
                Return outValue
            Case Else
                Return outValue
        End Select

        Return outValue
    End Function

#End Region


    ''' <summary>
    ''' Keeps the first four bytes of the Long, which are the low 32 bits on little-endian
    ''' platforms: &amp;H100000005 gives 5, and &amp;HFFFFFFFF gives -1.
    ''' </summary>
    Public Shared Function LongToInt(ByVal value As Long) As Integer
        Return BitConverter.ToInt32(BitConverter.GetBytes(value), 0)
    End Function

    ''' <summary>
    ''' Wraps into the 16-bit range only when the config flag or force is set: 40000 gives 40000 -
    ''' 65536 = -25536, and 70000 gives 4464.
    ''' </summary>
    Friend Shared Function GetConvertIndexIntegerToShort(value As Integer, Optional force As Boolean = False) As Integer
        Dim result As Integer = value
        If VB6Config.ConvertIndexIntegerToShortRange OrElse force Then
            Dim shortValue As Integer = value Mod 65536
            If shortValue > 32767 Then
                shortValue -= 65536
            End If
            result = CShort(shortValue)
        End If
        Return result
    End Function

    Public Shared Function GetShortFileName(fileName As String) As String
        Return APIWrappers.GetShortFileName(fileName)
    End Function

    ''' <summary>
    ''' A value equal to the default yields an empty string; otherwise propName is followed directly
    ''' by propValue and a CRLF.
    ''' </summary>
    Public Shared Function GetTagPropertyText(propName As String, propValue As String, defaultValue As String) As String
        If propValue = defaultValue Then
            Return ""
        End If
        Return propName & "" & propValue & vbCrLf
    End Function

#Region "Get all subfolders"

    ''' <summary>
    ''' Dir with FileAttribute.Directory also returns plain files, so GetAttr filters them out. Dir
    ''' keeps its enumeration state between calls, so another Dir call inside this loop would
    ''' restart the listing.
    ''' </summary>
    Public Shared Function GetDirectories(path As String) As String()
        Dim subPaths As New List(Of String)
        If Not path.EndsWith("\"c) Then
            path &= "\"
        End If
        Dim subPath As String = Dir(path, FileAttribute.Directory)
        Do While Not String.IsNullOrEmpty(subPath)
            Dim fullPath = System.IO.Path.Combine(path, subPath)
            If (GetAttr(fullPath) And FileAttribute.Directory) = FileAttribute.Directory Then
                subPaths.Add(fullPath)
            End If
            subPath = Dir()
        Loop
        Return subPaths.ToArray
    End Function

#End Region

End Class
