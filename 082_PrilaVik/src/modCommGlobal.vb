Imports CallaRo.modEnums

Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography

Public Structure tNSSymbol
    Public SymbolId As Integer
    Public Symbol As String
    Public VendorSymbol As String
    Public Country As String
    Public Exchange As String
    Public VendorExchange As String
    Public Type As Byte

    Public Sub New(ByVal nSymbolId As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As Byte)
        SymbolId = nSymbolId
        Symbol = sSymbol
        Country = sCountry
        Exchange = sExchange
        Type = nType
    End Sub

    Public Function Key() As Integer
        Return Key(Symbol, Country, Type)
    End Function

    Public Shared Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal nType As Byte) As Integer
        Return (sSymbol & ";" & sCountry & ";" & nType.ToString).GetHashCode
    End Function

    Public Function FullKey() As Integer
        Return FullKey(Symbol, Country, Exchange, Type)
    End Function

    Public Shared Function FullKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As Byte) As Integer
        Return (sSymbol & ";" & sCountry & ";" & sExchange & ";" & nType.ToString).GetHashCode
    End Function
End Structure

Public Structure tPC
    Public Periodicity As Byte
    Public Compression As Byte

    Public Sub New(ByVal nPeriodicity As Byte, ByVal nCompression As Byte)
        Periodicity = nPeriodicity
        Compression = nCompression
    End Sub

    Public Function Key() As Integer
        Return Key(Periodicity, Compression)
    End Function

    Public Shared Function Key(ByVal nPeriodicity As Byte, ByVal nCompression As Byte) As Integer
        Return (nPeriodicity.ToString & ";" & nCompression.ToString).GetHashCode
    End Function
End Structure


Public Module modCommGlobal
#Region "Encoder/Decoder TripleDES"

    Private Const FENVELIO_3DESKEY As String = "<3DES-KEY-24-CHARACTERS>"
    Private Const FENVELIO_IV As String = "<IV-8CH>"

    Public Function EncryptTripleDES(ByVal sData As String) As Byte()
        Dim oTripleDES As New TripleDESCryptoServiceProvider
        Dim ms As New MemoryStream

        Dim byteHash() As Byte
        Dim byteKey() As Byte

        Dim byteIV() As Byte
        byteHash = ASCIIEncoding.ASCII.GetBytes(FENVELIO_3DESKEY.ToCharArray)
        byteIV = ASCIIEncoding.ASCII.GetBytes(FENVELIO_IV.ToCharArray)


        byteKey = UnicodeEncoding.Unicode.GetBytes(sData)


        oTripleDES.Key = byteHash
        Dim c As New CryptoStream(ms, oTripleDES.CreateEncryptor(byteHash, byteIV), CryptoStreamMode.Write)
        c.Write(byteKey, 0, byteKey.Length)
        c.FlushFinalBlock()


        Return ms.ToArray

    End Function

#End Region

