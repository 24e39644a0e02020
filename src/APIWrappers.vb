' Wraps a few kernel32 and user32 calls behind plain functions: reading a volume's serial number,
' getting a path's short form, and testing text for double-byte lead bytes in the system ANSI code
' page. Most of the module is message, sound and help constants and private Declare statements.
' The public functions do not depend on each other, so no call order is needed.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module APIWrappers

#Region "Direct API"

   Public Const WM_SETREDRAW As Integer = &HB
   Const WM_CHANGEUISTATE = &H127, WM_QUERYUISTATE = &H129, UIS_SET = 1, UIS_CLEAR = 2,
         UISF_HIDEACCEL As Int16 = &H2, UIS_INITIALIZE = 3, UISF_HIDEFOCUS As Int16 = &H1
   Const ICC_ANIMATE_CLASS As Int16 = &H80

   Const _
      WM_USER As Integer = &H400,
      ACM_PLAY As Integer = WM_USER + 101,
      ACM_STOP As Integer = WM_USER + 102
   ''' <summary>
   ''' Picks the animation-control open message that matches the platform's default character size.
   ''' A size of 1 means ANSI strings, so the ANSI form at WM_USER + 100 is used; otherwise the wide
   ''' form at WM_USER + 103 is used. The value is fixed once, when the module initializes.
   ''' </summary>
   Private ACM_OPEN As Integer = If(Marshal.SystemDefaultCharSize = 1, WM_USER + 100, WM_USER + 103)
   Const SND_SYNC As Integer = &H0, SND_ASYNC As Integer = &H1, SND_MEMORY As Integer = &H4,
      SND_ALIAS As Integer = &H10000, SND_NODEFAULT As Integer = &H2, SND_FILENAME As Integer = &H20000,
      SND_RESOURCE As Integer = &H40004

   Const HELP_COMMAND As Integer = &H102,
         HELP_CONTENTS As Integer = 3, HELP_CONTEXT As Integer = &H1, HELP_CONTEXTMENU As Integer = &HA,
         HELP_CONTEXTPOPUP As Integer = &H8, HELP_FINDER As Integer = &HB, HELP_FORCEFILE As Integer = &H9,
         HELP_HELPONHELP As Integer = &H4, HELP_INDEX As Integer = &H3, HELP_KEY As Integer = &H101,
         HELP_MULTIKEY As Integer = &H201, HELP_PARTIALKEY As Integer = &H105, HELP_QUIT As Integer = &H2,
         HELP_SETCONTENTS As Integer = &H5, HELP_SETINDEX As Integer = &H5, HELP_SETPOPUP_POS As Integer = &HD,
         HELP_SETWINPOS As Integer = &H203
   Const WM_SYSCOMMAND As Integer = &H112, SC_CONTEXTHELP As Integer = &HF180
   Const HH_DISPLAY_TOPIC As Integer = &H0, HH_DISPLAY_TOC As Integer = &H1,
         HH_DISPLAY_INDEX As Integer = &H2, HH_DISPLAY_SEARCH As Integer = &H3,
         HH_HELP_CONTEXT As Integer = &HF, HH_DISPLAY_TEXT_POPUP As Integer = &HE,
         HH_HELP_CONTEXTMENU As Integer = &H10, HH_CLOSE_ALL As Integer = &H12

   Private lastCallTime As DateTime = DateTime.MinValue

   Const LB_SETCARETINDEX As Integer = 414

   Private Declare Function GetShortPathName Lib "kernel32.dll" Alias "GetShortPathNameA" (ByRef lpszLongPath As String, lpszShortPath As StringBuilder, cchBuffer As Integer) As Integer

   Private Declare Function GetVolumeInformation Lib "kernel32.dll" Alias "GetVolumeInformationA" (ByRef lpRootPathName As String,
                                 lpVolumeNameBuffer As StringBuilder, nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer,
                                 ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer,
                                 lpFileSystemNameBuffer As StringBuilder, nFileSystemNameSize As Integer) As Boolean

   Function GetSerialNumber(ByVal path As String) As Integer
      ' A bare drive such as "C:" becomes "C:\", because the volume call expects a root path that
      ' ends in a backslash. "C:\" and longer paths do not match the pattern and pass through
      ' unchanged.
      If Regex.IsMatch(path, "^\w:$") Then path += "\"

      Dim SerialNum As Integer
      Dim maximumComponentLength As Integer
      Dim fileSystemFlags As Integer
      ' Only the serial number is wanted, so both name buffers are passed as Nothing. The Boolean
      ' result is not checked, so a failed call returns the default of zero.
      GetVolumeInformation(path, Nothing, 256, SerialNum, maximumComponentLength, fileSystemFlags, Nothing, 256)
      Return SerialNum
   End Function

   Function GetShortFileName(ByVal fileName As String) As String

      ' GetShortPathNameA writes into this 512-character buffer and returns the number of
      ' characters written, or zero on failure. The Substring then cuts the text to that length,
      ' so a failure gives a zero-length result.
      Dim shortPath As StringBuilder = New StringBuilder(512)

      '# Obtain the short path name.
      Dim result As Integer = GetShortPathName(fileName, shortPath, shortPath.Capacity)

      '# Return the short path name.
      Return shortPath.ToString.Substring(0, result)
   End Function

   Private GW_OWNER As Integer = 4
   Const SW_SHOW As Integer = 5
   Const SW_RESTORE As Integer = 9
   Const SRCCOPY As Integer = &HCC0020

   ''' <summary>
   ''' Both SendMessage overloads use the same entry point and differ only in the handle type. A
   ''' HandleRef keeps its owning object alive for the length of the native call.
   ''' </summary>
   Private Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr,
                                                                               ByVal iMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
   Private Declare Function SendMessageA Lib "user32.dll" (ByVal hwnd As HandleRef, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
   Private Declare Unicode Function SendMessageW Lib "user32.dll" (ByVal hwnd As HandleRef, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
   <DllImport("user32.dll", CharSet:=CharSet.Auto)>
   Private Function PostMessage(hWnd As IntPtr, Msg As Integer, wParam As Integer,
                                ByVal lParam As Integer) As Boolean
   End Function
   Private Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessageA" (hwnd As HandleRef, wMsg As Integer,
                                                                               wParam As Integer, lParam As Integer) As Integer

   ''' <summary>
   ''' Passes the byte straight to IsDBCSLeadByte, which tests it against the current ANSI code
   ''' page.
   ''' </summary>
   Public Function IsDBCSLeadingByte(testChar As Byte) As Boolean
      Return IsDBCSLeadByte(testChar)
   End Function

   ''' <summary>
   ''' Each character is encoded separately, and only its first byte is tested. The function returns
   ''' True at the first lead byte it finds. An empty string, or one whose characters all lack a
   ''' lead byte, gives False.
   ''' </summary>
   Public Function IsDBCSString(ByVal value As String) As Boolean
      For Each c As Char In value
         If IsDBCSLeadingByte(System.Text.Encoding.Default.GetBytes(c)(0)) Then Return True
      Next
      Return False
   End Function

   Private Declare Function IsDBCSLeadByte Lib "kernel32" Alias "IsDBCSLeadByte" (ByVal TestChar As Byte) As Boolean

#End Region

End Module
