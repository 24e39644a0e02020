''' <summary>
''' Four resource format kinds, implicitly numbered 0 to 3, with Custom as the zero default.
''' </summary>
Public Enum VB6ResFormat

    Custom

    LongString

    Picture

    NestedPicture

End Enum
