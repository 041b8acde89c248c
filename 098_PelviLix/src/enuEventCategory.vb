Public Enum enuEventCategory As Short
   enuSystem
   enuCommunication
   enuSecurity
   enuOther
   enuData
End Enum
