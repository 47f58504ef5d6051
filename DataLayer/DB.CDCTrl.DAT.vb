Namespace DB.CDCTrl.DAT.DAL

    '交通費支付（表頭）
    Public Class ActPayTrl
        ''' <summary>
        ''' Keys are the year, then acmTrlNo, then acpTrlNo. The extra condition is added only to
        ''' selects, so GetSelectDT never returns rows marked deleted, while a key update from
        ''' AutoUpdate still reaches them.
        ''' </summary>
        Private Shared ReadOnly objTable As New DBTable("actPayTrl", " And acpDelTime Is Null", "acmYear", "acmTrlNo", "acpTrlNo")

        ''' <summary>
        ''' Returns the schema only: the select uses Where 1=0, so the table has the columns of
        ''' actPayTrl and no rows. It is read on a connection of its own.
        ''' </summary>
        Public Shared Function GetEmptyDT() As DataTable
            Return objTable.GetEmptyDT()
        End Function

        Public Shared Function GetSelectDT(ByVal parAcmYear As Integer, Optional ByVal parAcmTrlNo As Integer = 0, Optional ByVal parAcpTrlNo As Integer = 0,
                                           Optional ByVal parTrans As SqlTransaction = Nothing, Optional ByVal parWhere As String = "",
                                           Optional ByVal parOrderBy As String = Nothing, Optional ByVal parParams As ParameterCollection = Nothing) As DataTable
            Return objTable.GetSelectDT(parAcmYear, {parAcmTrlNo, parAcpTrlNo}, parWhere, parOrderBy, parParams, parTrans)
        End Function

        ''' <summary>
        ''' Every row of parDT is inserted or updated by the three keys, so the table's column names
        ''' must be columns of actPayTrl and, for an update, include all three keys. With parCmd the
        ''' work runs on that command and nothing is committed here.
        ''' </summary>
        Public Shared Sub AutoUpdateDataToDBSrv(ByVal parDT As DataTable, ByVal parDMLType As EnumClass.SqlDMLType, Optional ByVal parCmd As SqlCommand = Nothing,
                                                Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            objTable.AutoUpdate(parDT, parDMLType, parCmd, parTrans)
        End Sub

        '標記刪除，記下時間及使用者
        Public Shared Sub DeleteData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer,
                                     ByVal parAcpPayNoPrv As Integer, ByVal parTime As String, ByVal parUserName As String, Optional ByVal parCmd As SqlCommand = Nothing,
                                     Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            ' This is a soft delete: the two audit values go in the list first, then PayKeys adds
            ' the five pay-key parameters to the same list and returns the Where clause. So every
            ' header row matching those five values is marked, not one row found by its own keys.
            Dim lstParams As New List(Of SqlParameter) From {DBTable.Param("@acpDelTime", parTime), DBTable.Param("@acpDelUser", parUserName)}
            Dim sql As String = "Update actPayTrl Set acpDelTime=@acpDelTime, acpDelUser=@acpDelUser" &
                                DBTable.PayKeys("", parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNoPrv, lstParams)
            ' Runs on parCmd when given; otherwise it runs in parTrans, or on a connection of its
            ' own that is committed when the update succeeds.
            DBTable.Run(parCmd, parTrans, Function(cmd) DBTable.Execute(cmd, sql, lstParams))
        End Sub
    End Class

    '交通費明細
    Public Class ActPayDtlTrl
        ''' <summary>
        ''' There is no extra condition, so selects return every detail row of the year and keys
        ''' given. The fourth key, acdNo, is part of the Where of each update.
        ''' </summary>
        Private Shared ReadOnly objTable As New DBTable("actPayDtlTrl", "", "acmYear", "acmTrlNo", "acpTrlNo", "acdNo")

        Public Shared Function GetSelectDT(ByVal parAcmYear As Integer, Optional ByVal parAcmTrlNo As Integer = 0, Optional ByVal parAcpTrlNo As Integer = 0,
                                           Optional ByVal parAcdNo As Integer = 0, Optional ByVal parTrans As SqlTransaction = Nothing, Optional ByVal parWhere As String = "",
                                           Optional ByVal parOrderBy As String = Nothing, Optional ByVal parParams As ParameterCollection = Nothing) As DataTable
            ' The three optional keys map in order to acmTrlNo, acpTrlNo and acdNo; 0 leaves that
            ' key unfiltered.
            Return objTable.GetSelectDT(parAcmYear, {parAcmTrlNo, parAcpTrlNo, parAcdNo}, parWhere, parOrderBy, parParams, parTrans)
        End Function

        Public Shared Sub AutoUpdateDataToDBSrv(ByVal parDT As DataTable, ByVal parDMLType As EnumClass.SqlDMLType, Optional ByVal parCmd As SqlCommand = Nothing,
                                                Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            ' As for the header, every row is inserted or updated, and an update matches all four
            ' keys.
            objTable.AutoUpdate(parDT, parDMLType, parCmd, parTrans)
        End Sub

        '刪除支付的明細
        Public Shared Sub DeleteMixPayData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer,
                                           ByVal parAcpPayNoPrv As Integer, Optional ByVal parCmd As SqlCommand = Nothing,
                                           Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            ' The list starts empty because PayKeys supplies all five parameters. The rows are
            ' removed outright, unlike the header's DeleteData, which only marks them.
            Dim lstParams As New List(Of SqlParameter)
            Dim sql As String = "Delete From actPayDtlTrl" & DBTable.PayKeys("", parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNoPrv, lstParams)
            DBTable.Run(parCmd, parTrans, Function(cmd) DBTable.Execute(cmd, sql, lstParams))
        End Sub
    End Class

End Namespace

Namespace DB.CDCTrl.DAT.DataModule

    Public Class actPayTrl
        '給條件片段用的參數
        Public Class TableDBParameter
            Public Shared Function acmNo(ByVal parValue As Object) As SqlParameter
                Return DBSQLTool.GetSqlParameter("@parAcmNo", parValue, SqlDbType.SmallInt)
            End Function

            Public Shared Function acpPayYear(ByVal parValue As Object) As SqlParameter
                Return DBSQLTool.GetSqlParameter("@parAcpPayYear", parValue, SqlDbType.SmallInt)
            End Function

            Public Shared Function acpPayNoPrv(ByVal parValue As Object) As SqlParameter
                Return DBSQLTool.GetSqlParameter("@parAcpPayNoPrv", parValue, SqlDbType.Int)
            End Function
        End Class
    End Class

End Namespace
