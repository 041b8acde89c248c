' Written for this project from its caller LoadAllLists: the folders and the lists of the system
' lists database (the tables that AddFolderToDB and AddNewSymbolListToDB write), each list read by
' SetListData; the list's type, which no column keeps, from its ID as GetNewID gives them (static
' lists from MYSYMBOLS_LIST_ID_START down, custom lists below 0, pair-trader lists custom lists of
' the PairTrader folder, system lists above 0).
Partial Public Class CSymbolListManager

    Private Function LoadLists(ByVal colFolders As CSymbolListFolderCollection) As Boolean
        Dim rs As dao.Recordset = DAOSystemLists.OpenRecordset(String.Format("SELECT * FROM [{0}] ORDER BY [FolderID]", msSQLSymbolFolderTable))
        Try
            Do While Not rs.EOF
                Dim oFolder As New CSymbolListFolder(CStr(rs.Fields("FolderName").Value))
                oFolder.FolderID = CStr(rs.Fields("FolderID").Value)
                oFolder.IsEditable = CBool(rs.Fields("IsEditable").Value)
                oFolder.IsViewable = CBool(rs.Fields("IsViewable").Value)
                oFolder.IsDeletable = CBool(rs.Fields("IsDeletable").Value)
                colFolders.AddFolder(oFolder)
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try
        rs = DAOSystemLists.OpenRecordset(String.Format("SELECT * FROM [{0}] ORDER BY [ListName]", msSQLSymbolListTable))
        Try
            Do While Not rs.EOF
                Dim oFolder As CSymbolListFolder = FindFolderByID(colFolders, CStr(rs.Fields("FolderID").Value))
                If oFolder IsNot Nothing Then
                    Dim oList As New CSymbolList(CStr(rs.Fields("ListName").Value), oFolder.FolderID)
                    Dim nID As Integer = CInt(rs.Fields("ListID").Value)
                    If nID <= MYSYMBOLS_LIST_ID_START Then
                        oList.ListType = IOmniScansList.enuListType.nsStatList
                    ElseIf nID < 0 Then
                        oList.ListType = If(oFolder.IsPairTraderFolder, IOmniScansList.enuListType.nsPairTrader, IOmniScansList.enuListType.nsCustList)
                    Else
                        oList.ListType = IOmniScansList.enuListType.nsSysList
                    End If
                    SetListData(oList, rs, False)
                    oFolder.AddList(oList)
                End If
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try
        Return True
    End Function

End Class
