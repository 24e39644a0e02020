''' <summary>
''' Reads or writes a value by file number and record number, with flags for dynamic arrays and
''' fixed-length strings.
''' </summary>
Public Interface IVB6FileGetPut

    Function Read(fileNumber As Integer, recordNumber As Long, arrayIsDynamic As Boolean, stringIsFixedLength As Boolean) As Object
    Sub Write(fileNumber As Integer, recordNumber As Long, arrayIsDynamic As Boolean, stringIsFixedLength As Boolean)

End Interface
