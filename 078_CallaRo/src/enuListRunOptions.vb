' Run scope, 1 for current list or 2 for all lists in profile; 0 is undefined.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("DE847C05-6786-4FE0-B094-63D4710F5FDD")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile = 2
End Enum
