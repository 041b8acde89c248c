''' <summary>
''' The library's globals: the licence check (CSecurity sets itself here when it is made) and the
''' library object (CReportingEngineLib sets itself). The module was in no folder of the part and
''' is written for this project from their calls.
''' </summary>
Friend Module modMain
    Friend goSecurity As CSecurity
    Friend goReportingEngineLib As CReportingEngineLib
End Module
