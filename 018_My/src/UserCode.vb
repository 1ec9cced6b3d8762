' Handles project-wide events. It points the YFData outer source at an Access file under the
' project's Source\Data folder, stamps RefreshDate on rows before they are saved, and cancels
' every context menu. ResetGlobalHandlers runs only when called and switches global handler flags
' back on for every table.
Option Compare Text
Imports System
Imports Foxtable
Imports Foxtable.Lib

Public Module UserCode

    Sub BeforeConnectOuterDataSource(ByVal e As BeforeConnectOuterDataSourceEventArgs)   '连接外部数据源事件
        ''e.Name为外部数据源名称，String类型
        ''e.ConnectionString外部数据源连接字符串，String类型
        ''e.ConnectionType数据源类型，COMMONTYPE(SQLSERVER或ODBC类型), ORACLE, 或ACCESS 之一
        ''e.ProjectPath当前打开工程的路径，String类型，可以用e.ProjectPath & "PathName\"的形式确定绝对路径

        Dim Path As String = e.ProjectPath & "Source\Data\"  '获取当前项目的工程目录下的Source/DATA目录
        ' Option Compare Text makes this match case-insensitive. Any other name, including
        ' lorvedexData, keeps its connection string unchanged.
        If e.Name = "YFData" Then
            ' Path already ends with a backslash, so the file resolves to the project path plus
            ' Source\Data\YFData.mdb, opened with the Jet 4.0 provider.
            e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path & "YFData.mdb;Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
        ElseIf e.Name = "lorvedexData" Then
        End If
    End Sub

    Sub ResetGlobalHandlers()
        '备用： 重新分布事件委托
        '警告！除非你完全理解了重新分布事件委托的逻辑，否则不要调用此过程
        Dim DataTable As Foxtable.DataTable
        ' Every table in Foxtable.DataTables gets the same nine flags set to True, with no
        ' condition, so calling this again leaves the same state.
        For Each DataTable In Foxtable.DataTables
            DataTable.GlobalHandler.DataRowAdding = True
            DataTable.GlobalHandler.DataRowAdded = True
            DataTable.GlobalHandler.BeforeAddDataRow = True
            DataTable.GlobalHandler.BeforeSaveDataRow = True
            DataTable.GlobalHandler.BeforeShowContextMenu = True
            DataTable.GlobalHandler.MouseEnterCell = True
            DataTable.GlobalHandler.BeforeLoad = True
            DataTable.GlobalHandler.DataColChanging = True
            DataTable.GlobalHandler.DataRowDeleted = True
        Next

    End Sub


    Sub SystemIdle()   '系统空闲事件
    End Sub

    Sub BeforeSaveDataRow(ByVal e As DataRowEventArgs)   ' 保存记录前事件
        ' Only tables that have a RefreshDate column are stamped; rows of other tables are saved
        ' untouched.
        If e.DataTable.DataCols.Contains("RefreshDate") Then
            ' Date.Now is local date and time, so each save of an existing row overwrites its
            ' previous stamp.
            e.DataRow("RefreshDate") = Date.Now
        End If
    End Sub

    Sub DataRowDeleted(ByVal e As DataRowEventArgs)   ' 删除记录后事件
    End Sub

    Sub BeforeShowContextMenu(ByVal e As BeforeShowContextMenuEventArgs)   '显示上下文菜单前事件
        ' This is set with no condition, so no table ever shows a context menu.
        e.Cancel = True            '取消上下文菜单的显示
    End Sub

End Module
