Namespace Enums
   ''' <summary>
   ''' The levels handed to VB6SpecialMethods.ConditionalBreak.
   ''' </summary>
   Public Enum Conditions
      BreakOnErrors = 1
      DebugEventDispatchers = 2
   End Enum
End Namespace
