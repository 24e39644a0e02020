Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Security

''' <summary>
''' Represents a strongly typed VB6 array.
''' </summary>
''' <typeparam name="T">Type of the elements</typeparam>
Partial Public Class VB6Array(Of T)
	Implements IEnumerable, ICloneable, IVB6Array, IDisposable

	''' <summary>
	''' The number of dimensions of the array.
	''' </summary>
	Protected Friend Rank As Integer
	''' <summary>
	''' The lower bound of the first dimension.
	''' </summary>
	Protected Friend LBound1 As Integer

	''' <summary>
	''' The upper bound of the first dimension.
	''' </summary>
	Protected Friend UBound1 As Integer

	''' <summary>
	''' The lower bound of the second dimension.
	''' </summary>
	Protected Friend LBound2 As Integer

	''' <summary>
	''' The upper bound of the second dimension.
	''' </summary>
	Protected Friend UBound2 As Integer

	''' <summary>
	''' The lower bound of the third dimension.
	''' </summary>
	Protected Friend LBound3 As Integer

	''' <summary>
	''' The upper bound of the third dimension.
	''' </summary>
	Protected Friend UBound3 As Integer

	''' <summary>
	''' The length of the first dimension (1 if rank &lt; 1).
	''' </summary>
	Protected Friend Length1 As Integer

	''' <summary>
	''' The length of the second dimension (1 if rank &lt; 2).
	''' </summary>
	Protected Friend Length2 As Integer = 1

	''' <summary>
	''' The length of the third dimension (1 if rank &lt; 3).
	''' </summary>
	Protected Friend Length3 As Integer = 1

	''' <summary>
	''' The items (unidimensional representation of a multidimensional array).
	''' </summary>
	Protected Friend Items() As T
	#Region "IVB6Array"

	Private ReadOnly Property IVB6Array_Rank As Integer Implements IVB6Array.Rank
		Get
			Return Rank
		End Get
	End Property

	Private Function IVB6Array_Clone(ByVal deepCloning As Boolean) As Object Implements IVB6Array.Clone
		Dim newArray = Clone()
		' This replaces the shallow Items copy made by Clone with a deep copy.
		If deepCloning Then newArray.Items = VB6Support.CloneArray6(Items, True)
		Return newArray
	End Function

	Private Function IVB6Array_GetType() As Type Implements IVB6Array.GetType
		' This is the type of the flat T() storage, whatever the rank.
		Return Items.GetType()
	End Function

	Private Function IVB6Array_GetValue(ByVal ParamArray args() As Integer) As Object Implements IVB6Array.GetValue
		If Rank = 1 Then
			Return Me(args(0))
		ElseIf Rank = 2 Then
			Return Me(args(0), args(1))
		Else
			' Any rank other than 1 or 2 uses three subscripts, so args must hold at least
			' Rank entries.
			Return Me(args(0), args(1), args(2))
		End If
	End Function

	Private Sub IVB6Array_SetValue(ByVal value As Object, ByVal ParamArray args() As Integer) Implements IVB6Array.SetValue
		' The conversion to T happens first, so a value that can't convert throws before any
		' item is touched.
		Dim typedValue = CType(value, T)
		If Rank = 1 Then
			Me(args(0)) = typedValue
		ElseIf Rank = 2 Then
			Me(args(0), args(1)) = typedValue
		Else
			Me(args(0), args(1), args(2)) = typedValue
		End If
	End Sub
	#End Region
	''' <summary>
	''' Initializes a new VB6Array.
	''' </summary>
	''' <param name="bounds">Array bounds are specified as lower1, [upper1], [lower2], [upper2], [lower3], [upper3]</param>
	Public Sub New(ByVal ParamArray bounds() As Integer)
		' initialize the array
		Select Case bounds.Length
			' With no bounds, Items stays Nothing until ReDim sets the dimensions.
			Case 0
				Rank = 0
			' Bounds always come in lower/upper pairs.
			Case 1, 3, 5
				Throw New ArgumentException("Invalid number of arguments")
			Case 2, 4, 6
				' set the rank
				Rank = CInt(bounds.Length / 2)
				' set bounds
				[ReDim](bounds)
			' At most three dimensions are supported.
			Case Else
				Throw New ArgumentException("Invalid number of arguments")
		End Select
	End Sub

	''' <summary>
	''' Gets or sets the value of an item in a one-dimensional array.
	''' </summary>
	''' <param name="index">Index of the item</param>
	''' <returns>Item value</returns>
	Default Public Overloads Property Item(ByVal index As Integer) As T
		Get
			Return Items(GetItemIndex(index, True))
		End Get
		Set(ByVal value As T)
			Items(GetItemIndex(index, False)) = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of an item in a bidimensional array.
	''' </summary>
	''' <param name="index">First index</param>
	''' <param name="index2">Second index</param>
	''' <returns>Item value</returns>
	Default Public Overloads Property Item(ByVal index As Integer, ByVal index2 As Integer) As T
		Get
			Return Items(GetItemIndex(index, index2, True))
		End Get
		Set(ByVal value As T)
			Items(GetItemIndex(index, index2, False)) = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of an item in a tridimensional array.
	''' </summary>
	''' <param name="index">First index</param>
	''' <param name="index2">Second index</param>
	''' <param name="index3">Third index</param>
	''' <returns>Item value</returns>
	Default Public Overloads Property Item(ByVal index As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As T
		Get
			Return Items(GetItemIndex(index, index2, index3, True))
		End Get
		Set(ByVal value As T)
			Items(GetItemIndex(index, index2, index3, False)) = value
		End Set
	End Property

	''' <summary>
	''' Empties the contents of the array.
	''' </summary>
	Public Sub Clear() Implements IVB6Array.Clear
		' Every element is reset to the default of T, and the bounds are kept.
		Array.Clear(Items, 0, Items.Length)
	End Sub

	''' <summary>
	''' Makes a complete copy of an existing array.
	''' </summary>
	''' <returns>The new copy of the array</returns>
	Public Overloads Function Clone() As VB6Array(Of T)
		Return DirectCast(PrivateClone(), VB6Array(Of T))
	End Function

	''' <summary>
	''' Copies the dimension and elements of the array to a specified target array.
	''' </summary>
	''' <param name="dest">Target array</param>
	Public Overloads Sub Copy(ByVal dest As VB6Array(Of T))
		' this code should work also for variant arrays
		If Rank <> dest.Rank Then Throw New ArgumentException("Copy between arrays with different rank isn't supported")
		Select Case Rank
			Case 1
				' Each dimension copies only the overlap of the two bound ranges. A source of
				' 1..5 and a target of 3..8 copy subscripts 3..5, and the other target
				' elements are left untouched.
				For i = Math.Max(LBound1, dest.LBound1) To Math.Min(UBound1, dest.UBound1)
					dest(i) = Me(i)
				Next
			Case 2
				For j = Math.Max(LBound2, dest.LBound2) To Math.Min(UBound2, dest.UBound2)
					For i = Math.Max(LBound1, dest.LBound1) To Math.Min(UBound1, dest.UBound1)
						dest(i, j) = Me(i, j)
					Next
				Next
			Case Else
				For k = Math.Max(LBound3, dest.LBound3) To Math.Min(UBound3, dest.UBound3)
					For j = Math.Max(LBound2, dest.LBound2) To Math.Min(UBound2, dest.UBound2)
						For i = Math.Max(LBound1, dest.LBound1) To Math.Min(UBound1, dest.UBound1)
							dest(i, j, k) = Me(i, j, k)
						Next
					Next
				Next
		End Select
	End Sub

	''' <summary>
	''' Frees any resources allocated by the object. No effect if T is a value type.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		' dispose all objects that are IDisposables
		If GetType(IDisposable).IsAssignableFrom(GetType(T)) Then
			For Each obj As T In Items
				VB6SpecialMethods.SetNothing6(obj)
			Next
		End If
	End Sub

	''' <summary>
	''' Creates a new array from a one-dimension array.
	''' </summary>
	''' <param name="arr">Source array</param>
	Public Shared Function FromArray(ByVal arr() As T) As VB6Array(Of T)
		' The source array becomes the storage itself and is not copied, so later changes show
		' through both.
		Dim vba = New VB6Array(Of T)(0, arr.Length - 1) With {.Items = arr}
		Return vba
	End Function

	''' <summary>
	''' Creates a new array from a two-dimension array.
	''' </summary>
	''' <param name="arr">Source array</param>
	Public Shared Function FromArray(ByVal arr(,) As T) As VB6Array(Of T)
		Dim vba = New VB6Array(Of T)(0, arr.GetUpperBound(0), 0, arr.GetUpperBound(1))
		' The new array has lower bounds of 0, so these zero-based loop counters are also
		' valid subscripts.
		For i = 0 To vba.Length1 - 1
			For j = 0 To vba.Length2 - 1
				vba(i, j) = arr(i, j)
			Next
		Next
		Return vba
	End Function

	''' <summary>
	''' Creates a new array from a three-dimensions array.
	''' </summary>
	''' <param name="arr">Source array</param>
	Public Shared Function FromArray(ByVal arr(,,) As T) As VB6Array(Of T)
		Dim vba = New VB6Array(Of T)(0, arr.GetUpperBound(0), 0, arr.GetUpperBound(1), 0, arr.GetUpperBound(2))
		For i = 0 To vba.Length1 - 1
			For j = 0 To vba.Length2 - 1
				For k = 0 To vba.Length3 - 1
					vba(i, j, k) = arr(i, j, k)
				Next
			Next
		Next
		Return vba
	End Function

	''' <summary>
	''' Returns an enumerator that allows to loop through the elements in the array.
	''' </summary>
	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		' Elements come out in storage order, with the first dimension varying fastest.
		Return Items.GetEnumerator()
	End Function

	''' <summary>
	''' Gets the index of an item in a one-dimensional array.
	''' </summary>
	''' <param name="index">The provided index</param>
	''' <param name="reading">True if reading the value, or False otherwise</param>
	''' <returns>The absolute zero-based index of the item</returns>
	Protected Overridable Function GetItemIndex(ByVal index As Integer, Optional ByVal reading As Boolean = False) As Integer
		If Rank <> 1 Then VB6Errors.SubscriptOutOfRange(Nothing)
		' Only the rank is checked here; the bounds are enforced by the Items array itself.
		Return index - LBound1
	End Function

	''' <summary>
	''' Gets the index of an item in a bidimensional array.
	''' </summary>
	''' <param name="index">The provided index of the first dimension</param>
	''' <param name="index2">The provided index of the second dimension</param>
	''' <param name="reading">True if reading the value, or False otherwise</param>
	''' <returns>The absolute zero-based index of the item</returns>
	Protected Overridable Function GetItemIndex(ByVal index As Integer, ByVal index2 As Integer, Optional ByVal reading As Boolean = False) As Integer
		If Rank <> 2 Or index < LBound1 Or index > UBound1 Or index2 < LBound2 Or index2 > UBound2 Then VB6Errors.SubscriptOutOfRange(Nothing)
		' With bounds (1,3, 0,1), Length1 = 3, so item (3,1) maps to 2 + 1*3 = 5.
		Return index - LBound1 + (index2 - LBound2) * Length1
	End Function

	''' <summary>
	''' Gets the index of an item in a tridimensional array.
	''' </summary>
	''' <param name="index">The provided index of the first dimension</param>
	''' <param name="index2">The provided index of the second dimension</param>
	''' <param name="index3">The provided index of the third dimension</param>
	''' <param name="reading">True if reading the value, or False otherwise</param>
	''' <returns>The absolute zero-based index of the item</returns>
	Protected Overridable Function GetItemIndex(ByVal index As Integer, ByVal index2 As Integer, ByVal index3 As Integer, Optional ByVal reading As Boolean = False) As Integer
		If Rank <> 3 Or index < LBound1 Or index > UBound1 Or index2 < LBound2 Or index2 > UBound2 Or index3 < LBound3 Or index3 > UBound3 Then VB6Errors.SubscriptOutOfRange(Nothing)
		' Storage is flat with the first subscript varying fastest. With bounds (1,3, 0,1,
		' 2,4), Length1 = 3 and Length2 = 2, so item (2,1,3) maps to 1 + (1 + 1*2)*3 = 10.
		Return index - LBound1 + (index2 - LBound2 + (index3 - LBound3) * Length2) * Length1
	End Function

	''' <summary>
	''' Gets the lower bound for the array.
	''' </summary>
	Public Overloads Function LBound(Optional ByVal rank As Integer = 1) As Integer Implements IVB6Array.LBound
		' When the error call returns, Nothing gives 0 for an Integer result.
		If rank < 1 OrElse rank > Me.Rank Then VB6Errors.SubscriptOutOfRange(Nothing) : Return Nothing
		If rank = 1 Then
			Return LBound1
		ElseIf rank = 2 Then
			Return LBound2
		Else
			Return LBound3
		End If
	End Function

	Public Overloads Shared Widening Operator CType(ByVal obj As VB6Array(Of T)) As VB6Variant
		Return VB6Variant.ConvertFromType(obj)
	End Operator

	Public Overloads Shared Widening Operator CType(ByVal var As VB6Variant) As VB6Array(Of T)
		Return VB6Variant.ConvertToType(Of VB6Array(Of T))(var)
	End Operator

	''' <summary>
	''' Creates a copy of the array.
	''' </summary>
	Private Function PrivateClone() As Object Implements ICloneable.Clone
		' - Object.MemberwiseClone only copies the array properties, not its items
		' - Array.Clone doesn't return a proper VB6Array(Of T), but just a typed T() array
		' So we first call MemberwiseClone and then copy the array items as well.
		If Items Is Nothing Then Return New VB6Array(Of T)()
		' MemberwiseClone copies the bounds and lengths. Items is then cloned so that the two
		' arrays do not share storage. Reference-type elements are still shared.
		Dim newArray As VB6Array(Of T) = DirectCast(MemberwiseClone(), VB6Array(Of T))
		newArray.Items = CType(Items.Clone(), T())
		Return newArray
	End Function

	''' <summary>
	''' Sets the bounds of an array.
	''' </summary>
	''' <param name="bounds">Array bounds are specified as lower1, [upper1], [lower2], [upper2], [lower3], [upper3]</param>
	Public Sub [ReDim](ByVal ParamArray bounds() As Integer) Implements IVB6Array.ReDim

		' An array built with no bounds takes its rank from the first ReDim. After that the
		' rank is fixed.
		If Rank = 0 Then
			' set the rank if isn't set already
			Rank = CInt(bounds.Length / 2)
		ElseIf bounds.Length / 2 <> Rank Then
			' the array rank can't be changed with ReDim
			VB6Errors.SubscriptOutOfRange(Nothing)
		End If

		' read the dimensions
		LBound1 = bounds(0)
		UBound1 = bounds(1)
		' Bounds (1,3) give a length of 3.
		Length1 = UBound1 - LBound1 + 1
		If Rank >= 2 Then
			LBound2 = bounds(2)
			UBound2 = bounds(3)
			Length2 = UBound2 - LBound2 + 1
		Else
			' Unused dimensions count as length 1, so the allocation size and the index
			' formulas can ignore them.
			Length2 = 1
		End If
		If Rank >= 3 Then
			LBound3 = bounds(4)
			UBound3 = bounds(5)
			Length3 = UBound3 - LBound3 + 1
		Else
			Length3 = 1
		End If

		' allocate the array in memory
		Items = New T(Length1 * Length2 * Length3 - 1) {}
	End Sub

	''' <summary>
	''' Resizes the array preserving its previous contents.
	''' </summary>
	''' <param name="bounds">Array bounds are specified as lower1, [upper1], [lower2], [upper2], [lower3], [upper3]</param>
	Public Sub ReDimPreserve(ByVal ParamArray bounds() As Integer) Implements IVB6Array.ReDimPreserve
		' An array built without bounds has nothing to keep, so it is just dimensioned.
		If Rank = 0 Then [ReDim](bounds) : Return
		' The division is floating point, so an odd number of bounds never equals the rank and
		' is rejected.
		If bounds.Length / 2 <> Rank Then VB6Errors.SubscriptOutOfRange(Nothing)
		' The old contents must be cloned before ReDim reallocates Items, or there would be
		' nothing left to copy back.
		Dim newArray = Clone()
		[ReDim](bounds)
		' Copy moves only the subscripts present in both the old and the new bounds. Elements
		' outside the new bounds are dropped, and new slots keep the default of T.
		newArray.Copy(Me)
	End Sub

	''' <summary>
	''' Creates a new array from a VB6Array(Of T).
	''' </summary>
	''' <returns>The new array</returns>
	Public Function ToArray() As Array
		If Rank = 1 Then
			' A one-dimensional array hands out its own storage, not a copy.
			Return Items
		ElseIf Rank = 2 Then
			Dim arr(Length1 - 1, Length2 - 1) As T
			For i = 0 To Length1 - 1
				For j = 0 To Length2 - 1
					arr(i, j) = Me(i + LBound1, j + LBound2)
				Next
			Next
			Return arr
		Else
			Dim arr(Length1 - 1, Length2 - 1, Length3 - 1) As T
			For i = 0 To Length1 - 1
				For j = 0 To Length2 - 1
					For k = 0 To Length3 - 1
						arr(i, j, k) = Me(i + LBound1, j + LBound2, k + LBound3)
					Next
				Next
			Next
			Return arr
		End If
	End Function

	''' <summary>
	''' Gets the greatest available subscript for the indicated dimension of an array.
	''' </summary>
	''' <param name="rank">The dimension present in the array, or the rank of the array</param>
	''' <returns>The upper bound of the specified array rank</returns>
	Public Overloads Function UBound(Optional ByVal rank As Integer = 1) As Integer Implements IVB6Array.UBound
		If rank < 1 OrElse rank > Me.Rank Then VB6Errors.SubscriptOutOfRange(Nothing) : Return Nothing
		If rank = 1 Then
			Return UBound1
		ElseIf rank = 2 Then
			Return UBound2
		Else
			Return UBound3
		End If
	End Function

End Class
