''' <summary>
''' This is the only place the assembly GUID string is defined. Follow the summary's compatibility
''' rule before editing it.
''' </summary>
Friend Module modGUIDs
    ''' <summary>
    ''' The class id's and interface id's are generated independently (the class id and its interfaces must all match, but these ids can all be randomly generated).
    ''' The default interface must also be specified (the interfaces besides the default will be specified by subsequent classes that use the interface.
    ''' It seems you can change some items to public without a new GUID(do not change the GUID name, just the guid string).
    ''' The key to changing any thing in a shared COM object is to make it compatible, don't change the GUIDs unless
    ''' absolutly necessary 
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "D2017522-34E6-4903-8653-DB70D9AA53B4"


End Module
