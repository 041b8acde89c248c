''' <summary>
''' Holds Friend string constants in GUID form: one assembly-wide value, then, for the library and
''' each of five chart patterns, a ClassId in the first section paired with an InterfaceId sharing
''' its name stem in the second.
''' </summary>
Module modGUIDs

    ''' <summary>
    ''' Written as 36 characters, with hex groups of 8-4-4-4-12 joined by hyphens and no braces, the
    ''' form every constant in this module keeps.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "EB9EE214-70AC-405F-9DB8-6321A5FB0E53"

    ' --------------------------------------------------------------------------------
    ' Class identifiers (prefix: C)
    ' --------------------------------------------------------------------------------

    Friend Const CPatternsLibClassId As String = "F698A6F2-5614-40E3-8AF3-1B9B70E12F59"

    Friend Const CPatternDoubleBottomClassId As String = "382212E0-99FA-4676-9658-71555B95374A"

    Friend Const CPatternHeadShouldersClassId As String = "4BAB94E7-62C4-4597-A906-4AF49E9310AC"

    Friend Const CPatternTripleBottomClassId As String = "BEA7912E-9D33-4765-BC99-4EA3B621BF66"

    Friend Const CPatternChannelClassId As String = "1F7AB185-EBA2-4722-9DBB-FD2528A13A98"

    Friend Const CPatternScallopsClassId As String = "583AB231-9FB2-4DB1-B8A0-C030F35603F6"

    ' --------------------------------------------------------------------------------
    ' Interface identifiers (prefix: I)
    ' --------------------------------------------------------------------------------

    Friend Const CPatternsLibInterfaceId As String = "E117B885-7E53-470C-A152-0CCEC4B0EBE9"

    ''' <summary>
    ''' Interface constants keep the C prefix and differ from their class partners only by the
    ''' InterfaceId suffix, so adding a pattern takes one line in each section.
    ''' </summary>
    Friend Const CPatternDoubleBottomInterfaceId As String = "5E777CF4-83F4-4B98-9112-3E400475D5C9"

    Friend Const CPatternHeadShouldersInterfaceId As String = "AE73F727-4A56-4B61-B111-4FEA3766447F"

    Friend Const CPatternTripleBottomInterfaceId As String = "E55C67B0-9F14-4BB4-98F0-A32F503125DB"

    Friend Const CPatternChannelInterfaceId As String = "9153C18B-A7A1-4ED3-B36F-7B4EAD9667B8"

    Friend Const CPatternScallopsInterfaceId As String = "E02FA7BC-8CC1-4EEC-A53D-3A4C8F52BA63"

End Module
