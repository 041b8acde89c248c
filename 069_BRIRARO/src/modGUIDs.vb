' Written for this project, in the pattern of the NSP libraries beside it (012, 047): the
' assembly's GUID (made new here).
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID = "5EB93597-127D-4560-870A-955252DA90AD"
End Module
