''' <summary>
''' VB runtime type library enumerations, kept with their original numeric values.
''' </summary>
Public Class VBRUN
   ''' <summary>
   ''' Unlike VbStrConv in the VBA class, these enums carry no Flags attribute, so each member is a
   ''' single value and not a bit to combine. Gaps in the numbering, and the negative vbCFRTF, are
   ''' kept exactly as listed.
   ''' </summary>
   <VB6Object("VBRUN.AsyncStatusCodeConstants")>
   Public Enum AsyncStatusCodeConstants
      vbAsyncStatusCodeError = 0
      vbAsyncStatusCodeEndSyncOperation = 16
   End Enum

   <VB6Object("VBRUN.AsyncTypeConstants")>
   Public Enum AsyncTypeConstants
      vbAsyncTypePicture = 0
      vbAsyncTypeFile = 1
      vbAsyncTypeByteArray = 2
   End Enum

   <VB6Object("VBRUN.ClipBoardConstants")>
   Public Enum ClipBoardConstants
      vbCFText = 1
      vbCFBitmap = 2
      vbCFMetafile = 3
      vbCFDIB = 8
      vbCFPalette = 9
      vbCFEMetafile = 14
      vbCFFiles = 15
      vbCFRTF = -16639
   End Enum
End Class
