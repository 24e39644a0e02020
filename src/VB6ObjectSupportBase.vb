''' <summary>
''' Base for support classes whose overridable hooks default to empty output: empty strings from
''' both code generators and Nothing from ParseProperties.
''' </summary>
Public MustInherit Class VB6ObjectSupportBase

    Public Overridable Function GenerateEpilogueCode(ByVal info As Object) As String
        Return ""
    End Function

    Public Overridable Function GeneratePropertyCode(ByVal info As Object) As String
        Return ""
    End Function

    Public Overridable Function GeneratePropertyCode(ByVal info As Object, ByRef nestedXml As String) As String
        ' Leaves nestedXml unchanged and defers to the one-argument overload, so a subclass
        ' overriding only that overload serves both.
        Return Me.GeneratePropertyCode(info)
    End Function

    Public Overridable Function ParseProperties(ByVal info As Object) As Object
        Return Nothing
    End Function

End Class
