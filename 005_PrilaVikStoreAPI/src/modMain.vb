''' <summary>
''' The library's global data-store client, which CDataStoreLib creates and disposes. It was
''' declared in no file of the part and is written for this project from CDataStoreLib's calls.
''' </summary>
Friend Module modMain
    Friend goDataStore As CDataStoreAPI
End Module
