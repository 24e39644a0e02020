Option Compare Text

Imports System.Reflection

''' <summary>
''' Replacements for .NET intrinsic functions which do not correspond to VB6 functions
''' </summary>
''' <remarks>
''' <para>
''' These corresponding methods from namespace Microsoft.VisualBasic rise arguments
''' exceptions if one of the argument is DbNull (IsNull6). By default, these functions
''' return the DbNull value instead of raising an exception.
''' </para>
''' <para>
''' The default behavior can be changed by setting the value of the 
''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
''' </para>
''' </remarks>
''' <seealso cref="ReturnedNullValues"/>
Public Module VB6VariantMethods

  ''' <summary>
  ''' The three fields are public and mutable, and every check below reads their current value.
  ''' Reassigning them, directly or through SetNullEmptyMissingValues, changes the behaviour for
  ''' all callers in the process.
  ''' </summary>
  Public Missing6 As Object = Missing.Value
  ''' <summary>
  ''' IsNull6 treats DBNull as Null regardless of this field.
  ''' </summary>
  Public Null6 As Object = DBNull.Value
  ''' <summary>
  ''' With Nothing here, IsEmpty6(Nothing) is True and IsNull6(Nothing) is False.
  ''' </summary>
  Public Empty6 As Object = Nothing

  ''' <summary>
  ''' Optional parameter defaults must be compile-time constants, so DBNull.Value and
  ''' Missing.Value cannot appear there. These strings serve as recognisable defaults instead. The
  ''' trailing vertical tab and form feed make a match with ordinary text unlikely.
  ''' </summary>
  Public Const MissingValue6 As String = "(Missing Value)" & vbVerticalTab & vbFormFeed
  Public Const MissingEmpty6 As String = "(Empty Value)" & vbVerticalTab & vbFormFeed
  Public Const MissingNull6 As String = "(Null Value)" & vbVerticalTab & vbFormFeed
  Friend Const EMPTYDATE As Date = #12/30/1899#


  ''' <summary>
  ''' Replaces the configured Null, Empty and Missing values. An argument left at its marker
  ''' default keeps the current value, so SetNullEmptyMissingValues(emptyValue:=0) changes only
  ''' Empty6.
  ''' </summary>
  Public Sub SetNullEmptyMissingValues(Optional ByVal nullValue As Object = MissingNull6,
                                       Optional ByVal emptyValue As Object = MissingEmpty6,
                                       Optional ByVal missingValue As Object = MissingValue6)

    ' String.Equals(Object) is ordinal and type-aware, so Option Compare Text does not apply
    ' here. Only the exact marker string counts as omitted, and any other argument, including
    ' Nothing, replaces the field.
    If Not MissingNull6.Equals(nullValue) Then
      Null6 = nullValue
    End If
    If Not MissingEmpty6.Equals(emptyValue) Then
      Empty6 = emptyValue
    End If
    If Not MissingValue6.Equals(missingValue) Then
      Missing6 = missingValue
    End If

  End Sub

  ''' <summary>
  ''' Assigns the values of VB6Variant arguments back to the original parameters
  ''' </summary>
  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant)
    ' When both sides hold arrays, the array inside the wrapper is written back, so the caller's
    ' variable ends up with the array itself and not a wrapper.
    If IsArray(par1) AndAlso var1.IsArray Then
      par1 = var1.Value
    ElseIf par1 IsNot Nothing OrElse var1.Value IsNot Nothing Then
      ' String, array and class-instance variables receive the wrapped value. A variable holding
      ' a boxed value type receives the VB6Variant wrapper itself.
      If IsReference(par1) Then
        par1 = var1.Value
      Else
        par1 = var1
      End If
    End If
  End Sub

  ''' <summary>
  ''' The fixed-arity overloads up to twenty pairs write back several ByRef variables in one call.
  ''' Each pair is handled exactly like the single-pair version.
  ''' </summary>
  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant)
    ' Pairs are applied left to right. If one variable is passed in two positions, the later
    ' pair decides its final value.
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant,
                                      ByRef par15 As Object, ByVal var15 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
    AssignVariantParameters6(par15, var15)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant,
                                      ByRef par15 As Object, ByVal var15 As VB6Variant,
                                      ByRef par16 As Object, ByVal var16 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
    AssignVariantParameters6(par15, var15)
    AssignVariantParameters6(par16, var16)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant,
                                      ByRef par15 As Object, ByVal var15 As VB6Variant,
                                      ByRef par16 As Object, ByVal var16 As VB6Variant,
                                      ByRef par17 As Object, ByVal var17 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
    AssignVariantParameters6(par15, var15)
    AssignVariantParameters6(par16, var16)
    AssignVariantParameters6(par17, var17)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant,
                                      ByRef par15 As Object, ByVal var15 As VB6Variant,
                                      ByRef par16 As Object, ByVal var16 As VB6Variant,
                                      ByRef par17 As Object, ByVal var17 As VB6Variant,
                                      ByRef par18 As Object, ByVal var18 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
    AssignVariantParameters6(par15, var15)
    AssignVariantParameters6(par16, var16)
    AssignVariantParameters6(par17, var17)
    AssignVariantParameters6(par18, var18)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant,
                                      ByRef par15 As Object, ByVal var15 As VB6Variant,
                                      ByRef par16 As Object, ByVal var16 As VB6Variant,
                                      ByRef par17 As Object, ByVal var17 As VB6Variant,
                                      ByRef par18 As Object, ByVal var18 As VB6Variant,
                                      ByRef par19 As Object, ByVal var19 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
    AssignVariantParameters6(par15, var15)
    AssignVariantParameters6(par16, var16)
    AssignVariantParameters6(par17, var17)
    AssignVariantParameters6(par18, var18)
    AssignVariantParameters6(par19, var19)
  End Sub

  Public Sub AssignVariantParameters6(ByRef par1 As Object, ByVal var1 As VB6Variant,
                                      ByRef par2 As Object, ByVal var2 As VB6Variant,
                                      ByRef par3 As Object, ByVal var3 As VB6Variant,
                                      ByRef par4 As Object, ByVal var4 As VB6Variant,
                                      ByRef par5 As Object, ByVal var5 As VB6Variant,
                                      ByRef par6 As Object, ByVal var6 As VB6Variant,
                                      ByRef par7 As Object, ByVal var7 As VB6Variant,
                                      ByRef par8 As Object, ByVal var8 As VB6Variant,
                                      ByRef par9 As Object, ByVal var9 As VB6Variant,
                                      ByRef par10 As Object, ByVal var10 As VB6Variant,
                                      ByRef par11 As Object, ByVal var11 As VB6Variant,
                                      ByRef par12 As Object, ByVal var12 As VB6Variant,
                                      ByRef par13 As Object, ByVal var13 As VB6Variant,
                                      ByRef par14 As Object, ByVal var14 As VB6Variant,
                                      ByRef par15 As Object, ByVal var15 As VB6Variant,
                                      ByRef par16 As Object, ByVal var16 As VB6Variant,
                                      ByRef par17 As Object, ByVal var17 As VB6Variant,
                                      ByRef par18 As Object, ByVal var18 As VB6Variant,
                                      ByRef par19 As Object, ByVal var19 As VB6Variant,
                                      ByRef par20 As Object, ByVal var20 As VB6Variant)
    AssignVariantParameters6(par1, var1)
    AssignVariantParameters6(par2, var2)
    AssignVariantParameters6(par3, var3)
    AssignVariantParameters6(par4, var4)
    AssignVariantParameters6(par5, var5)
    AssignVariantParameters6(par6, var6)
    AssignVariantParameters6(par7, var7)
    AssignVariantParameters6(par8, var8)
    AssignVariantParameters6(par9, var9)
    AssignVariantParameters6(par10, var10)
    AssignVariantParameters6(par11, var11)
    AssignVariantParameters6(par12, var12)
    AssignVariantParameters6(par13, var13)
    AssignVariantParameters6(par14, var14)
    AssignVariantParameters6(par15, var15)
    AssignVariantParameters6(par16, var16)
    AssignVariantParameters6(par17, var17)
    AssignVariantParameters6(par18, var18)
    AssignVariantParameters6(par19, var19)
    AssignVariantParameters6(par20, var20)
  End Sub

  ''' <summary>
  ''' Converts a value to a VB6Variant
  ''' </summary>
  Public Function CVar6(ByVal value As Object) As VB6Variant

    ' An existing wrapper is returned as is, so this function never wraps a VB6Variant a second
    ' time.
    If TypeOf value Is VB6Variant Then
      Return DirectCast(value, VB6Variant)
    End If

    Return New VB6Variant(value)

  End Function

  ''' <summary>
  ''' Converts an array to a zero-based array of VB6Variants
  ''' </summary>
  Public Function CVarArray6(ByVal value As Object) As Object

    ' Nothing and a wrapper holding Nothing both give Nothing rather than a type mismatch.
    If value Is Nothing OrElse GetVB6VariantValue(value) Is Nothing Then Return Nothing

    ' Only a wrapper holding an array is unwrapped here. VB6Variant arrays of rank 1 to 3 are
    ' returned as the same array without copying, so later changes through either reference are
    ' shared.
    If TypeOf value Is VB6Variant AndAlso
       DirectCast(value, VB6Variant).IsArray Then
      value = DirectCast(value, VB6Variant).Value
    ElseIf TypeOf value Is VB6Variant() OrElse
           TypeOf value Is VB6Variant(,) OrElse
           TypeOf value Is VB6Variant(,,) Then
      ' THE ARRAY IS ALREADY COMPATIBLE WITH VB6
      Return value
    End If

    ' Only ranks 1 to 3 are converted. Any other rank leaves the Select Case and reaches the
    ' type mismatch, and so does every value that is not an array.
    If TypeOf value Is Array Then

      Dim arr As Array = DirectCast(value, Array)
      Select Case arr.Rank
        Case 1
          ' Dim ret(n) declares upper bound n, so a source with upper bound 2 gives three
          ' elements, 0 to 2. An empty source has upper bound -1 and yields an empty array
          ' without entering the loop. Reading starts at index 0, so the source must be
          ' zero-based: with a lower bound of 1, GetValue(0) throws.
          Dim ret(arr.GetUpperBound(0)) As VB6Variant
          For i As Integer = 0 To ret.GetUpperBound(0)
            ' CVar6 keeps elements that are already VB6Variant and wraps everything else,
            ' including Nothing.
            ret(i) = CVar6(arr.GetValue(i))
          Next
          Return ret
        Case 2
          ' The same bounds rule applies per dimension: upper bounds 1 and 2 give a 2 by 3
          ' result.
          Dim ret(arr.GetUpperBound(0), arr.GetUpperBound(1)) As VB6Variant
          For i As Integer = 0 To ret.GetUpperBound(0)
            For j As Integer = 0 To ret.GetUpperBound(1)
              ret(i, j) = CVar6(arr.GetValue(i, j))
            Next
          Next
          Return ret
        Case 3
          Dim ret(arr.GetUpperBound(0), arr.GetUpperBound(1), arr.GetUpperBound(2)) As VB6Variant
          For i As Integer = 0 To ret.GetUpperBound(0)
            For j As Integer = 0 To ret.GetUpperBound(1)
              For k As Integer = 0 To ret.GetUpperBound(2)
                ret(i, j, k) = CVar6(arr.GetValue(i, j, k))
              Next
            Next
          Next
          Return ret
      End Select

    ElseIf TypeOf value Is IVB6Array Then

      Dim arr As IVB6Array = DirectCast(value, IVB6Array)
      Select Case arr.Rank
        Case 1
          ' The dimensions are 1-based. The result is zero-based, and its element i holds the
          ' source's element at the lower bound plus i in each dimension.
          Dim ret(arr.UBound(1) - arr.LBound(1)) As VB6Variant
          For i As Integer = 0 To ret.GetUpperBound(0)
            ret(i) = CVar6(arr.GetValue(i + arr.LBound(1)))
          Next
          Return ret
        Case 2
          Dim ret(arr.UBound(1) - arr.LBound(1), arr.UBound(2) - arr.LBound(2)) As VB6Variant
          For i As Integer = 0 To ret.GetUpperBound(0)
            For j As Integer = 0 To ret.GetUpperBound(1)
              ret(i, j) = CVar6(arr.GetValue(i + arr.LBound(1), j + arr.LBound(2)))
            Next
          Next
          Return ret
        Case 3
          Dim ret(arr.UBound(1) - arr.LBound(1), arr.UBound(2) - arr.LBound(2), arr.UBound(3) - arr.LBound(3)) As VB6Variant
          For i As Integer = 0 To ret.GetUpperBound(0)
            For j As Integer = 0 To ret.GetUpperBound(1)
              For k As Integer = 0 To ret.GetUpperBound(2)
                ret(i, j, k) = CVar6(arr.GetValue(i + arr.LBound(1), j + arr.LBound(2), k + arr.LBound(3)))
              Next
            Next
          Next
          Return ret
      End Select
    End If

    ' THROW A TYPE MISMATCH EXCEPTION IF THE VALUE IS NO VB6 COMPATIBLE ARRAY
    VB6Errors.TypeMismatch(Nothing)

    Return Nothing

  End Function

  ''' <summary>
  ''' Returns the internal value of a VB6 variant or replacements for special value types
  ''' </summary>
  ''' <param name="value">The object to get the internal type from</param>
  Public Function GetVB6VariantValue(ByVal value As Object) As Object

    ' Only one level is unwrapped. Other types, including Nothing, pass through unchanged.
    If Not value Is Nothing Then
      If TypeOf value Is VB6Variant Then
        value = DirectCast(value, VB6Variant).Value
      ElseIf TypeOf value Is IVB6FixedString Then
        value = DirectCast(value, IVB6FixedString).Value
      ElseIf TypeOf value Is StringBuilder6 Then
        ' A StringBuilder6 becomes its current text via ToString.
        value = DirectCast(value, StringBuilder6).ToString
      End If
    End If

    Return value

  End Function

