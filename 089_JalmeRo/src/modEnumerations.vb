''' <summary>
''' How a stored result was matched, beside the pattern types of CPatternBase.enuPatternType: by a
''' custom pattern or by a model. CPatternResults lets such results pass its strength test. No
''' pattern library sets them here. Written for this project from that call; the values follow
''' enuPatternType's own so that they meet none of them.
''' </summary>
Friend Module modEnumerations
    Friend Enum enuPatternMatchType
        MATCH_CUSTOM = 7
        MATCH_MODEL = 8
    End Enum
End Module