#Region "Data Communication Enums"

    Public Enum enuCommData As Byte
        enuError = 1   'enuError - error number & descriptor
        enuLogin       'enuLogin - login info
        enuLoginStats  'new user statistics
        enuLogout      'enuLogout - logout info
        enuRegisterSrv 'enuRegisterSrv - register server info
        enuRegisterSrvResp 'enuRegisterSrvResp - response from 
        'Gateway to already registered
        enuUnregisterSrv   'enuUnregisterServer - unregister server info
        enuSrvReport   'enuSrvReport - periodical server report info
        enuTimeUpdate  ' synchronize Server time
        enuFileBegin        ' General File Transfer
        enuFilePacket       ' General File Transfer
        enuFileEnd          ' General File Transfer
        enuUser             ' Information about the User
    End Enum

    ' Error structure element ids
    Public Enum enuError As Byte
        enuNumber = 1           ' Error number
        enuDescription = 2      ' Error Description
    End Enum
    '
    ' File Begin Packet Structure Element IDs
    '
    Public Enum enuFileBegin As Byte
        enuFileName = 1
        enuFileLen
        enuZipped
        enuPacketLen
    End Enum
    '
    ' File End Packet Structure Element IDs
    '
    Public Enum enuFileEnd As Byte
        enuFileName = 1
        enuNumPackets
    End Enum
    '
    ' File Packet Structure Element IDs
    '
    Public Enum enuFilePacket As Byte
        enuPacketNo = 1
        enuPacketLen
        enuFileOffset
        enuData
    End Enum
    ' Login Structure Element IDs
    '
    Public Enum enuLogin As Byte
        enuUser = 1         'string          User Name
        enuPassword         'string          User's Password  
        enuProduct          'string          Product name 
        enuProductVersion   'Major.Minor Integer version 
        enuProtocolVersion  'Major.Minor Integer OmniData Protocol version
        enuLibVersion       'Major.Minor Integer OmniData Library version
        enuService          'enuDataService  list of services 
        enuCookie           'Long            Cookie
        ' Distribution servers enabled with this cookie
        enuListDistrServers 'array of Long  list of distribution servers' ids which are
        ' accessed by this cookie
        enuListDistrCookies 'array of Long  list of individual distribution servers' cookies
        enuListDistrPorts   'array of Long  list of individual distribution servers' ports
        enuDistrSrvCookie   'array of Long  list of cookies for the particular Distribution
        ' Server specified in the AppInfo.xml configuration
        ' file
        enuReserved3        'array of Long  future use
        enuReserved4        'array of Long  future use
        enuMessageTitle     'string          title ofIPO-type message
        enuMessageId        'Long            message id 
        enuMessageText      'string          text of IPO-type message
        enuDisplayMessage
        enuMessageFrequency 'enuMessageFrequency message frequency
        enuStatus           'enuUserLoginStat  User Login status
        enuEODMode          'Boolean             true if using EOD Mode
        enuOSVersion        'Windows OS Version
        enuComputerId       'Long    Computer ID
        enuEntitlements     'Long            current entitlements
        enuUpdSrvCookie     'array of Long  list of cookies for the particular Update
        ' Server specified in the AppInfo.xml configuration
        ' file
        ' Realtime Scan servers enabled with this cookie
        enuListRTScanServers 'array of Long  list of realtime scan servers' ids which are
        ' accessed by this cookie
        enuListRTScanCookies 'array of Long  list of individual realtime scan servers' cookies
        enuListRTScanPorts   'array of Long  list of individual realtime scan servers' ports

        enuCustomerNumber                   'Long                Customer Number
        ' OmniVest servers enabled with this cookie
        enuListOmniVestServers              '                   array of Long  list of OmniVest servers' ids which are
        '                                   accessed by this cookie
        enuListOmniVestCookies              '                   array of Long  list of individual OmniVest servers' cookies
        enuListOmniVestPorts                '                   array of Long  list of individual OmniVest servers' ports
        enuListAnalyticsServers             '                   array of Long  list of Analytics servers' ids which are
        '                                   accessed by this cookie
        enuListAnalyticsCookies             '                   array of Long  list of individual Analytics servers' cookies
        enuListAnalyticsPorts               '                   array of Long  list of individual Analytics servers' ports
        enuListSignalsServers               '                   array of Long  list of Signals servers' ids which are
        '                                   accessed by this cookie
        enuListSignalsCookies               '                   array of Long  list of individual Signals servers' cookies
        enuListSignalsPorts                 '                   array of Long  list of individual Signals servers' ports
        enuListOmniVestPublisherServers     '                   array of Long  list of OmniVest Publisher servers' ids which are
        '                                   accessed by this cookie
        enuListOmniVestPublisherCookies     '                   array of Long  list of individual OmniVest Publisher servers' cookies
        enuListOmniVestPublisherPorts       '                   array of Long  list of individual OmniVest Publisher servers' ports

    End Enum
    '
    Public Enum enuLoginStats As Byte
        enuCookie = 1          ' Long Cookie
        enuAdminMessageDispalyed
    End Enum
    '

    Public Enum enuLogout As Byte
        enuCookie = 1
    End Enum
    '
    Public Enum enuMessageFrequency As Byte
        enuOnce = 1
        enuAlways
        enuDaily
        enuWeekly
    End Enum
    '
    ' RegUnregSrv Structure Element Ids
    '
    Public Enum enuRegUnregSrv As Byte
        enuId = 1       ' Long  Server's Id
        enuType         ' Integer Server's Type
        enuAddress      ' IP Address of the Server
        enuHostName     ' Server's Host Name
        enuPorts        ' Ports assigned to the server
        enuFirstSymbol  ' first symbol assigned to Calculation Server
        enuLastSymbol   ' last symbol assigned to Calculation Server
        enuCookie       ' Cookie returned from the accepted RegisterServer Message
    End Enum
    '
    ' RegisterSrvResp Structure Element Ids
    '
    Public Enum enuRegisterSrvResp As Byte
        enuServerId = 1         ' Long              Server's ID
        enuCookie               ' Long              Cookie assigned to this Server
        enuStatus               ' enuUserLoginStat  Login Status
    End Enum
    '
    ' SrvReport Structure
    '
    Public Enum enuSrvReport As Byte
        enuServerId = 1         ' Server's Id
        enuServerType           ' Server's Type
        enuNumClients           ' Average Number of Clients during the report period
        enuNumSymbols           ' Average Number of Symbols during the report period
        enuProcessorLoad        ' Average Processor Load during the report period
        enuDiskFree             ' Disk available
        enuMemoryFree           ' Memory available
        enuPreferedFactor       ' Server might be dissabled for incoming connections
    End Enum
    '
    ' Time Update Packet
    '
    Public Enum enuTimeUpdate As Byte
        enuTime = 1
    End Enum
#End Region

End Module
