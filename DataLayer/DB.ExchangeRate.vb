Namespace DB.ExchangeRate.DAT

    Public Class actPayTrlExchangeRateFun
        '由支付的五個鍵值找到表頭，再取其匯率資料
        Public Shared Function GetSelectDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer,
                                           ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer) As DataTable
            ' Rate rows are joined to their header on the three shared keys, and only the header
            ' is filtered: by the five pay keys with the h. prefix, then by acpDelTime, so rates
            ' of a header marked deleted are left out. E.g. the text goes on with " Where
            ' h.acmYear=@acmYear And h.acmNo=@acmNo ..." and then " And h.acpDelTime Is Null".
            Dim lstParams As New List(Of SqlParameter)
            Dim sql As String = "Select e.* From actPayTrlExchangeRate e Inner Join actPayTrl h" &
                                " On e.acmYear=h.acmYear And e.acmTrlNo=h.acmTrlNo And e.acpTrlNo=h.acpTrlNo" &
                                DBTable.PayKeys("h.", parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNoPrv, lstParams) &
                                " And h.acpDelTime Is Null Order By e.aceNo"
            ' No command or transaction is passed, so this read always runs on a connection of its
            ' own and never inside a caller's transaction.
            Return DBTable.Run(Nothing, Nothing, Function(cmd) DBTable.Query(cmd, sql, lstParams))
        End Function
    End Class

End Namespace

Namespace DB.ExchangeRate.DAT.DAL

    Public Class ActPayTrlExchangeRate
        ''' <summary>
        ''' There are four keys, so Delete needs four values and an update through Write needs all
        ''' four names.
        ''' </summary>
        Private Shared ReadOnly objTable As New DBTable("actPayTrlExchangeRate", "", "acmYear", "acmTrlNo", "acpTrlNo", "aceNo")

        Public Shared Sub InsertData(ByVal parAcmYear As Integer, ByVal parAcmTrlNo As Integer, ByVal parAcpTrlNo As Integer, ByVal parAceNo As Integer,
                                     ByVal parAceCurCode As String, ByVal parAceCurName As String, Optional ByVal parAceRate As Double = 0,
                                     Optional ByVal parAceLocalMoney As Double = 0, Optional ByVal parAceMoney As Double = 0, Optional ByVal parAceMemo As String = "",
                                     Optional ByVal parCmd As SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing,
                                     Optional ByVal parTrans As SqlTransaction = Nothing)
            ' Names and values pair up by position; Write builds one @name parameter per name,
            ' e.g. @aceRate from parAceRate, which is 0 when not given.
            Dim arrNames As String() = {"acmYear", "acmTrlNo", "acpTrlNo", "aceNo", "aceCurCode", "aceCurName", "aceRate", "aceLocalMoney", "aceMoney", "aceMemo"}
            Dim arrValues As Object() = {parAcmYear, parAcmTrlNo, parAcpTrlNo, parAceNo, parAceCurCode, parAceCurName, parAceRate, parAceLocalMoney, parAceMoney, parAceMemo}
            DBTable.Run(parCmd, parTrans, Function(cmd) objTable.Write(cmd, EnumClass.SqlDMLType.Insert, arrNames, arrValues))
        End Sub

        Public Shared Sub DeleteData(ByVal parAcmYear As Integer, ByVal parAcmTrlNo As Integer, ByVal parAcpTrlNo As Integer, ByVal parAceNo As Integer,
                                     Optional ByVal parCmd As SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing,
                                     Optional ByVal parTrans As SqlTransaction = Nothing)
            ' The four values match acmYear, acmTrlNo, acpTrlNo and aceNo in that order, so one
            ' rate row is deleted.
            DBTable.Run(parCmd, parTrans, Function(cmd) objTable.Delete(cmd, parAcmYear, parAcmTrlNo, parAcpTrlNo, parAceNo))
        End Sub
    End Class

End Namespace
