Imports CallaRo.Constants
Imports CallaRo.Enumerations
Imports CallaRo.Types
Imports PelviLix.Constants
Imports PelviLix.modUtilities
Imports PrilaVikStoreAPI.CDataStore

Partial Public Class CSecurity

End Class
