''' <summary>
''' Runs an action and returns the VB error number it raised, or 0.
''' </summary>
Module TestHelpers
    Function RaisedError(action As Action) As Integer
        Try
            action()
        Catch ex As Exception
            Return Err.Number
        End Try
        Return 0
    End Function

    Function RaisedError(expression As Func(Of Object)) As Integer
        Return RaisedError(Sub() expression())
    End Function
End Module
