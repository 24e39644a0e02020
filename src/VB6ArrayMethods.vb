Option Explicit On


Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices


''' <summary>
''' Arrays' related methods
''' </summary>
Public Module VB6ArrayMethods

	''' <summary>
	''' Checks that upper and lower bounds are valid
	''' </summary>
	Friend Sub CheckArrayBounds(ParamArray bounds As Integer())
		' Bounds must come as (lbound, ubound) pairs, so an odd count cannot be split into
		' dimensions.
		If bounds.Length Mod 2 <> 0 Then Throw New ArgumentException("Even number of array bounds is required")
		For i As Integer = 0 To bounds.Length - 1 Step 2
			' Only even positions are checked, because those hold lower bounds. Upper bounds
			' are not validated here.
			If bounds(i) <> 0 Then Throw New ArgumentException("Lower array bounds can only be zero")
		Next
	End Sub


	''' <summary>
	''' Clears by building a fresh array with the same upper bound and storing it in the ByRef
	''' argument, so other references to the old array keep its contents. The array must not be
	''' Nothing, because GetUpperBound is called on it.
	''' </summary>
	Public Sub ClearArray6(Of T As New)(ByRef array As T())
		' reset the array
		If (Functions.IsFixedStringType(GetType(T)) OrElse
			Functions.IsUdtTypeRequiringInitialization(GetType(T))) Then
			' this is a fast path for strings or structs that need to be reinitialized
			array = CreateArray6(Of T)(0, array.GetUpperBound(0))
		Else
			' all three ranks of arrays of primitive types, objects, VB6Variants
			ReDim array(array.GetUpperBound(0))
		End If
	End Sub

	Public Sub ClearArray6(Of T As New)(ByRef array As T(,))
		' reset the array
		If (Functions.IsFixedStringType(GetType(T)) OrElse
			Functions.IsUdtTypeRequiringInitialization(GetType(T))) Then
			' this is a fast path for strings or structs that need to be reinitialized
			array = CreateArray6(Of T)(0, array.GetUpperBound(0), 0, array.GetUpperBound(1))
		Else
			' all three ranks of arrays of primitive types, objects, VB6Variants
			ReDim array(array.GetUpperBound(0), array.GetUpperBound(1))
		End If
	End Sub

	Public Sub ClearArray6(Of T As New)(ByRef array As T(,,))
		' reset the array
		If (Functions.IsFixedStringType(GetType(T)) OrElse
			Functions.IsUdtTypeRequiringInitialization(GetType(T))) Then
			' this is a fast path for strings or structs that need to be reinitialized
			array = CreateArray6(Of T)(0, array.GetUpperBound(0), 0, array.GetUpperBound(1), 0, array.GetUpperBound(2))
		Else
			' all three ranks of arrays of primitive types, objects, VB6Variants
			ReDim array(array.GetUpperBound(0), array.GetUpperBound(1), array.GetUpperBound(2))
		End If
	End Sub

	Public Sub ClearArray6(Of T As New)(ByRef array As T(,,,))
		' reset the array
		If (Functions.IsFixedStringType(GetType(T)) OrElse
			Functions.IsUdtTypeRequiringInitialization(GetType(T))) Then
			' this is a fast path for strings or structs that need to be reinitialized
			array = CreateArray6(Of T)(0, array.GetUpperBound(0), 0, array.GetUpperBound(1), 0, array.GetUpperBound(2), 0, array.GetUpperBound(3))
		Else
			' all three ranks of arrays of primitive types, objects, VB6Variants
			ReDim array(array.GetUpperBound(0), array.GetUpperBound(1), array.GetUpperBound(2), array.GetUpperBound(3))
		End If
	End Sub


	''' <summary>
	''' String has no public parameterless constructor and cannot meet the New constraint, so
	''' strings get their own overloads. ReDim leaves every element Nothing.
	''' </summary>
	Public Sub ClearArray6(ByRef array As String())
		' reset the array
		ReDim array(array.GetUpperBound(0))
	End Sub

	Public Sub ClearArray6(ByRef array As String(,))
		' reset the array
		ReDim array(array.GetUpperBound(0), array.GetUpperBound(1))
	End Sub

	Public Sub ClearArray6(ByRef array As String(,,))
		' reset the array
		ReDim array(array.GetUpperBound(0), array.GetUpperBound(1), array.GetUpperBound(2))
	End Sub

	Public Sub ClearArray6(ByRef array As String(,,,))
		' reset the array
		ReDim array(array.GetUpperBound(0), array.GetUpperBound(1), array.GetUpperBound(2), array.GetUpperBound(3))
	End Sub


	Public Sub ClearArray6(ByRef obj As VB6Variant)
		If Not obj.IsArray Then VB6Errors.TypeMismatch(Nothing)
		' reset the array
		Dim vArray As Object = obj.Value
		' vArray is typed Object, so this resolves to the Object overload.
		ClearArray6(vArray)
		' The result is wrapped in a new variant and written back, because the caller sees
		' only what is assigned to the ByRef argument.
		obj = New VB6Variant(vArray)
	End Sub


	Public Sub ClearArray6(ByRef obj As Object)
		' if the mode is array then the array gets erased
		Dim arr As Array = TryCast(obj, Array)
		If arr IsNot Nothing Then
			' Clears in place instead of replacing the reference, so every holder of this
			' array sees default values. Elements do not go through the UDT initialization
			' used by the typed overloads.
			Array.Clear(arr, 0, arr.Length)
		ElseIf TypeOf obj Is IVB6Array Then
			DirectCast(obj, IVB6Array).Clear()
		ElseIf TypeOf obj Is VB6Variant Then
			' recurse to the proper method
			Dim vb6Var As VB6Variant = DirectCast(obj, VB6Variant)
			ClearArray6(vb6Var)
			' The ByRef call worked on a local copy, so the result has to be stored back into
			' obj.
			obj = vb6Var
		Else
			VB6Errors.TypeMismatch(Nothing)
		End If
	End Sub

	Private Function CreateArray(oldArr As Object, bounds As Integer()) As Array
		CheckArrayBounds(bounds)

		' Bounds come in (lbound, ubound) pairs, and each length is ubound + 1. Example: (0,
		' 4, 0, 2) gives lengths {5, 3}.
		Dim dimensions(bounds.Length \ 2 - 1) As Integer
		For i As Integer = 1 To bounds.Length - 1 Step 2
			dimensions(i \ 2) = bounds(i) + 1
		Next

		' create a new array with the desired size
		Dim elemType As Type = GetType(Object)
		' The new array keeps the element type of the old one; Nothing or a non-array value
		' yields Object elements.
		If oldArr IsNot Nothing AndAlso oldArr.[GetType]().IsArray Then elemType = oldArr.[GetType]().GetElementType()
		Return Array.CreateInstance(elemType, dimensions)
	End Function

	Public Function CreateArray6(Of T)(lbound As Integer, ubound As Integer) As T()

		CheckArrayBounds(lbound, ubound)

		' create the array
		Dim array(ubound) As T

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound)

		Return array
	End Function

	Public Function CreateArray6(Of T)(lbound As Integer, ubound As Integer,
									 lbound2 As Integer, ubound2 As Integer) As T(,)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2)

		' create the array
		Dim array(ubound, ubound2) As T

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2)

		Return array
	End Function

	Public Function CreateArray6(Of T)(lbound As Integer, ubound As Integer,
									 lbound2 As Integer, ubound2 As Integer,
									 lbound3 As Integer, ubound3 As Integer) As T(,,)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2, lbound3, ubound3)

		' create the array
		Dim array(ubound, ubound2, ubound3) As T

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2, lbound3, ubound3)

		Return array
	End Function

	Public Function CreateArray6(Of T)(lbound As Integer, ubound As Integer,
									 lbound2 As Integer, ubound2 As Integer,
									 lbound3 As Integer, ubound3 As Integer,
									 lbound4 As Integer, ubound4 As Integer) As T(,,,)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2, lbound3, ubound3, lbound4, ubound4)

		' create the array
		Dim array(ubound, ubound2, ubound3, ubound4) As T

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2, lbound3, ubound3, lbound4, ubound4)

		Return array
	End Function

	''' <summary>
	''' Accepts up to ten variables. Each is erased independently, and omitted ones are ignored.
	''' </summary>
	Public Sub Erase6(ByRef arr1 As Object,
					  Optional ByRef arr2 As Object = Nothing,
					  Optional ByRef arr3 As Object = Nothing,
					  Optional ByRef arr4 As Object = Nothing,
					  Optional ByRef arr5 As Object = Nothing,
					  Optional ByRef arr6 As Object = Nothing,
					  Optional ByRef arr7 As Object = Nothing,
					  Optional ByRef arr8 As Object = Nothing,
					  Optional ByRef arr9 As Object = Nothing,
					  Optional ByRef arr10 As Object = Nothing)

		EraseArray(arr1)
		EraseArray(arr2)
		EraseArray(arr3)
		EraseArray(arr4)
		EraseArray(arr5)
		EraseArray(arr6)
		EraseArray(arr7)
		EraseArray(arr8)
		EraseArray(arr9)
		EraseArray(arr10)
	End Sub

	Private Sub EraseArray(ByRef arr As Object)
		' Omitted Erase6 arguments default to Nothing and are skipped here.
		If arr Is Nothing Then Exit Sub
		' Arrays and wrapper arrays are released, not cleared: the variable becomes Nothing.
		If TypeOf arr Is Array Then
			arr = Nothing
		ElseIf TypeOf arr Is IVB6Array Then
			arr = Nothing
		ElseIf TypeOf arr Is VB6Variant Then
			' The variant keeps its VarType while its inner value is erased. Nothing inside
			' stays Nothing, and a non-array value raises a type mismatch through the
			' recursion.
			Dim vb6Var As VB6Variant = DirectCast(arr, VB6Variant)
			Dim innerValue As Object = vb6Var.Value
			EraseArray(innerValue)
			arr = New VB6Variant(innerValue, vb6Var.VarType)
		Else
			VB6Errors.TypeMismatch(Nothing)
		End If
	End Sub

	Friend Sub InitializeSubArray(Of T)(ByRef array As T(), lbound As Integer, ubound As Integer)
		' The type test runs once per call, and the result is passed to each element.
		' Only records are built element by element; other elements keep their default.
		If Not Functions.IsUdtType(GetType(T)) Then Return
		Dim isUdt As Boolean = Functions.IsUdtTypeRequiringInitialization(GetType(T))

		' The range is inclusive. Callers pass the first new index as lbound, so existing
		' elements are left untouched.
		For i As Integer = lbound To ubound
			' initialize arrays of UDT types
			Functions.CreateInitializeUDT(array(i), isUdt)
		Next
	End Sub

	Friend Sub InitializeSubArray(Of T)(ByRef array As T(,),
									  lbound As Integer, ubound As Integer,
									  lbound2 As Integer, ubound2 As Integer)
		' Only records are built element by element; other elements keep their default.
		If Not Functions.IsUdtType(GetType(T)) Then Return
		Dim isUdt As Boolean = Functions.IsUdtTypeRequiringInitialization(GetType(T))

		For i As Integer = lbound To ubound
			For j As Integer = lbound2 To ubound2
				' initialize arrays of UDT types
				Functions.CreateInitializeUDT(array(i, j), isUdt)
			Next
		Next
	End Sub

	Friend Sub InitializeSubArray(Of T)(ByRef array As T(,,),
									  lbound As Integer, ubound As Integer,
									  lbound2 As Integer, ubound2 As Integer,
									  lbound3 As Integer, ubound3 As Integer)
		' Only records are built element by element; other elements keep their default.
		If Not Functions.IsUdtType(GetType(T)) Then Return
		Dim isUdt As Boolean = Functions.IsUdtTypeRequiringInitialization(GetType(T))

		For i As Integer = lbound To ubound
			For j As Integer = lbound2 To ubound2
				For k As Integer = lbound3 To ubound3
					' initialize arrays of UDT types
					Functions.CreateInitializeUDT(array(i, j, k), isUdt)
				Next
			Next
		Next
	End Sub

	Friend Sub InitializeSubArray(Of T)(ByRef array As T(,,,),
									  lbound As Integer, ubound As Integer,
									  lbound2 As Integer, ubound2 As Integer,
									  lbound3 As Integer, ubound3 As Integer,
									  lbound4 As Integer, ubound4 As Integer)
		' Only records are built element by element; other elements keep their default.
		If Not Functions.IsUdtType(GetType(T)) Then Return
		Dim isUdt As Boolean = Functions.IsUdtTypeRequiringInitialization(GetType(T))

		For i As Integer = lbound To ubound
			For j As Integer = lbound2 To ubound2
				For k As Integer = lbound3 To ubound3
					For l As Integer = lbound4 To ubound4
						' initialize arrays of UDT types
						Functions.CreateInitializeUDT(array(i, j, k, l), isUdt)
					Next
				Next
			Next
		Next
	End Sub

	''' <summary>
	''' rank is 1-based, as in the classic function, and is converted to the 0-based index
	''' System.Array expects.
	''' </summary>
	Public Function LBound6(arr As Object, Optional rank As Integer = 1) As Integer
		If arr Is Nothing Then
			VB6Errors.SubscriptOutOfRange(Nothing)
		ElseIf TypeOf arr Is Array Then
			Return DirectCast(arr, Array).GetLowerBound(rank - 1)
		ElseIf TypeOf arr Is IVB6Array Then
			Return DirectCast(arr, IVB6Array).LBound(rank)
		ElseIf TypeOf arr Is VB6Variant Then
			Return DirectCast(arr, VB6Variant).LBound(rank)
		Else
			VB6Errors.TypeMismatch(Nothing)
		End If
	End Function

	''' <summary>
	''' Contents are discarded. ubound is the last index, so Redim6(a, 0, 9) gives ten elements.
	''' </summary>
	Public Sub Redim6(Of T As New)(ByRef array As T(), lbound As Integer, ubound As Integer)

		CheckArrayBounds(lbound, ubound)

		' create the array
		ReDim array(ubound)

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound)
	End Sub

	Public Sub Redim6(Of T As New)(ByRef array As T(,),
								   lbound As Integer, ubound As Integer,
								   lbound2 As Integer, ubound2 As Integer)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2)

		' create the array
		ReDim array(ubound, ubound2)

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2)
	End Sub

	Public Sub Redim6(Of T As New)(ByRef array As T(,,),
								   lbound As Integer, ubound As Integer,
								   lbound2 As Integer, ubound2 As Integer,
								   lbound3 As Integer, ubound3 As Integer)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2, lbound3, ubound3)

		' create the array
		ReDim array(ubound, ubound2, ubound3)

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2, lbound3, ubound3)
	End Sub

	Public Sub Redim6(Of T As New)(ByRef array As T(,,,),
								   lbound As Integer, ubound As Integer,
								   lbound2 As Integer, ubound2 As Integer,
								   lbound3 As Integer, ubound3 As Integer,
								   lbound4 As Integer, ubound4 As Integer)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2, lbound3, ubound3, lbound4, ubound4)

		' create the array
		ReDim array(ubound, ubound2, ubound3, ubound4)

		' initialize arrays of UDT types
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2, lbound3, ubound3, lbound4, ubound4)
	End Sub

	Public Sub Redim6(Of T)(ByRef array As VB6Array(Of T), ParamArray bounds As Integer())
		' A new wrapper is built from the bounds, and the previous contents are dropped.
		array = New VB6Array(Of T)(bounds)
	End Sub

	Public Sub Redim6(Of T As New)(ByRef array As VB6ArrayNew(Of T), ParamArray bounds As Integer())
		array = New VB6ArrayNew(Of T)(bounds)
	End Sub


	Public Sub Redim6(ByRef obj As VB6Variant, ParamArray bounds As Integer())
		' a variant must be Nothing or an array
		Dim arr As Object = obj.Value

		' A variant that holds no array is replaced by an empty Object array, so the array
		' built below gets Object elements.
		If Not (obj.IsArray) Then
			arr = New Object() {}
		ElseIf arr Is Nothing Then
			' if the variant is uninitialized then we must create a default array even
			' if the rank doesn't match
			If bounds.Length = 2 Then
				' Masking with 63 keeps only the low six bits of VarType, so flag bits such as
				' the array flag drop out and the base type can be matched. Every listed case
				' builds an Object array of the requested rank; an unlisted type leaves arr
				' Nothing and fails below.
				Select Case obj.VarType And CType(63, VariantType)
					Case VariantType.Integer : arr = New Object(0) {}
					Case VariantType.Long : arr = New Object(0) {}
					Case VariantType.Single : arr = New Object(0) {}
					Case VariantType.Double : arr = New Object(0) {}
					Case VariantType.String : arr = New Object(0) {}
					Case VariantType.Object : arr = New Object(0) {}
					Case VariantType.Boolean : arr = New Object(0) {}
					Case VariantType.Variant : arr = New Object(0) {}
					Case VariantType.Byte : arr = New Object(0) {}
					Case VariantType.Char : arr = New Object(0) {}
					Case VariantType.Short : arr = New Object(0) {}
					Case VariantType.Date : arr = New Object(0) {}
					Case VariantType.Currency : arr = New Object(0) {}
				End Select
			ElseIf bounds.Length = 4 Then
				Select Case obj.VarType And CType(63, VariantType)
					Case VariantType.Integer : arr = New Object(0, 0) {}
					Case VariantType.Long : arr = New Object(0, 0) {}
					Case VariantType.Single : arr = New Object(0, 0) {}
					Case VariantType.Double : arr = New Object(0, 0) {}
					Case VariantType.String : arr = New Object(0, 0) {}
					Case VariantType.Object : arr = New Object(0, 0) {}
					Case VariantType.Boolean : arr = New Object(0, 0) {}
					Case VariantType.Variant : arr = New Object(0, 0) {}
					Case VariantType.Byte : arr = New Object(0, 0) {}
					Case VariantType.Char : arr = New Object(0, 0) {}
					Case VariantType.Short : arr = New Object(0, 0) {}
					Case VariantType.Date : arr = New Object(0, 0) {}
					Case VariantType.Currency : arr = New Object(0, 0) {}
				End Select
			ElseIf bounds.Length = 6 Then
				Select Case obj.VarType And CType(63, VariantType)
					Case VariantType.Integer : arr = New Object(0, 0, 0) {}
					Case VariantType.Long : arr = New Object(0, 0, 0) {}
					Case VariantType.Single : arr = New Object(0, 0, 0) {}
					Case VariantType.Double : arr = New Object(0, 0, 0) {}
					Case VariantType.String : arr = New Object(0, 0, 0) {}
					Case VariantType.Object : arr = New Object(0, 0, 0) {}
					Case VariantType.Boolean : arr = New Object(0, 0, 0) {}
					Case VariantType.Variant : arr = New Object(0, 0, 0) {}
					Case VariantType.Byte : arr = New Object(0, 0, 0) {}
					Case VariantType.Char : arr = New Object(0, 0, 0) {}
					Case VariantType.Short : arr = New Object(0, 0, 0) {}
					Case VariantType.Date : arr = New Object(0, 0, 0) {}
					Case VariantType.Currency : arr = New Object(0, 0, 0) {}
				End Select
			ElseIf bounds.Length = 8 Then
				Select Case obj.VarType And CType(63, VariantType)
					Case VariantType.Integer : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Long : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Single : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Double : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.String : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Object : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Boolean : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Variant : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Byte : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Char : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Short : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Date : arr = New Object(0, 0, 0, 0) {}
					Case VariantType.Currency : arr = New Object(0, 0, 0, 0) {}
				End Select
			End If
		End If

		' Reached when a non-array Nothing value has an unlisted VarType, or when bounds has a
		' length other than 2, 4, 6 or 8.
		If arr Is Nothing Then Throw New ArgumentException("Unable to detect the array type")

		' redim the array
		Redim6(arr, bounds)

		' assign result
		obj = New VB6Variant(arr)
	End Sub

	Public Sub Redim6(ByRef obj As Object, ParamArray bounds As Integer())
		' redim the array
		obj = CreateArray(obj, bounds)
	End Sub

	Public Sub RedimPreserve6(Of T As New)(ByRef array As T(),
										   lbound As Integer, ubound As Integer)

		CheckArrayBounds(lbound, ubound)

		' preserve previous array
		If array IsNot Nothing Then lbound = array.GetUpperBound(0) + 1

		' copy items to a new array and initialize arrays of UDT types
		ReDim Preserve array(ubound)
		InitializeSubArray(array, lbound, ubound)
	End Sub

	Public Sub RedimPreserve6(Of T As New)(ByRef array As T(,),
										   lbound As Integer, ubound As Integer,
										   lbound2 As Integer, ubound2 As Integer)

		CheckArrayBounds(lbound, ubound, lbound2, ubound2)

		' in RedimPreserve only the last dimension can be resized (VB6 is broken only in this respect)
		If array IsNot Nothing AndAlso array.GetUpperBound(0) <> ubound Then VB6Errors.SubscriptOutOfRange(Nothing)

		' preserve previous array
		If array IsNot Nothing Then lbound2 = array.GetUpperBound(1) + 1

		' copy items to a new array and initialize arrays of UDT types
		ReDim Preserve array(ubound, ubound2)
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2)
	End Sub

	Public Sub RedimPreserve6(Of T As New)(ByRef array As T(,,),
										   lbound As Integer, ubound As Integer,
										   lbound2 As Integer, ubound2 As Integer,
										   lbound3 As Integer, ubound3 As Integer)
		CheckArrayBounds(lbound, ubound, lbound2, ubound2, lbound3, ubound3)

		' in RedimPreserve only the last dimension can be resized (VB6 is broken only in this respect)
		If array IsNot Nothing Then
			' The first two dimensions must keep their upper bounds; only the third may
			' change.
			If array.GetUpperBound(0) <> ubound OrElse array.GetUpperBound(1) <> ubound2 Then VB6Errors.SubscriptOutOfRange(Nothing)

			' preserve previous array
			lbound3 = array.GetUpperBound(2) + 1
		End If

		' copy items to a new array and initialize arrays of UDT types
		ReDim Preserve array(ubound, ubound2, ubound3)
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2, lbound3, ubound3)
	End Sub

	Public Sub RedimPreserve6(Of T As New)(ByRef array As T(,,,),
										   lbound As Integer, ubound As Integer,
										   lbound2 As Integer, ubound2 As Integer,
										   lbound3 As Integer, ubound3 As Integer,
										   lbound4 As Integer, ubound4 As Integer)
		CheckArrayBounds(lbound, ubound, lbound2, ubound2, lbound3, ubound3, lbound4, ubound4)

		' in RedimPreserve only the last dimension can be resized (VB6 is broken only in this respect)
		If array IsNot Nothing Then
			If array.GetUpperBound(0) <> ubound OrElse array.GetUpperBound(1) <> ubound2 _
			   OrElse array.GetUpperBound(2) <> ubound3 Then VB6Errors.SubscriptOutOfRange(Nothing)

			' preserve previous array
			lbound4 = array.GetUpperBound(3) + 1
		End If

		' copy items to a new array and initialize arrays of UDT types
		ReDim Preserve array(ubound, ubound2, ubound3, ubound4)
		InitializeSubArray(array, lbound, ubound, lbound2, ubound2, lbound3, ubound3, lbound4, ubound4)
	End Sub

	Public Sub RedimPreserve6(Of T)(ByRef array As VB6Array(Of T), ParamArray bounds As Integer())
		If array IsNot Nothing Then
			' bounds holds (lbound, ubound) pairs, so bounds(1) is the upper bound of
			' dimension 1 and bounds(3) that of dimension 2. Only the last dimension may
			' change size.
			If (array.Rank >= 2 AndAlso array.UBound(1) <> bounds(1)) OrElse _
			   (array.Rank >= 3 AndAlso array.UBound(2) <> bounds(3)) Then VB6Errors.SubscriptOutOfRange(Nothing)
			array.ReDimPreserve(bounds)
		Else
			' With no existing array there is nothing to preserve, so a fresh wrapper is
			' built.
			array = New VB6Array(Of T)(bounds)
		End If
	End Sub

	Public Sub RedimPreserve6(Of T As New)(ByRef array As VB6ArrayNew(Of T), ParamArray bounds As Integer())
		If array IsNot Nothing Then
			If (array.Rank >= 2 AndAlso array.UBound(1) <> bounds(1)) OrElse _
			   (array.Rank >= 3 AndAlso array.UBound(2) <> bounds(3)) Then VB6Errors.SubscriptOutOfRange(Nothing)
			array.ReDimPreserve(bounds)
		Else
			array = New VB6ArrayNew(Of T)(bounds)
		End If
	End Sub


	Public Sub RedimPreserve6(ByRef array As VB6Variant, ParamArray bounds As Integer())
		' a variant must be Nothing or an array
		Dim arr As Object = array.Value

		' An uninitialized variant gets a one-element Object array of the requested rank, so
		' the rank check in the Object overload passes. Any other bounds length leaves Nothing
		' and raises a type mismatch there.
		If arr Is Nothing Then
			Select Case bounds.Length
				Case 2 : arr = New Object(0) {}
				Case 4 : arr = New Object(0, 0) {}
				Case 6 : arr = New Object(0, 0, 0) {}
				Case 8 : arr = New Object(0, 0, 0, 0) {}
			End Select
		End If

		' redim the array
		RedimPreserve6(arr, bounds)

		' assign result
		array = New VB6Variant(arr)
	End Sub

	Public Sub RedimPreserve6(ByRef obj As Object, ParamArray bounds As Integer())
		' Nothing or a non-array value raises a type mismatch before any allocation.
		If obj Is Nothing OrElse Not obj.GetType().IsArray Then VB6Errors.TypeMismatch(Nothing)

		' create a new array with the desired size
		Dim newArray As Array = CreateArray(obj, bounds)

		' copy items to a new array
		Dim source As Array = TryCast(obj, Array)

		' The new array's rank follows the number of bound pairs, which must match the source
		' rank.
		If source.Rank <> newArray.Rank Then Throw New ArgumentException("Redim Preserve can't change the rank of an array")

		If source.Rank = 1 Then
			' Copies the shorter length, so shrinking truncates the tail.
			Array.Copy(source, newArray, Math.Min(source.Length, newArray.Length))
		ElseIf source.Rank = 2 Then
			If source IsNot Nothing AndAlso source.GetUpperBound(0) <> newArray.GetUpperBound(0) Then VB6Errors.SubscriptOutOfRange(Nothing)

			For i2 As Integer = 0 To Math.Min(source.GetUpperBound(0), newArray.GetUpperBound(0))
				For j2 As Integer = 0 To Math.Min(source.GetUpperBound(1), newArray.GetUpperBound(1))
					newArray.SetValue(source.GetValue(i2, j2), i2, j2)
				Next
			Next
		ElseIf source.Rank = 3 Then
			If source IsNot Nothing AndAlso ((source.GetUpperBound(0) <> newArray.GetUpperBound(0)) OrElse (source.GetUpperBound(1) <> newArray.GetUpperBound(1))) Then VB6Errors.SubscriptOutOfRange(Nothing)

			' The outer dimensions were verified equal above, so the source bounds cover both
			' arrays.
			For i2 As Integer = 0 To source.GetUpperBound(0)
				For j2 As Integer = 0 To source.GetUpperBound(1)
					For k2 As Integer = 0 To Math.Min(source.GetUpperBound(2), newArray.GetUpperBound(2))
						newArray.SetValue(source.GetValue(i2, j2, k2), i2, j2, k2)
					Next
				Next
			Next
		ElseIf source.Rank = 4 Then
			If source IsNot Nothing AndAlso ((source.GetUpperBound(0) <> newArray.GetUpperBound(0)) OrElse _
			  (source.GetUpperBound(1) <> newArray.GetUpperBound(1)) OrElse _
			  (source.GetUpperBound(2) <> newArray.GetUpperBound(2))) Then VB6Errors.SubscriptOutOfRange(Nothing)

			For i2 As Integer = 0 To source.GetUpperBound(0)
				For j2 As Integer = 0 To source.GetUpperBound(1)
					For k2 As Integer = 0 To Math.Min(source.GetUpperBound(2), newArray.GetUpperBound(2))
						For l2 As Integer = 0 To Math.Min(source.GetUpperBound(3), newArray.GetUpperBound(3))
							newArray.SetValue(source.GetValue(i2, j2, k2, l2), i2, j2, k2, l2)
						Next
					Next
				Next
			Next
		Else
			Throw New ArgumentException("RedimPreserve6 isn't defined for arrays with this number of dimensions")
		End If

		' assign result
		obj = newArray
	End Sub


	''' <summary>
	''' Dimension order is reversed, and zero lower bounds are assumed. Example: a 2x3 array
	''' becomes 3x2, with result(j, i) = arr(i, j).
	''' </summary>
	<VB6Annotation(WarningID:=VB6WarningID.ForEachOnMultidimArray)>
	Public Function TransposeArray6(Of T)(arr As T(,)) As T(,)
		Dim nr2 As Integer = arr.GetUpperBound(0)
		Dim nc2 As Integer = arr.GetUpperBound(1)
		Dim result(nc2, nr2) As T

		For i As Integer = 0 To nr2
			For j As Integer = 0 To nc2
				result(j, i) = arr(i, j)
			Next
		Next

		Return result
	End Function

	<VB6Annotation(WarningID:=VB6WarningID.ForEachOnMultidimArray)>
	Public Function TransposeArray6(Of T)(arr As T(,,)) As T(,,)
		Dim nr2 As Integer = arr.GetUpperBound(0)
		Dim nc2 As Integer = arr.GetUpperBound(1)
		Dim np2 As Integer = arr.GetUpperBound(2)
		Dim result(np2, nc2, nr2) As T

		For i As Integer = 0 To nr2
			For j As Integer = 0 To nc2
				For k As Integer = 0 To np2
					' The middle dimension keeps its place; only the first and last swap.
					result(k, j, i) = arr(i, j, k)
				Next
			Next
		Next

		Return result
	End Function

	<VB6Annotation(WarningID:=VB6WarningID.ForEachOnMultidimArray)>
	Public Function TransposeArray6(Of T)(arr As T(,,,)) As T(,,,)
		Dim nr2 As Integer = arr.GetUpperBound(0)
		Dim nc2 As Integer = arr.GetUpperBound(1)
		Dim np2 As Integer = arr.GetUpperBound(2)
		Dim nx2 As Integer = arr.GetUpperBound(3)
		Dim result(nx2, np2, nc2, nr2) As T

		For i As Integer = 0 To nr2
			For j As Integer = 0 To nc2
				For k As Integer = 0 To np2
					For l As Integer = 0 To nx2
						result(l, k, j, i) = arr(i, j, k, l)
					Next
				Next
			Next
		Next

		Return result
	End Function

	<VB6Annotation(WarningID:=VB6WarningID.ForEachOnMultidimArray)>
	Public Function TransposeArray6(Of T)(arr As VB6Array(Of T)) As Collections.IEnumerable
		Return TransposeArrayCore(Of T)(arr)
	End Function

	Friend Function TransposeArrayCore(Of T)(arr As VB6Array(Of T)) As Collections.IEnumerable

		If arr.Rank = 1 Then
			' A 1-D array is returned as the same instance, not copied.
			Return arr
		ElseIf arr.Rank = 2 Then
			' UBound6 takes 1-based ranks. The result is a plain .NET array, not a VB6Array.
			Dim result(UBound6(arr, 2), UBound6(arr, 1)) As T

			For i As Integer = 0 To UBound6(arr, 1)
				For j As Integer = 0 To UBound6(arr, 2)
					result(j, i) = arr(i, j)
				Next
			Next

			Return result
		Else
			Dim result(UBound6(arr, 3), UBound6(arr, 2), UBound6(arr, 1)) As T

			For i As Integer = 0 To UBound6(arr, 1)
				For j As Integer = 0 To UBound6(arr, 2)
					For k As Integer = 0 To UBound6(arr, 3)
						result(k, j, i) = arr(i, j, k)
					Next
				Next
			Next

			Return result
		End If
	End Function

	''' <summary>
	''' rank is 1-based and defaults to the first dimension. A Nothing argument raises subscript
	''' out of range rather than a type mismatch.
	''' </summary>
	Public Function UBound6(arr As Object, Optional rank As Integer = 1) As Integer
		If arr Is Nothing Then
			VB6Errors.SubscriptOutOfRange(Nothing)
		ElseIf TypeOf arr Is Array Then
			Return DirectCast(arr, Array).GetUpperBound(rank - 1)
		ElseIf TypeOf arr Is IVB6Array Then
			Return DirectCast(arr, IVB6Array).UBound(rank)
		ElseIf TypeOf arr Is VB6Variant Then
			Return DirectCast(arr, VB6Variant).UBound(rank)
		Else
			VB6Errors.TypeMismatch(Nothing)
		End If
	End Function

End Module
