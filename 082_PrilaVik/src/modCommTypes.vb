' Written for this project from their callers in CConnection (file transfer, time updates) and
' CGatewayConn: other names of the packet types (CBinaryData.Type) of modCommGlobal's enuCommData
' and modCommDataFeed's enuDataCommand. The keep-alive is the distribution server's (CDistributionConn
' sends enuGetServerTime and takes enuTimeUpdate back), and so is the time update.

''' <summary>The packets of a file transfer (CConnection.SendFile / ReceiveFile)</summary>
Public Enum enmCommType As Byte
    enuError = modCommGlobal.enuCommData.enuError
    enuFileHeader = modCommGlobal.enuCommData.enuFileBegin
    enuFilePacket = modCommGlobal.enuCommData.enuFilePacket
    enuEndFile = modCommGlobal.enuCommData.enuFileEnd
    ' The time update (the time in UTC) that a side sends now and then
    enuSystem = modCommGlobal.enuCommData.enuTimeUpdate
End Enum

''' <summary>The packets of the gateway server's session (CGatewayConn)</summary>
Public Enum enuObjectType As Byte
    enuLogin = modCommGlobal.enuCommData.enuLogin
    enuLogout = modCommGlobal.enuCommData.enuLogout
    ' The keep-alive the client sends, and the server's time update that answers it
    enuCheckDALRIZAConnection = modCommDataFeed.enuDataCommand.enuGetServerTime
    enuNotification = modCommGlobal.enuCommData.enuTimeUpdate
End Enum
