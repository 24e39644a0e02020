' Raises Visual Basic style runtime errors through Err.Raise, so each helper surfaces as an
' exception carrying a fixed error number and a description. Every helper with a fixed number
' substitutes its own default description only when the message argument is Nothing, and none of
' these returns normally. UnsupportedMember is the one raiser that can stay silent, depending on
' design mode and a configuration switch, and CheckSupportedValue funnels into it.
' UnhandledExceptionHandler reports rather than raises, showing a message box for a fatal
' exception.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

#Disable Warning IDE1006 ' Naming Styles
Public Class VB6Errors

    Public Shared Sub BadFileMode(Optional message As String = Nothing)
        ' Only Nothing picks the default text; any other string passed in becomes the description
        ' unchanged, and the same pattern holds for every fixed-number helper below.
        If message Is Nothing Then message = "Bad file mode"
        Err.Raise(54, Description:=message)
    End Sub

    Public Shared Sub CantUnload(Optional message As String = Nothing)
        If message Is Nothing Then message = "Can't load or unload this object"
        Err.Raise(361, Description:=message)
    End Sub

    ''' <summary>
    ''' Compares with Object.Equals, so two Nothing values match, and boxed values must agree in
    ''' type as well as value: an Integer 1 against a Long 1 counts as different and goes to
    ''' UnsupportedMember, which may still do nothing.
    ''' </summary>
    Public Shared Sub CheckSupportedValue(obj As Object, value As Object, validValue As Object, message As String)
        If Not Object.Equals(value, validValue) Then UnsupportedMember(obj, message) ' throw error if value is not the specified one
    End Sub

    Public Shared Sub DeviceUnavailable(Optional message As String = Nothing)
        If message Is Nothing Then message = "Device unavailable"
        Err.Raise(68, Description:=message)
    End Sub

    Public Shared Sub DivisionByZero(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Division by zero"
        Err.Raise(11, Description:=msg)
    End Sub

    Public Shared Sub FileAlreadyExists(Optional message As String = Nothing)
        If message Is Nothing Then message = "File already exists"
        Err.Raise(58, Description:=message)
    End Sub

    Public Shared Sub FileNotFound(Optional message As String = Nothing)
        If message Is Nothing Then message = "File not found"
        Err.Raise(53, Description:=message)
    End Sub

    Public Shared Sub InvalidProcedureCall(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Invalid procedure call or argument"
        Err.Raise(5, Description:=msg)
    End Sub

    Public Shared Sub InvalidPropertyArrayIndex(Optional message As String = Nothing)
        If message Is Nothing Then message = "Invalid property array index"
        Err.Raise(381, Description:=message)
    End Sub

    Public Shared Sub InvalidPropertyValue(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Invalid property value"
        Err.Raise(380, Description:=msg)
    End Sub

    Public Shared Sub InvalidUseOfNull(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Invalid use of Null"
        Err.Raise(94, Description:=msg)
    End Sub

    Public Shared Sub NullReference(Optional message As String = Nothing)
        If message Is Nothing Then message = "Object variable or With block variable not set"
        Err.Raise(91, Description:=message)
    End Sub

    Public Shared Sub ObjectDoesntSupportPropertyOrMethod(Optional message As String = Nothing)
        If message Is Nothing Then message = "Object doesn't support this property or method"
        Err.Raise(438, Description:=message)
    End Sub

    Public Shared Sub ObjectRequired(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Object required"
        Err.Raise(424, Description:=msg)
    End Sub

    Public Shared Sub OutOfMemory(Optional message As String = Nothing)
        If message Is Nothing Then message = "Out of memory"
        Err.Raise(7, Description:=message)
    End Sub

    Public Shared Sub Overflow(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Overflow"
        Err.Raise(6, Description:=msg)
    End Sub

    Public Shared Sub PathNotFound(Optional message As String = Nothing)
        If message Is Nothing Then message = "Path not found"
        Err.Raise(76, Description:=message)
    End Sub

    Public Shared Sub ReadOnlyProperty(Optional message As String = Nothing)
        If message Is Nothing Then message = "Property is read-only"
        Err.Raise(383, Description:=message)
    End Sub

    Public Shared Sub SubscriptOutOfRange(Optional msg As String = Nothing)
        If msg Is Nothing Then msg = "Subscript out of range"
        Err.Raise(9, Description:=msg)
    End Sub

    Public Shared Sub TooManyFiles(Optional message As String = Nothing)
        If message Is Nothing Then message = "Too many files"
        Err.Raise(67, Description:=message)
    End Sub

    Public Shared Sub TypeMismatch(Optional message As String = Nothing)
        If message Is Nothing Then message = "Type mismatch"
        Err.Raise(13, Description:=message)
    End Sub

    ''' <summary>
    ''' Acts only when no debugger is attached and fatal-error logging is configured; otherwise it
    ''' returns with no effect. It shows the stack trace rather than the exception message, and a
    ''' thrown object that is not a .NET Exception leaves the placeholder text. The repeated {0}
    ''' places ControlChars.Cr twice, leaving a blank line between heading and trace.
    ''' </summary>
    Friend Shared Sub UnhandledExceptionHandler(sender As Object, e As UnhandledExceptionEventArgs)
        If Not Debugger.IsAttached AndAlso VB6Config.LogFatalErrors Then
            Dim msg As String = "(unmanaged exception: unable to provide details)"
            Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
            If ex IsNot Nothing Then msg = ex.StackTrace
            MsgBox(String.Format("The application has encountered a fatal error.{0}{0}{1}", ControlChars.Cr, msg),
                   MsgBoxStyle.Critical, "Fatal error")
        End If
    End Sub

    Public Shared Sub UnsupportedMember(obj As Object, Optional message As String = Nothing)
        ' Raises error 999 only outside design mode and when the configuration asks for it;
        ' otherwise the call does nothing and the caller simply continues past the unsupported
        ' member or value.
        If Not VB6Utils.IsDesignMode AndAlso VB6Config.ThrowOnUnsupportedMembers Then
            If message Is Nothing Then
                message = "Unsupported member"
            ElseIf Not message.Contains(" ") Then
                message = "Unsupported member: " & message
            End If
            Err.Raise(999, Description:=message)
        End If
    End Sub

End Class
#Enable Warning IDE1006 ' Naming Styles
