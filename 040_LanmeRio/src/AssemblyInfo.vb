#Region "Imports"
Imports System.Reflection
Imports System.Runtime.InteropServices
#End Region

<Assembly: CLSCompliant(False)> 

#If DEBUG Then
<Assembly: AssemblyConfiguration("Debug")> 
#Else
<Assembly: AssemblyConfiguration("Release")> 
#End If
<Assembly: ComVisible(False)> 
<Assembly: Guid(LanmeRio.modGUIDs.ASSEMBLY_GUID)> 
<Assembly: AssemblyVersion("1.1.33.0")> 
