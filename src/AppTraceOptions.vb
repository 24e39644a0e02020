''' <summary>
''' Trace settings as bit flags: None is zero and each other value is a distinct bit, so they
''' combine with Or.
''' </summary>
<VB6Object("VB6TraceLib.AppTraceOptions")>
Public Enum AppTraceOptions

    None

    IndentTrace = 1

    ShowTime = 2

    IncludeTerminate = 4

    IncludeImplicit = 8

    OmitFile = 16

    AutoGC = 256

    FastWrite = 512

End Enum
