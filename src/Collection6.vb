' Wraps a Visual Basic Collection so that it converts to and from VB6Variant and back to the inner
' collection. Indexes and before/after positions are first passed through GetDefaultMember6. A
' string index is then used as a key, after FixNullString, and any other value as a one-based
' position via CInt. Add stores a copy: a VB6Variant is rewrapped in a new one, an array is
' cloned, and any other value goes through GetVB6VariantValue.
Imports System.Collections
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Public Class Collection6
   Implements IEnumerable

   Private col As VB.Collection

   Public Sub New()
      MyBase.New()
      col = New VB.Collection
   End Sub

   ''' <summary>
   ''' The given collection is shared, not copied, so changes made through either the wrapper or the
   ''' collection are seen by both.
   ''' </summary>
   Friend Sub New(col As VB.Collection)
      MyBase.New()
      Me.col = col
   End Sub

   Shared Widening Operator CType(var As VB6Variant) As Collection6
      Return VB6Variant.ConvertToType(Of Collection6)(var)
   End Operator

   Shared Widening Operator CType(obj As Collection6) As VB6Variant
      Return VB6Variant.ConvertFromType(Of Collection6)(obj)
   End Operator

   Shared Widening Operator CType(var As VB.Collection) As Collection6
      Return New Collection6(var)
   End Operator

   ''' <summary>
   ''' Returns the inner collection itself, so changes made through the result also show up in this
   ''' wrapper.
   ''' </summary>
   Shared Widening Operator CType(obj As Collection6) As VB.Collection
      Return obj.col
   End Operator

   Default Public ReadOnly Property Item(index As Object) As Object
      Get
         index = GetDefaultMember6(index)
         If TypeOf index Is String Then
            Return col(FixNullString(index))
         End If
         Return col(CInt(index))
      End Get
   End Property

   Public ReadOnly Property Count As Integer
      Get
         Return col.Count
      End Get
   End Property

   Public Sub Remove(index As Object)
      index = GetDefaultMember6(index)
      If TypeOf index Is String Then
         col.Remove(FixNullString(index))
      Else
         col.Remove(CInt(index))
      End If
   End Sub

   Public Function Contains(Key As String) As Boolean
      Return col.Contains(Key)
   End Function

   Public Function ContainsKey(Key As String) As Boolean
      Return col.Contains(Key)
   End Function

   Public Sub Add(value As Object, Optional key As String = Nothing, Optional before As Object = Nothing,
                  Optional after As Object = Nothing)

      If TypeOf value Is VB6Variant Then
         value = New VB6Variant(value)
      ElseIf Not TypeOf value Is Array Then
         value = GetVB6VariantValue(value)
      Else
         value = CType(value, ICloneable).Clone
      End If

      before = GetDefaultMember6(before)
      after = GetDefaultMember6(after)
      col.Add(value, key, before, after)
   End Sub

   Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return col.GetEnumerator
   End Function

   Public Function ToList(Of T)() As IList(Of T)
      Dim res As New List(Of T)
      ' Each item is first cast to T by the loop variable and then passed through CTypeDynamic. An
      ' item that cannot be cast to T throws during the loop.
      For Each value As T In col
         res.Add(CTypeDynamic(value, GetType(T)))
      Next
      Return res
   End Function
End Class
