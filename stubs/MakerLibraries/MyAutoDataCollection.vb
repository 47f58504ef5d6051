' Stand-in for the maker's library MyAutoDataCollection, which can't be had here: only the members this program calls.
' The control whose ID is "ctl_" & a column's name holds that column.
Namespace MyAutoDataCollection.CollectByAttributes

    Public Class SingleData
        '由容器中的控制項新增一列到資料表
        Public Shared Sub CollectData(ByVal parContainer As Control, ByVal parDT As DataTable)
            parDT.Rows.Add(CollectRow(parContainer, parDT))
        End Sub

        '將一列資料寫入容器中的控制項
        Public Shared Sub SetDataToCtrl(ByVal parContainer As Control, ByVal parDR As DataRow)
            For Each col As DataColumn In parDR.Table.Columns
                ObjCtrlTool.SetCtrlVal(parContainer, "ctl_" & col.ColumnName, parDR(col))
            Next
        End Sub

        Friend Shared Function CollectRow(ByVal parContainer As Control, ByVal parDT As DataTable) As DataRow
            Dim dr As DataRow = parDT.NewRow()
            For Each col As DataColumn In parDT.Columns
                Dim objValue As Object = ObjCtrlTool.GetCtrlVal(parContainer, "ctl_" & col.ColumnName)
                If objValue Is Nothing Then Continue For
                If col.DataType Is GetType(String) Then
                    dr(col) = CStr(objValue)
                ElseIf CStr(objValue) = "" Then
                    dr(col) = DBNull.Value
                Else
                    dr(col) = Convert.ChangeType(objValue, col.DataType)
                End If
            Next
            Return dr
        End Function
    End Class

    Public Class MultipleData
        '每一 Grid 列新增一列，略過刪除核取方塊已勾選的列
        Public Shared Sub CollectData(ByVal parGridView As GridView, ByVal parDT As DataTable, ByVal parDelCheckBoxID As String)
            For Each gvr As GridViewRow In parGridView.Rows
                If CBool(If(ObjCtrlTool.GetCtrlVal(gvr, parDelCheckBoxID), False)) Then Continue For
                parDT.Rows.Add(SingleData.CollectRow(gvr, parDT))
            Next
        End Sub

        '依 DefaultView 的順序將資料寫入 Grid 各列
        Public Shared Sub SetDataToGridCtrl(ByVal parGridView As GridView, ByVal parDT As DataTable)
            For i As Integer = 0 To Math.Min(parGridView.Rows.Count, parDT.DefaultView.Count) - 1
                SingleData.SetDataToCtrl(parGridView.Rows(i), parDT.DefaultView(i).Row)
            Next
        End Sub
    End Class

End Namespace
