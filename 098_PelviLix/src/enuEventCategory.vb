Public Enum enuEventCategory As Short
   enuSystem
   enuCommunication
   enuSecurity
   enuOther
End Enum
