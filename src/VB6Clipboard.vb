Imports System.Windows.Forms
<VB6Object("VB.Clipboard")>
Public Class VB6Clipboard

    Friend Sub New()
    End Sub

    Public Sub Clear()
        My.Computer.Clipboard.Clear()
    End Sub

    ''' <summary>
    ''' DIB shares the Bitmap name, so GetData and GetFormat treat the two constants alike. Any
    ''' number not listed gives an empty format name.
    ''' </summary>
    Private Function ClipboardConstant2DataFormat(format As Integer) As String
        Select Case format
            Case 2 ' Bitmap
                Return DataFormats.Bitmap
            Case 8 'DIB
                Return DataFormats.Bitmap
            Case 14 'Enhanced metafile
                Return DataFormats.EnhancedMetafile
            Case 15 ' File
                Return DataFormats.FileDrop
            Case 3 'Metafile
                Return DataFormats.MetafilePict
            Case 9 'Palette
                Return DataFormats.Palette
            Case -16639 ' RichText
                Return DataFormats.Rtf
            Case 1 ' Text
                Return DataFormats.Text
            Case Else
                Return ""
        End Select
    End Function

    Private Function ClipboardConstant2TextDataFormat(format As Integer) As TextDataFormat
        ' Only -16639 (RichText) selects RTF. Every other number, listed or not, reads and
        ' writes plain text.
        If format = -16639 Then
            Return TextDataFormat.Rtf
        Else
            Return TextDataFormat.Text
        End If
    End Function

    Public Function GetData(Optional format As VBRUN.ClipBoardConstants = VBRUN.ClipBoardConstants.vbCFBitmap) As Object
        Return My.Computer.Clipboard.GetData(ClipboardConstant2DataFormat(format))
    End Function

    Public Function GetFormat(format As VBRUN.ClipBoardConstants) As Boolean
        Return My.Computer.Clipboard.ContainsData(ClipboardConstant2DataFormat(format))
    End Function

    ''' <summary>
    ''' The default -1 skips the mapping and uses the overload without a format; any other
    ''' format, vbCFRTF (-16639) among them, goes through the mapping.
    ''' </summary>
    Public Function GetText(Optional format As Integer = -1) As String
        If format = -1 Then
            Return My.Computer.Clipboard.GetText()
        Else
            Return My.Computer.Clipboard.GetText(ClipboardConstant2TextDataFormat(format))
        End If
    End Function

    Public Sub SetData(data As Object, Optional format As VBRUN.ClipBoardConstants = VBRUN.ClipBoardConstants.vbCFBitmap)
        Dim dataObject As New DataObject(ClipboardConstant2DataFormat(format), data)
        ' A DIB is stored under Bitmap by the mapping and also under the Dib name, so readers
        ' asking for either format find it. Both go in one data object, since each call that
        ' sets the clipboard replaces what it held.
        If format = VBRUN.ClipBoardConstants.vbCFDIB Then
            dataObject.SetData(DataFormats.Dib, data)
        End If
        My.Computer.Clipboard.SetDataObject(dataObject)
    End Sub

    Public Sub SetText(str As String, Optional format As Integer = -1)
        If format <> -1 Then
            My.Computer.Clipboard.SetText(str, ClipboardConstant2TextDataFormat(format))
        Else
            My.Computer.Clipboard.SetText(str)
        End If
    End Sub

End Class
