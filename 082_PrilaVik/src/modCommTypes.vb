' Written for this project from their callers in CConnection (file transfer) and CGatewayConn:
' the types of the packets (CBinaryData.Type) that the client and the servers exchange. A type
' that modCommGlobal's enuCommData names is that type; the others have values of their own.

''' <summary>The packets of a file transfer (CConnection.SendFile / ReceiveFile)</summary>
Public Enum enmCommType As Byte
    enuError = modCommGlobal.enuCommData.enuError
    enuFileHeader = modCommGlobal.enuCommData.enuFileBegin
    enuFilePacket = modCommGlobal.enuCommData.enuFilePacket
    enuEndFile = modCommGlobal.enuCommData.enuFileEnd
    ' A progress note of the receiver while a file comes in
    enuSystem = 32
End Enum

''' <summary>The packets of the gateway server's session (CGatewayConn)</summary>
Public Enum enuObjectType As Byte
    enuLogin = modCommGlobal.enuCommData.enuLogin
    enuLogout = modCommGlobal.enuCommData.enuLogout
    ' The keep-alive the client sends, and the server's answer to it
    enuCheckDALRIZAConnection = 33
    enuNotification = 34
End Enum
