''' <summary>
''' VBA type library enumerations, kept with their original numeric values.
''' </summary>
Public Class VBA
   <Flags>
   <VB6Object("VBA.VbStrConv")>
   Public Enum VbStrConv
      vbUpperCase = 1
      vbLowerCase = 2
      vbProperCase = 3
      vbWide = 4
      vbNarrow = 8
      vbKatakana = 16
      vbHiragana = 32
      vbUnicode = 64
      vbFromUnicode = 128
   End Enum
End Class
