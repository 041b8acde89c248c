Module modGuids

    'If changing these GUIDs, remember that class has to be re_registered with
    'this command line: regasm /codebase ProjectX.dll
    'It might be necessary to do it after a reboot has ben done before.

    'Unique per Component, unique among interfaces and classes.
    'Just vary first group of characters on this file to modify them
    'for the different ComDLL projects. Remember the _J, _WEB and _WEB_SE
    'variations.
    Friend Const CVendorsUtilsClassID = "261604A2-50B3-4810-9DF3-B9B06AA49C39"
    ''' <summary>
    ''' Both IDs are passed to ComClass on CVendorsUtils; COM clients bind by these values, so
    ''' changing either needs re-registration.
    ''' </summary>
    Friend Const CVendorsUtilsInterfaceID = "F6073710-16E6-4713-9223-9752690EEFF4"

    Friend Const ASSEMBLY_GUID = "F02A0E58-2ED8-4349-B30F-5E83F53B1328"

End Module
