' Stores brokerage account settings. Broker rows live in the Brokers table of a Jet database,
' while global options and the choice of a static default broker live in an INI-style table
' reached through CIni. A settings object either opens and owns its own connection or borrows one.
' Both constructors make sure the Brokers table exists, and Dispose closes only an owned
' connection. GetBroker returns a set of built-in names as they are, two static brokers keep their
' default flag in the INI section instead of a row, and table rows carry the user ID and password
' as Base64 text of TripleDES ciphertext.
Option Explicit On

Imports System.Data.OleDb
Imports PelviLix.modCommGlobal
Imports PelviLix.modUtility
Imports BelleTec
Imports PelviLix
Imports QuariRex

<Microsoft.VisualBasic.ComClass("CD068A70-1335-43D1-9A46-02A8D2EF668C", "17EA42CC-86C2-4ECD-82EE-7073E0C2A452")> Public Class CBrokerSettings
   Implements IDisposable
   Private Const BROKERS_TABLE As String = "Brokers"
   Private Const ORDER_TRANSLATION_TABLE As String = "OrderTranslation"

   Private Const INI_SECTION_OPTIONS As String = "Brokerage Options"
   Private Const INI_SECTION_STATIC_BROKER As String = "Static Broker"
   Private Const INI_ITEM_AUTO_ENTER As String = "Auto Enter Trade"
   Private Const INI_ITEM_DEFAULT_BROKER As String = "Default Broker"
   Private Const INI_ITEM_LAST_BROKER As String = "Last Broker"
   Private Const INI_ITEM_AUTO_CONNECT As String = "Auto Connect On Startup"
   Private Const INI_ITEM_VALIDATE_BROKER_STOP As String = "Validate Broker Stop"
   Private Const INI_ITEM_IGNORE_PAPER_WARNINGS As String = "Ignore Paper Broker Warnings"

   Private moBrokerageDB As CADOConnection
   Private mbOwnDatabase As Boolean

   'Constructor. Initializes the object.
   Public Sub New(ByVal sBrokerageDBPath As String)
      ' Share Deny None lets other connections open the same file, as SaveBrokers does with a
      ' second connection built from this connection string.
      moBrokerageDB = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                                  "Jet OLEDB:Engine Type=5;" & _
                                                  "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                                  "Jet OLEDB:Create System Database=False;" & _
                                                  "Jet OLEDB:Database Locking Mode=1;" & _
                                                  "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                                  "Jet OLEDB:Encrypt Database=False;" & _
                                                  "Jet OLEDB:Global Bulk Transactions=1;" & _
                                                  "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                                  "Jet OLEDB:Registry Path=;" & _
                                                  "Jet OLEDB:SFP=False;" & _
                                                  "Jet OLEDB:System database=;" & _
                                                  "Extended Properties=;" & _
                                                  "Mode=Share Deny None;" & _
                                                  "Persist Security Info=False;" & _
                                                  "Data Source=" & sBrokerageDBPath)

      moBrokerageDB.Open()

      ' Marks the connection as owned, so Dispose closes it.
      mbOwnDatabase = True

      CreateTables()
   End Sub

   'Constructor. Initializes the object.
   Public Sub New(ByVal oBrogerateDB As CADOConnection)
      moBrokerageDB = oBrogerateDB

      ' A borrowed connection is left open by Dispose, and its owner must close it.
      mbOwnDatabase = False

      CreateTables()
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      If mbOwnDatabase Then
         If moBrokerageDB IsNot Nothing Then
            moBrokerageDB.Close()
            moBrokerageDB = Nothing
         End If
      End If

      GC.SuppressFinalize(Me)
   End Sub

   ''' <summary>
   ''' Loads the broker table and three INI options, shows the settings dialog, and writes back only
   ''' when the user clicks OK, so Cancel changes nothing. The table is saved before the INI
   ''' options, so if SaveBrokers throws, none of the options is written. The result is True on
   ''' every path that returns.
   ''' </summary>
   Friend Function EditSettings(ByVal colBrokers As CallaRo.IBrokerClientCollection, _
                                ByVal colForexSpotCodes As SortedList, _
                                ByVal colForexContributors As SortedList) As Boolean
      Dim oINI As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
      Dim oDialog As New frmBrokerageSettings
      Dim dtBrokers As DataTable
      Dim nRet As DialogResult
      Dim bAutoEnter As Boolean
      Dim bAutoConnect As Boolean
      Dim bIgnorePaperBrokerWarnings As Boolean

      dtBrokers = LoadBrokers()
      bAutoConnect = oINI.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, False)
      bAutoEnter = oINI.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, False)
      bIgnorePaperBrokerWarnings = oINI.LoadData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, False)

      'Initialize the dialog.
      oDialog.Initialize(colBrokers, colForexSpotCodes, colForexContributors, dtBrokers, bAutoEnter, bAutoConnect, bIgnorePaperBrokerWarnings)

      'Display the dialog.
      nRet = oDialog.ShowDialog()

      'If the user clicked OK
      If nRet = Windows.Forms.DialogResult.OK Then
         'Get the values the user entered and save them.
         oDialog.GetValues(dtBrokers, bAutoEnter, bAutoConnect, bIgnorePaperBrokerWarnings)
         SaveBrokers(dtBrokers)
         oINI.SaveData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, bAutoConnect)
         oINI.SaveData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, bAutoEnter)
         oINI.SaveData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, bIgnorePaperBrokerWarnings)
      End If

      oINI.Dispose()
      oDialog.Dispose()

      Return True
   End Function

   Friend Sub SetDefaultBroker(ByVal sName As String)
      Dim oINI As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
      Dim sSql As String

      'Reset the default flag for all brokers.
      sSql = "Update [Brokers] Set [Default] = False"
      ' Clearing every row first means that at most one row carries the flag once this method
      ' ends.
      moBrokerageDB.ExecuteNonQuery(sSql)

      'The GXTrader and TradeKing(esignal) brokers should be treated just like the paper broker and put in the 'INI' and they don't need a password or user assigned.
      If (StrComp(sName, "GXTrader", vbTextCompare) = 0) OrElse (StrComp(sName, "TradeKing", vbTextCompare) = 0) Then
         ' For the two static broker names no table row is flagged. The INI flag and the
         ' last-broker name mark the default instead, and GetDefaultBroker reads them first.
         oINI.SaveData(INI_SECTION_STATIC_BROKER, INI_ITEM_DEFAULT_BROKER, True)
         oINI.SaveData(INI_SECTION_STATIC_BROKER, INI_ITEM_LAST_BROKER, sName)
      Else
         ' Other names set the flag on their own row, and the INI flag is then cleared so the
         ' table is consulted again. A name with no row leaves no row flagged, and
         ' GetDefaultBroker then falls back to "Paper".
         sSql = "Update [Brokers] Set [Default] = True Where [Name] = '" & SQLFixup(sName) & "'"
         moBrokerageDB.ExecuteNonQuery(sSql)

         'Clear the static broker's use of default.
         oINI.SaveData(INI_SECTION_STATIC_BROKER, INI_ITEM_DEFAULT_BROKER, False)
      End If

      oINI.Dispose()
   End Sub

   Friend Sub GetGlobalOptions(ByRef bAutoTrade As Boolean, _
                               ByRef bAutoConnect As Boolean)
      Dim oINI As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

      ' Each option reads as False when it has never been saved.
      bAutoTrade = oINI.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, False)
      bAutoConnect = oINI.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, False)

      oINI.Dispose()
   End Sub

   ''' <summary>
   ''' An INI flag set by SetDefaultBroker for a static broker takes priority and returns the stored
   ''' last-broker name, which may be empty. Otherwise the name of the first row flagged Default is
   ''' used, and an empty or missing name falls back to "Paper".
   ''' </summary>
   Friend Function GetDefaultBroker() As String
      Dim oINI As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
      Dim dtRead As OleDbDataReader
      Dim bDefault As Boolean
      Dim sLast As String
      Dim sSql As String
      Dim sName As String = Nothing

      'The GXTrader and TeadKing(esignal) broker should be treated just like the paper broker and put in the 'INI' and they don't need a password or user assigned.
      bDefault = oINI.LoadData(INI_SECTION_STATIC_BROKER, INI_ITEM_DEFAULT_BROKER, False)
      sLast = oINI.LoadData(INI_SECTION_STATIC_BROKER, INI_ITEM_LAST_BROKER, "")

      oINI.Dispose()

      If bDefault Then
         sName = sLast
      Else
         'Read the name of the default broker from the table.
         sSql = "Select [Name] From [Brokers] Where [Default] = True"
         dtRead = moBrokerageDB.GetDataReaderEx(sSql)

         If dtRead.HasRows Then
            dtRead.Read()
            sName = dtRead.Item("Name")
         End If
         dtRead.Close()

         'Set the paper broker as the default.
         If sName Is Nothing OrElse sName.Length = 0 Then sName = "Paper"
      End If

      Return sName
   End Function

   'Returns the number of broker names (and the array of names)
   Public Function GetNames(ByRef asBrokerNames() As String) As Integer
      Dim dtRead As OleDbDataReader
      Dim n As Integer
      Dim sSql As String

      'Read the list of names from the table.
      sSql = "Select [Name] From [Brokers]"
      dtRead = moBrokerageDB.GetDataReaderEx(sSql)

      'Fill the array of names.
      Do While dtRead.Read()
         ReDim Preserve asBrokerNames(n)
         asBrokerNames(n) = dtRead.Item("Name")
         n = n + 1
      Loop

      dtRead.Close()

      Return n
   End Function

   'Returns the user-entered name of the broker.
   Friend Function GetBroker(ByVal sName As String) As String
      Dim dtRead As OleDbDataReader
      Dim sSql As String
      Dim sBroker As String = Nothing

      If StrComp(sName, "Paper", vbTextCompare) = 0 Or StrComp(sName, "Simulation", vbTextCompare) = 0 Or StrComp(sName, "Paper-LabMode", vbTextCompare) = 0 Or StrComp(sName, "Paper-GameMode", vbTextCompare) = 0 Or StrComp(sName, "GXTrader", vbTextCompare) = 0 Or StrComp(sName, "Paper-GXTrader", vbTextCompare) = 0 Or StrComp(sName, "TradeKing", vbTextCompare) = 0 Then
         Return sName
      Else
         sSql = "Select [Broker] From [Brokers] Where [Name] = '" & SQLFixup(sName) & "'"
         dtRead = moBrokerageDB.GetDataReaderEx(sSql)
         If dtRead.HasRows Then
            dtRead.Read()
            sBroker = dtRead.Item("Broker")
         End If
         dtRead.Close()

         Return sBroker
      End If
   End Function

   ''' <summary>
   ''' Fills the ByRef arguments from the row whose Name matches. With no matching row every
   ''' argument keeps the caller's value, except for the timeout rule applied after the reader
   ''' closes.
   ''' </summary>
   Friend Sub GetBrokerInfo(ByVal sName As String, _
                            ByRef sUserID As String, _
                            ByRef sPassword As String, _
                            ByRef sHost As String, _
                            ByRef nPort As Integer, _
                            ByRef nClientID As Integer, _
                            ByRef nTimeout As Integer, _
                            ByRef fMaxLeverage As Single, _
                            ByRef sForexSpotCode As String, _
                            ByRef sForexContributor As String, _
                            ByRef sPrimaryExchange As String, _
                            ByRef sDefaultCurrency As String)
      Dim dtRead As OleDbDataReader
      Dim sSql As String

      sSql = "Select * From [Brokers] Where [Name] = '" & SQLFixup(sName) & "'"
      dtRead = moBrokerageDB.GetDataReaderEx(sSql)
      Try

      If dtRead.HasRows Then
         dtRead.Read()

         ' UserID and Password are stored as Base64 text, and the decoded bytes go to
         ' DecryptTripleDES.
         sUserID = DecryptTripleDES(Convert.FromBase64String(dtRead.Item("UserID")))
         sPassword = DecryptTripleDES(Convert.FromBase64String(dtRead.Item("Password")))
         nTimeout = CType(dtRead.Item("Timeout"), Integer)

         sHost = CStr(dtRead.Item("Host"))
         nPort = CInt(dtRead.Item("Port"))
         nClientID = CInt(dtRead.Item("ClientID"))
         fMaxLeverage = CType(dtRead.Item("MaxLeverage"), Single)
         sForexSpotCode = CStr(dtRead.Item("ForexSpotCode"))
         sForexContributor = CStr(dtRead.Item("ForexContributor"))
         sPrimaryExchange = CStr(dtRead.Item("PrimaryExchange"))
         sDefaultCurrency = CStr(dtRead.Item("DefaultCurrency"))

         'If this is the Interactive Brokers API and there is no default country code specified, set it to Australian code or default to ISLAND/USD for the US.
         If String.Compare(CStr(dtRead.Item("Broker")), "Interactive Brokers", True) = 0 Then
            ' For rows whose Broker column matches the named API (compared without regard to
            ' case), an empty primary exchange and an empty currency are filled from the default
            ' country of goTradePeriodMgr. "AU" gets one pair and every other country gets the
            ' other.
            If sPrimaryExchange = String.Empty Then
               If goTradePeriodMgr.DefaultCountry = "AU" Then
                  sPrimaryExchange = "ASX"
               Else
                  sPrimaryExchange = "ISLAND"
               End If
            End If

            If sDefaultCurrency = String.Empty Then
               If goTradePeriodMgr.DefaultCountry = "AU" Then
                  sDefaultCurrency = "AUD"
               Else
                  sDefaultCurrency = "USD"
               End If
            End If
         End If
      End If
      Finally
         ' Closes the reader even when a conversion above throws. The timeout rule that follows
         ' also runs when no row matched, so a caller passing 0 gets 60.
         dtRead.Close()
      End Try

      'Don't allow a timeout of zero or less.
      If nTimeout <= 0 Then nTimeout = 60
   End Sub

   'Create the Brokers table.
   Private Sub CreateTables()
      Dim sSql As String

      'Create BROKERS_TABLE table if it does not exist.
      If moBrokerageDB.TableExists(BROKERS_TABLE) = False Then
         ' Name is the primary key, so each broker name appears at most once. Timeout, Port and
         ' ClientID are SHORT columns that GetBrokerInfo reads back as Integer.
         sSql = "CREATE TABLE [Brokers] ([Name]      TEXT(255) NOT NULL, " & _
                                       " [Broker]    TEXT(255) NOT NULL, " & _
                                       " [UserID]    TEXT(255) NOT NULL, " & _
                                       " [Password]  TEXT(255) NOT NULL, " & _
                                       " [Default]   BIT NOT NULL, " & _
                                       " [Timeout]   SHORT, " & _
                                       " [Host]      TEXT(255), " & _
                                       " [Port]      SHORT, " & _
                                       " [ClientID]  SHORT, " & _
                                       " [MaxLeverage] SINGLE, " & _
                                       " [ForexSpotCode] TEXT(255), " & _
                                       " [ForexContributor] TEXT(255), " & _
                                       " [PrimaryExchange] TEXT(255), " & _
                                       " [DefaultCurrency] TEXT(255), " & _
                                       "Primary Key ([Name]))"
         moBrokerageDB.ExecuteNonQuery(sSql)
      End If
   End Sub

   Private Function LoadBrokers() As DataTable
      Dim sSql As String
      Dim dt As DataTable

      sSql = "Select * From [Brokers]"
      ' The DataTable is named after the table constant. EditSettings hands it to the dialog and
      ' then to SaveBrokers.
      dt = moBrokerageDB.GetDataTable(sSql, BROKERS_TABLE)

      Return dt
   End Function

   ''' <summary>
   ''' Writes through a second connection opened from the same connection string. The delete comes
   ''' first, so afterwards the table holds exactly the rows of dtBrokers. Both run in one
   ''' transaction, so a failed write leaves the table as it was.
   ''' </summary>
   Private Sub SaveBrokers(ByVal dtBrokers As DataTable)
      Dim BrokerageDB As New CADOConnection

      ' With no connection nothing is saved and no exception is raised.
      If moBrokerageDB Is Nothing Then Return

      BrokerageDB.Open(moBrokerageDB.Connection.ConnectionString)
      Dim oTransaction As OleDbTransaction = BrokerageDB.Connection.BeginTransaction()

      Try
         Dim sSql As String = "Delete From [Brokers]"
         BrokerageDB.ExecuteNonQuery(sSql, oTransaction)

         sSql = "Select * From [Brokers]"
         BrokerageDB.Update(CADOConnection.CopyAdd(dtBrokers), sSql, oTransaction)
         oTransaction.Commit()
      Catch
         ' The same exception is rethrown after the rollback, so EditSettings stops before writing
         ' the INI options.
         oTransaction.Rollback()
         Throw
      Finally
         ' The second connection is closed and disposed whether or not the commit succeeded.
         BrokerageDB.Close()
         BrokerageDB.Dispose()
      End Try
   End Sub

End Class