#Region " Generic ValueTypes / Value-based Types "

  ''' <summary>
  ''' Checks whether a ValueType or value-based type is empty
  ''' </summary>
  Public Function IsEmpty6(ByVal obj As Object) As Boolean
    If TypeOf obj Is VB6Variant Then
      Return DirectCast(obj, VB6Variant).IsEmpty
    ElseIf Object.Equals(Empty6, obj) OrElse MissingEmpty6.Equals(obj) Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Checks whether a ValueType or value-based type is empty
  ''' </summary>
  Public Function IsEmpty6(ByVal var As VB6Variant) As Boolean
    ' This overload is chosen at compile time when the argument's static type is VB6Variant.
    Return var.IsEmpty
  End Function

#End Region

  ''' <summary>
  ''' Checks whether a value is the Missing6 constant or missing value
  ''' </summary>
  ''' <remarks>
  ''' This function also returns true if the value represents an empty array
  ''' </remarks>
  Public Function IsMissing6(ByVal value As Object) As Boolean
    If TypeOf value Is VB6Variant Then
      Return DirectCast(value, VB6Variant).IsMissing
    Else
      ' Any zero-length array counts as missing, not only an empty ParamArray, so an explicitly
      ' passed empty array is reported as missing too.
      Dim arr As Array = TryCast(value, Array)
      If Not arr Is Nothing AndAlso arr.Length = 0 Then
        Return True ' CHECKS FOR PARAMARRAY WITHOUT ELEMENTS
      ElseIf Not MissingValue6.Equals(value) AndAlso Not Missing6.Equals(value) Then
        Return False
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' Replaces the special optional parameter markers with the Empty, Null or Missing value
  ''' </summary>
  Public Sub FixOptionalParameter6(ByRef value As Object)
    ' For a wrapper, the marker is looked for in its value, and a match replaces the wrapper
    ' with a new one around the configured value. A wrapper holding anything else is kept.
    If TypeOf value Is VB6Variant Then
      Dim var As VB6Variant = DirectCast(value, VB6Variant)
      ' Markers are matched with ordinal String.Equals, so Option Compare Text has no effect and
      ' case variants are not treated as markers.
      If MissingEmpty6.Equals(var.Value) Then
        value = CVar6(Empty6)
      ElseIf MissingNull6.Equals(var.Value) Then
        value = CVar6(Null6)
      ElseIf MissingValue6.Equals(var.Value) Then
        value = CVar6(Missing6)
      End If
    ElseIf MissingEmpty6.Equals(value) Then
      ' Replacements read the module fields at call time, so a later SetNullEmptyMissingValues
      ' call does not touch parameters already fixed.
      value = Empty6
    ElseIf MissingNull6.Equals(value) Then
      value = Null6
    ElseIf MissingValue6.Equals(value) Then
      value = Missing6
    End If
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object, ByRef value5 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
    FixOptionalParameter6(value5)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object, ByRef value5 As Object, ByRef value6 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
    FixOptionalParameter6(value5)
    FixOptionalParameter6(value6)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object, ByRef value5 As Object, ByRef value6 As Object,
                                   ByRef value7 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
    FixOptionalParameter6(value5)
    FixOptionalParameter6(value6)
    FixOptionalParameter6(value7)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object, ByRef value5 As Object, ByRef value6 As Object,
                                   ByRef value7 As Object, ByRef value8 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
    FixOptionalParameter6(value5)
    FixOptionalParameter6(value6)
    FixOptionalParameter6(value7)
    FixOptionalParameter6(value8)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object, ByRef value5 As Object, ByRef value6 As Object,
                                   ByRef value7 As Object, ByRef value8 As Object, ByRef value9 As Object)
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
    FixOptionalParameter6(value5)
    FixOptionalParameter6(value6)
    FixOptionalParameter6(value7)
    FixOptionalParameter6(value8)
    FixOptionalParameter6(value9)
  End Sub

  Public Sub FixOptionalParameter6(ByRef value As Object, ByRef value2 As Object, ByRef value3 As Object,
                                   ByRef value4 As Object, ByRef value5 As Object, ByRef value6 As Object,
                                   ByRef value7 As Object, ByRef value8 As Object, ByRef value9 As Object,
                                   ByRef value10 As Object,
                                   Optional ByRef value11 As Object = Nothing,
                                   Optional ByRef value12 As Object = Nothing,
                                   Optional ByRef value13 As Object = Nothing,
                                   Optional ByRef value14 As Object = Nothing,
                                   Optional ByRef value15 As Object = Nothing,
                                   Optional ByRef value16 As Object = Nothing,
                                   Optional ByRef value17 As Object = Nothing,
                                   Optional ByRef value18 As Object = Nothing,
                                   Optional ByRef value19 As Object = Nothing,
                                   Optional ByRef value20 As Object = Nothing,
                                   Optional ByRef value21 As Object = Nothing,
                                   Optional ByRef value22 As Object = Nothing,
                                   Optional ByRef value23 As Object = Nothing,
                                   Optional ByRef value24 As Object = Nothing,
                                   Optional ByRef value25 As Object = Nothing,
                                   Optional ByRef value26 As Object = Nothing,
                                   Optional ByRef value27 As Object = Nothing,
                                   Optional ByRef value28 As Object = Nothing,
                                   Optional ByRef value29 As Object = Nothing,
                                   Optional ByRef value30 As Object = Nothing,
                                   Optional ByRef value31 As Object = Nothing,
                                   Optional ByRef value32 As Object = Nothing,
                                   Optional ByRef value33 As Object = Nothing,
                                   Optional ByRef value34 As Object = Nothing,
                                   Optional ByRef value35 As Object = Nothing,
                                   Optional ByRef value36 As Object = Nothing,
                                   Optional ByRef value37 As Object = Nothing,
                                   Optional ByRef value38 As Object = Nothing,
                                   Optional ByRef value39 As Object = Nothing,
                                   Optional ByRef value40 As Object = Nothing,
                                   Optional ByRef value41 As Object = Nothing,
                                   Optional ByRef value42 As Object = Nothing,
                                   Optional ByRef value43 As Object = Nothing,
                                   Optional ByRef value44 As Object = Nothing,
                                   Optional ByRef value45 As Object = Nothing,
                                   Optional ByRef value46 As Object = Nothing,
                                   Optional ByRef value47 As Object = Nothing,
                                   Optional ByRef value48 As Object = Nothing,
                                   Optional ByRef value49 As Object = Nothing,
                                   Optional ByRef value50 As Object = Nothing)
    ' Parameters 11 to 50 default to Nothing, which matches no marker and stays Nothing, so
    ' callers may pass any count from 10 to 50. With fewer than ten arguments a smaller overload
    ' is chosen.
    FixOptionalParameter6(value)
    FixOptionalParameter6(value2)
    FixOptionalParameter6(value3)
    FixOptionalParameter6(value4)
    FixOptionalParameter6(value5)
    FixOptionalParameter6(value6)
    FixOptionalParameter6(value7)
    FixOptionalParameter6(value8)
    FixOptionalParameter6(value9)
    FixOptionalParameter6(value10)
    FixOptionalParameter6(value11)
    FixOptionalParameter6(value12)
    FixOptionalParameter6(value13)
    FixOptionalParameter6(value14)
    FixOptionalParameter6(value15)
    FixOptionalParameter6(value16)
    FixOptionalParameter6(value17)
    FixOptionalParameter6(value18)
    FixOptionalParameter6(value19)
    FixOptionalParameter6(value20)
    FixOptionalParameter6(value21)
    FixOptionalParameter6(value22)
    FixOptionalParameter6(value23)
    FixOptionalParameter6(value24)
    FixOptionalParameter6(value25)
    FixOptionalParameter6(value26)
    FixOptionalParameter6(value27)
    FixOptionalParameter6(value28)
    FixOptionalParameter6(value29)
    FixOptionalParameter6(value30)
    FixOptionalParameter6(value31)
    FixOptionalParameter6(value32)
    FixOptionalParameter6(value33)
    FixOptionalParameter6(value34)
    FixOptionalParameter6(value35)
    FixOptionalParameter6(value36)
    FixOptionalParameter6(value37)
    FixOptionalParameter6(value38)
    FixOptionalParameter6(value39)
    FixOptionalParameter6(value40)
    FixOptionalParameter6(value41)
    FixOptionalParameter6(value42)
    FixOptionalParameter6(value43)
    FixOptionalParameter6(value44)
    FixOptionalParameter6(value45)
    FixOptionalParameter6(value46)
    FixOptionalParameter6(value47)
    FixOptionalParameter6(value48)
    FixOptionalParameter6(value49)
    FixOptionalParameter6(value50)
  End Sub

  ''' <summary>
  ''' Checks whether a value is a DbNull or Null value
  ''' </summary>
  Public Function IsNull6(ByVal obj As Object) As Boolean
    If TypeOf obj Is VB6Variant Then
      Return DirectCast(obj, VB6Variant).IsNull
    ElseIf Object.Equals(Null6, obj) OrElse MissingNull6.Equals(obj) Then
      Return True
    ElseIf obj Is Nothing Then
      Return False
    ElseIf TypeOf obj Is DBNull Then
      Return True
    ElseIf IsObject6(obj) Then
      Dim x As Object = VB6SpecialMethods.GetDefaultMember6(obj, New Object() {})
      ' Recursion happens only when the default member yields a different value. A default
      ' member that returns the object itself ends the check with False.
      If x IsNot obj Then Return IsNull6(x)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Checks whether a value is a DbNull or Null value
  ''' </summary>
  Public Function IsNull6(ByVal var As VB6Variant) As Boolean
    ' This overload is chosen at compile time when the argument's static type is VB6Variant.
    Return var.IsNull
  End Function

  ''' <summary>
  ''' Checks whether the value is an object
  ''' </summary>
  Public Function IsObject6(ByVal value As Object) As Boolean
    ' Nothing counts as an object, as an unset object reference does in VB6.
    If value Is Nothing Then Return True

    If TypeOf value Is VB6Variant Then
      Dim var As VB6Variant = DirectCast(value, VB6Variant)
      ' A wrapper is an object only when its VarType is Object or DataObject.
      If var.VarType = VariantType.Object OrElse
         var.VarType = VariantType.DataObject Then Return True
    Else
      ' Null, its marker, DBNull and Empty values are never objects.
      If Not Object.Equals(Null6, value) AndAlso
         Not MissingNull6.Equals(value) AndAlso
         Not TypeOf value Is DBNull AndAlso
         Not IsEmpty6(value) Then
        Dim type As Type = value.GetType
        If Not type.Equals(GetType(String)) AndAlso
           Not type.IsValueType AndAlso
           Not type.IsArray Then
          Return True
        End If
      End If
    End If

    Return False
  End Function

  ''' <summary>
  ''' Checks whether the value is an object
  ''' </summary>
  ''' <remarks>
  ''' The reason why we need an additional method for string values is that
  ''' strings are objects in .NET and the null values besides is a string as
  ''' well. But strings are not objects in VB6 why this method returns False
  ''' for strings or the MissingNull6 string.
  ''' </remarks>
  Public Function IsObject6(ByVal var As VB6Variant) As Boolean
    ' This overload is chosen at compile time when the argument's static type is VB6Variant.
    Return IsObject6(CObj(var))
  End Function

  Public Function IsObject6(ByVal value As String) As Boolean

    ' STRING VALUES ARE NEVER OBJECTS IN VB6
    Return False

  End Function

  ''' <summary>
  ''' Calls a method or sets/gets a property, given its name as a string
  ''' </summary>
  Public Function CallByName6(ByVal obj As Object, ByVal ProcName As String,
                              ByVal CallType As CallType, ByVal Args As Object()) As Object
    ' Null on the target raises the invalid-use-of-Null error instead of returning the
    ' configured null value. A wrapped target is unwrapped by CheckIsNull before the late-bound
    ' call, but Args are passed on unchanged.
    If CheckIsNull(obj) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return CallByName(obj, ProcName, CallType, Args)
  End Function

  ''' <summary>
  ''' Returns True when IsNull6 reports Null and puts the configured null value into obj;
  ''' otherwise unwraps a VB6Variant. Wrappers either return obj after a True result, handing back
  ''' the configured value, or raise the invalid-use-of-Null error.
  ''' </summary>
  Private Function CheckIsNull(ByRef obj As Object) As Boolean

    ' Null is tested before unwrapping, so a wrapper holding Null also yields the configured
    ' replacement.
    If IsNull6(obj) Then
      ' obj is ByRef here, but the public wrappers take their own parameters ByVal, so the
      ' caller's variable is never changed by this replacement.
      obj = VB6Config.ReturnedNullValue
      Return True
    ElseIf Not obj Is Nothing AndAlso TypeOf obj Is VB6Variant Then
      Dim var As VB6Variant = DirectCast(obj, VB6Variant)
      ' Only VB6Variant is unwrapped, and the Microsoft.VisualBasic functions then receive the
      ' raw value. Fixed strings and StringBuilder6 are passed on as they are.
      obj = var.Value
    End If
    Return False

  End Function

  ''' <summary>
  ''' Converts a number to a character from character code
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Chr6(ByVal obj As Object) As Object
    ' Chr6(65) gives "A". CInt rounds half to even, so 65.5 becomes 66 and gives "B". ToString
    ' turns the Char into a String.
    If CheckIsNull(obj) Then Return obj
    Return Chr(CInt(obj)).ToString
  End Function

  ''' <summary>
  ''' Returns a <see cref="DateTime"/> variable containing the date information
  ''' and the modified date to which this part was added.
  ''' </summary>
  Public Function DateAdd6(ByVal Interval As DateInterval, ByVal Number As Double, ByVal DateValue As Date) As Date
    ' A Date argument cannot be Null, so this typed overload needs no check.
    Return DateAdd(Interval, Number, DateValue)
  End Function

  ''' <summary>
  ''' Returns a <see cref="DateTime"/> variable containing the date information
  ''' and the modified date to which this part was added.
  ''' </summary>
  Public Function DateAdd6(ByVal Interval As String, ByVal Number As Double, ByVal DateValue As Object) As Date
    ' Unlike the string wrappers, this wrapper raises the invalid-use-of-Null error on Null,
    ' because the Date return type cannot carry the configured null value.
    If CheckIsNull(DateValue) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return DateAdd(Interval, Number, DateValue)
  End Function

  ''' <summary>
  ''' Returns the difference between two dates.
  ''' </summary>
  Public Function DateDiff6(ByVal Interval As DateInterval, ByVal Date1 As Date, ByVal Date2 As Date,
                            Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                            Optional ByVal WeekOfYear As FirstWeekOfYear = Microsoft.VisualBasic.FirstWeekOfYear.Jan1) As Long
    ' The typed overload takes Date values, which cannot be Null, so no check is made.
    Return DateDiff(Interval, Date1, Date2, DayOfWeek, WeekOfYear)
  End Function

  ''' <summary>
  ''' Returns the difference between two dates.
  ''' </summary>
  Public Function DateDiff6(ByVal Interval As String, ByVal Date1 As Object, ByVal Date2 As Object,
                            Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                            Optional ByVal WeekOfYear As FirstWeekOfYear = Microsoft.VisualBasic.FirstWeekOfYear.Jan1) As Long
    ' OrElse stops at the first Null date, so Date2 is neither checked nor unwrapped when Date1
    ' is Null. The result counts interval boundaries crossed from Date1 to Date2 and is negative
    ' when Date2 is earlier. With "yyyy", the last day of one year to the first day of the next
    ' gives 1.
    If CheckIsNull(Date1) OrElse CheckIsNull(Date2) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return DateDiff(Interval, Date1, Date2, DayOfWeek, WeekOfYear)
  End Function

  ''' <summary>
  ''' Returns an integer containing the specified component of a given date.
  ''' </summary>
  Public Function DatePart6(ByVal Interval As DateInterval, ByVal DateValue As Date,
                            Optional ByVal FirstDayOfWeekValue As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                            Optional ByVal FirstWeekOfYearValue As FirstWeekOfYear = Microsoft.VisualBasic.FirstWeekOfYear.Jan1) As Integer
    Return DatePart(Interval, DateValue, FirstDayOfWeekValue, FirstWeekOfYearValue)
  End Function

  ''' <summary>
  ''' Returns an integer containing the specified component of a given date.
  ''' </summary>
  Public Function DatePart6(ByVal Interval As String, ByVal DateValue As Object,
                            Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                            Optional ByVal WeekOfYear As FirstWeekOfYear = Microsoft.VisualBasic.FirstWeekOfYear.Jan1) As Integer
    ' DatePart returns Integer, which cannot carry the configured null value, so Null raises the
    ' error. Sunday and Jan1 apply when the caller gives no week settings.
    If CheckIsNull(DateValue) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return DatePart(Interval, DateValue, DayOfWeek, WeekOfYear)
  End Function

  ''' <summary>
  ''' Returns a string associated with an operating-system environment variable (wrapper function)
  ''' </summary>
  Public Function Environ6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj

    ' A String is always looked up by name, even one holding digits such as "1". Any other value
    ' is converted with CInt and read by position, where Environ(1) returns the first variable
    ' as "NAME=value".
    If TypeOf obj Is String Then
      Return Environ(obj.ToString)
    End If
    Return Environ(CInt(obj))
  End Function

  ''' <summary>
  ''' Returns the integer portion of a number (wrapper function)
  ''' </summary>
  Public Function Fix6(ByVal obj As Object) As Object
    ' Fix truncates toward zero: -2.5 gives -2, while Int6 gives -3. For 2.5 both give 2.
    If CheckIsNull(obj) Then Return obj
    Return Fix(obj)
  End Function

  ''' <summary>
  ''' Returns a formatted string that represents a number value or boolean as currency
  ''' </summary>
  Public Function FormatCurrency6(ByVal Expression As Object,
                                  Optional ByVal NumDigitsAfterDecimal As Integer = -1,
                                  Optional ByVal IncludeLeadingDigit As TriState = TriState.UseDefault,
                                  Optional ByVal UseParensForNegativeNumbers As TriState = TriState.UseDefault,
                                  Optional ByVal GroupDigits As TriState = TriState.UseDefault) As String
    ' NumDigitsAfterDecimal -1 and TriState.UseDefault take the regional settings. The String
    ' return cannot carry the configured null value, so Null raises the error.
    If CheckIsNull(Expression) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return FormatCurrency(Expression, NumDigitsAfterDecimal, IncludeLeadingDigit, UseParensForNegativeNumbers, GroupDigits)
  End Function

  ''' <summary>
  ''' Returns a formatted number value
  ''' </summary>
  Public Function FormatNumber6(ByVal Expression As Object,
                                Optional ByVal NumDigitsAfterDecimal As Integer = -1,
                                Optional ByVal IncludeLeadingDigit As TriState = TriState.UseDefault,
                                Optional ByVal UseParensForNegativeNumbers As TriState = TriState.UseDefault,
                                Optional ByVal groupDigits As TriState = TriState.UseDefault) As String
    If CheckIsNull(Expression) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return FormatNumber(Expression, NumDigitsAfterDecimal, IncludeLeadingDigit, UseParensForNegativeNumbers, groupDigits)
  End Function

  ''' <summary>
  ''' Returns a string expression formatted as a percentage
  ''' </summary>
  Public Function FormatPercent6(ByVal Expression As Object,
                                 Optional ByVal NumDigitsAfterDecimal As Integer = -1,
                                 Optional ByVal IncludeLeadingDigit As TriState = TriState.UseDefault,
                                 Optional ByVal UseParensForNegativeNumbers As TriState = TriState.UseDefault,
                                 Optional ByVal GroupDigits As TriState = TriState.UseDefault) As String
    ' FormatPercent multiplies by 100: 0.256 with one digit after the decimal gives 25.6
    ' followed by the percent sign.
    If CheckIsNull(Expression) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return FormatPercent(Expression, NumDigitsAfterDecimal, IncludeLeadingDigit, UseParensForNegativeNumbers, GroupDigits)
  End Function

  ''' <summary>
  ''' Returns a string representing the hexadecimal value of a number (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Hex6(ByVal obj As Object) As Object
    ' Hex6(255) gives "FF". An Integer of -1 gives "FFFFFFFF", the two's complement of its 32
    ' bits.
    If CheckIsNull(obj) Then Return obj
    Return Hex(obj)
  End Function

  ''' <summary>
  ''' Returns the integer portion of a number (wrapper function)
  ''' </summary>
  Public Function Int6(ByVal obj As Object) As Object
    ' Int rounds down: -2.5 gives -3, while Fix6 gives -2.
    If CheckIsNull(obj) Then Return obj
    Return Int(obj)
  End Function

  ''' <summary>
  ''' Returns a string representing the octal value of a number  (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Oct6(ByVal obj As Object) As Object
    ' Oct6(8) gives "10".
    If CheckIsNull(obj) Then Return obj
    Return Oct(obj)
  End Function

  ''' <summary>
  ''' Returns the current directory as a string (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function CurDir6(Optional ByVal obj As Object = "") As Object
    If CheckIsNull(obj) Then Return obj
    ' With the default configuration, Nothing passes the Null check and is treated like the
    ' empty string, giving the current directory of the current drive.
    If obj Is Nothing OrElse obj.ToString.Length = 0 Then
      Return CurDir()
    Else
      ' Only the first character is used as the drive letter, so "D:\Data" asks for the current
      ' directory of drive D.
      Return CurDir(CStr(obj)(0))
    End If
  End Function

  ''' <summary>
  ''' Returns the double interpretation contained in a passed object (wrapper function)
  ''' </summary>
  Public Function Val6(ByVal obj As Object) As Double
    ' Val reads the leading numeric part: "12abc" gives 12 and "abc" gives 0. The Double return
    ' cannot carry the configured null value, so Null raises the error.
    If CheckIsNull(obj) Then VB6Errors.InvalidUseOfNull(Nothing)
    Return Val(obj)
  End Function

  ''' <summary>
  '''  Returns a string containing characters from the left side of a string (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Left6(ByVal obj As Object, ByVal length As Object) As Object
    ' obj is checked before length, so when both are Null the replacement comes from obj. The
    ' second check is reached only when obj is not Null.
    If CheckIsNull(obj) Then Return obj
    If CheckIsNull(length) Then Return length
    ' CStr converts non-string input first, so Left6(12345, 2) gives "12". CInt rounds half to
    ' even, so a length of 2.5 becomes 2. A negative length makes Left throw an
    ' ArgumentException, and a length beyond the end returns the whole string.
    Return Left(CStr(obj), CInt(length))
  End Function

  ''' <summary>
  ''' Returns a string containing characters from the right side of a string (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Right6(ByVal obj As Object, ByVal length As Object) As Object
    If CheckIsNull(obj) Then Return obj
    If CheckIsNull(length) Then Return length
    ' Right6("Hello", 3) gives "llo". A negative length throws an ArgumentException.
    Return Right(CStr(obj), CInt(length))
  End Function

  ''' <summary>
  ''' Returns a string containing a specified number of characters from a string (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Mid6(ByVal obj As Object, ByVal start As Object) As Object
    If CheckIsNull(obj) Then Return obj
    If CheckIsNull(start) Then Return start
    ' start is 1-based: Mid6("Hello", 2) gives "ello". A start of 0 or less makes Mid throw an
    ' ArgumentException.
    Return Mid(CStr(obj), CInt(start))
  End Function

  ''' <summary>
  ''' Returns a string containing a specified number of characters from a string (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Mid6(ByVal obj As Object, ByVal start As Object, ByVal length As Object) As Object
    If CheckIsNull(obj) Then Return obj
    If CheckIsNull(start) Then Return start
    If CheckIsNull(length) Then Return length
    ' Mid6("Hello", 2, 3) gives "ell". A length running past the end is cut at the end of the
    ' string.
    Return Mid(CStr(obj), CInt(start), CInt(length))
  End Function

  ''' <summary>
  ''' Returns a copy of a string without leading spaces (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function LTrim6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj
    ' Non-string input is converted with CStr first. Tabs and line breaks are kept.
    Return LTrim(CStr(obj))
  End Function

  ''' <summary>
  ''' Returns a copy of a string without trailing spaces (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function RTrim6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj
    ' Non-string input is converted with CStr first. Tabs and line breaks are kept.
    Return RTrim(CStr(obj))
  End Function

  ''' <summary>
  ''' Returns a copy of a string without leading or trailing spaces (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Trim6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj
    ' Non-string input is converted with CStr first. Tabs and line breaks are kept.
    Return Trim(CStr(obj))
  End Function

  ''' <summary>
  ''' Returns a string in which the character codes specified in a string have been converted to lowercase  (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function LCase6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj
    ' Non-string input is converted with CStr first, so a number comes back as its text.
    Return LCase(CStr(obj))
  End Function

  ''' <summary>
  ''' Returns a string in which the character codes specified in a string have been converted to uppercase  (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function UCase6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj
    ' Non-string input is converted with CStr first, so a number comes back as its text.
    Return UCase(CStr(obj))
  End Function

  ''' <summary>
  ''' Returns a string containing a specified number of spaces (wrapper function)
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This function returns the DbNull value if it is called with the Null value
  ''' or with no argument.
  ''' </para>
  ''' <para>
  ''' The default behavior can be changed by setting the value of the 
  ''' VB6Config.ReturnedNullValue property (see enumeration ReturnedNullValues).
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReturnedNullValues"/>
  Public Function Space6(ByVal obj As Object) As Object
    If CheckIsNull(obj) Then Return obj
    ' Space6(3) gives three spaces. CInt rounds 2.5 to 2, and a negative count makes Space throw
    ' an ArgumentException.
    Return Space(CInt(obj))
  End Function

End Module
