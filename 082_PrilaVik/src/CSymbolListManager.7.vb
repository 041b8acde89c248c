' Written for this project from its caller LoadAllLists: the folders and the lists of the system
' lists database (the tables that AddFolderToDB and AddNewSymbolListToDB write), the lists by the
' order of their names in each folder, the list scripts loaded as LoadOmniScript reads them.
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
                    oList.ListID = CStr(rs.Fields("ListID").Value)
                    oList.IsEditable = CBool(rs.Fields("IsEditable").Value)
                    oList.IsViewable = CBool(rs.Fields("IsViewable").Value)
                    oList.IsDeletable = CBool(rs.Fields("IsDeletable").Value)
                    oList.IsQueryBased = CBool(rs.Fields("IsQueryBased").Value)
                    oList.BasedOn = CStr(ScreenForNull(rs.Fields("BasedOn").Value, ""))
                    oList.Periodicity = CType(ScreenForNull(rs.Fields("Periodicity").Value, enuPeriodicity.Daily), enuPeriodicity)
                    oList.Compression = CInt(ScreenForNull(rs.Fields("Compression").Value, 1))
                    oList.Count = CInt(ScreenForNull(rs.Fields("TotalCount").Value, 0))
                    Dim sScript As String = CStr(ScreenForNull(rs.Fields("Script").Value, ""))
                    If sScript <> "" Then LoadOmniScript(sScript, oList, True)
                    oList.IsAnalyzed = CBool(ScreenForNull(rs.Fields("IsAnalyzed").Value, False))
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
