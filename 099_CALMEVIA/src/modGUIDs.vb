' Holds fixed GUID strings as Friend constants: one for the assembly, and class and interface IDs
' for the testing class and for CIDE, plus an event ID for CIDE.
Option Strict On

Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "30415B6D-210E-43E2-9A3D-2E1F82CF1927"

  ''' <summary>
  ''' Testing class ID
  ''' </summary>
  Friend Const CTestingClassId As String = "E82C23CE-A5AF-4E9C-87E0-1EB8CE9A7B1A"
  ''' <summary>
  ''' Testing interface ID
  ''' </summary>
  Friend Const CTestingInterfaceId As String = "F18CE84B-A8B9-49EA-9874-F5B06A3453C1"


    'CIDE
    Friend Const CIDEClassID As String = "F2E313D8-FA2B-4240-AF13-98DABA19E55C"
    ''' <summary>
    ''' Each CIDE ID is a distinct GUID, so editing a value here changes that identity everywhere
    ''' the constant is read.
    ''' </summary>
    Friend Const CIDEInterfaceID As String = "7586A6D8-316C-4B60-96C2-5596EC0AD331"
    Friend Const CIDEEventID As String = "22AA1D43-191B-4039-82CD-84055B444E7E"

End Module
