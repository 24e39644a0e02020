' Checks an encoded id against an assembly and, only if the check passes, stores the id's low byte
' in a private static EventBits field of a given type. GetId builds such an id from a list of
' class names, and SetId rebuilds it from the assembly's own classes and compares the two.
Imports System.Reflection
Public Class LibraryInitializer
   ''' <summary>
   ''' Returns True if loaded from DorteTia key file
   ''' </summary>
   Public Function CAK(asm As Assembly) As Boolean
      ' Reads the first eight bytes of the public key token as an Int64 and compares it with fixed
      ' values.
      Select Case BitConverter.ToInt64(asm.GetName().GetPublicKeyToken(), 0)
         Case -6613693647718145937L : Return True
         Case -2250423978356961476L : Return True
         Case 862223956695291040L : Return True
         Case Else
            Return False
      End Select
   End Function

   Public Sub SetId(asm As Assembly, vb6utilsType As Type, id As Long)
      Dim id0 = id
      ' GetId always returns a multiple of 13, so for ids it produced this division is exact. The
      ' low byte then holds the event bits and the rest is the seed.
      id /= 13
      Dim eventBits As Integer = id And &HFF
      id >>= 8

      Dim invalid = False

      If id Mod 792347L = 0 Then invalid = True

      If id Mod 438567L = 0 Then
         ' test for DorteTia key file:
         invalid = Not CBool(Me.GetType().InvokeMember("CAK", BindingFlags.InvokeMethod, Nothing, Me, New Object() {vb6utilsType.Assembly}))
      Else
         ' get class names
         Dim nsNames$ = ""
         ' Collects the names of top-level classes, leaving out delegates, "My" types,
         ' compiler-generated types and special names. Each name is followed by a comma, and this
         ' list is fed back into GetId.
         For Each type In asm.GetTypes()
            If type.IsClass AndAlso Not type.IsNested AndAlso Not type.FullName.Contains(".My.") Then
               If Not IsSpecialCSharpClassName(type.Name) AndAlso Not type.IsSubclassOf(GetType([Delegate])) AndAlso Not type.FullName.StartsWith("<PrivateImplementationDetails>") Then
                  nsNames &= type.Name & ","
               End If
            End If
         Next
         If CLng(Me.GetType().InvokeMember("GetId", BindingFlags.InvokeMethod, Nothing, Me, New Object() {vb6utilsType.Assembly, nsNames, eventBits})) <> id0 Then
            invalid = True
         End If
      End If
      If Not invalid Then
         vb6utilsType.InvokeMember("EventBits",
                                   BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.SetField,
                                   Nothing, Nothing, {eventBits})
      End If
   End Sub

   Public Function GetId(asm As Assembly, text As String, bits As Integer) As Long
      ' text: semicolon separated list of commma separated class names, e.g.
      ' "DataGridViewCheckBoxCell,DataGridViewButtonCell;DataGridViewLinkCell,DataGridViewTextBoxCell"

      bits = bits And &HFF
      Dim pos = 0, res As Long = 0
      ' Each character code is weighted by the square of its 1-based position within its name, and
      ' the position resets after every comma or semicolon. "Ab" gives 65*1 + 98*4 = 457.
      For i = 0 To text.Length - 1
         pos += 1
         Select Case text(i)
            Case ";", ","
               pos = 0
            Case Else
               res += AscW(text(i)) * pos * pos
         End Select
      Next

      If CBool(Me.GetType().InvokeMember("CAK", BindingFlags.InvokeMethod, Nothing, Me, New Object() {asm})) Then
         res *= If((bits And 1) <> 0, 45239L, 438567L)
      Else
         res *= 792347L
      End If

      ' shift the seed left by 1 byte and use the bottom byte as the setting:
      res <<= 8
      ' The seed moves up one byte and the masked bits fill the low byte, which SetId takes apart
      ' again.
      res = res Or bits

      ' use a prime number:
      Return res * 13
   End Function
End Class
