Public Module modMain

   ' these constants refer to the registered names of the DLLs of the different Patterns editions
   Friend Const PATTERNS_NAMESPACE As String = "SeldaTia"   ' <- patterns
   Friend Const PATTERNS3_NAMESPACE As String = "SeldaTiaThree"   ' <- patterns
	Friend Const PATTERNS4_NAMESPACE As String = "TorveRo"   ' <- patterns


   ''' <summary>
   ''' Public, unlike the other globals, so the manager is reachable from outside this assembly.
   ''' </summary>
   Public goPatternMgr As CPatternManager
   Friend goSecurity As CSecurity

   ''' <summary>
   ''' SortedList keeps entries ordered by key, and adding a duplicate or Nothing key throws.
   ''' </summary>
   Friend gcolPatterns As System.Collections.SortedList 'global of Active or Pending Patterns

   ' project references. Do not localise
   Friend Const PROJECT_NAME As String = "Pattern Engine"
   Friend Const PROJECT_NAME_SHORT As String = "PatternEngine"
   Friend Const PROJECT_NAMESPACE As String = "JalmeRo"

   Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\PatternEngine.snk"

End Module
