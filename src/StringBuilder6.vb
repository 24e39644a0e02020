Imports System.Text
Imports System.Runtime.CompilerServices

''' <summary>
''' VB6 limits the length of both left and right side of an expression with the + operator.
''' </summary>
''' <remarks>
''' StringBuilder6 implements as custom "+=" operator
''' </remarks>
Public Class StringBuilder6

    ''' <summary>
    ''' Every operator appends to this one buffer, so repeated += grows a single builder instead
    ''' of building new strings.
    ''' </summary>
    Public ReadOnly Property Buffer As New StringBuilder

    ''' <summary>
    ''' Both + and &amp; change op1 in place and return the same instance, so a = b + "x" also
    ''' changes b. A Nothing op1 throws.
    ''' </summary>
    Public Shared Operator +(op1 As StringBuilder6, op2 As String) As StringBuilder6
        op1.Buffer.Append(op2)
        Return op1
    End Operator

    Public Shared Operator &(op1 As StringBuilder6, op2 As String) As StringBuilder6
        op1.Buffer.Append(op2)
        Return op1
    End Operator

    Public Overrides Function ToString() As String
        Return Buffer.ToString
    End Function

    Public Shared Widening Operator CType(op As StringBuilder6) As String
        Return op.ToString
    End Operator

    ''' <summary>
    ''' Each conversion from a String creates a new builder seeded with that string.
    ''' </summary>
    Public Shared Widening Operator CType(str As String) As StringBuilder6
        Dim s As New StringBuilder6
        s.Buffer.Append(str)
        Return s
    End Operator

    Public Shared Widening Operator CType(var As VB6Variant) As StringBuilder6
        Return VB6Variant.ConvertToType(Of StringBuilder6)(var)
    End Operator

    Public Shared Widening Operator CType(obj As StringBuilder6) As VB6Variant
        Return VB6Variant.ConvertFromType(Of StringBuilder6)(obj)
    End Operator

End Class
