Namespace ToolsFun

    Public Class MsDbFun
        '年度內數字欄位的最大值加上增量（沒有資料時為增量）；parAsText 時以文字傳回
        Public Shared Function GetDbTableYearInc(ByVal parTable As String, ByVal parYearColumn As String, ByVal parYear As Integer, ByVal parNoColumn As String,
                                                 ByVal parStep As Integer, Optional ByVal parAsText As Boolean = False, Optional ByVal parCn As SqlConnection = Nothing,
                                                 Optional ByVal parTrans As SqlTransaction = Nothing) As Object
            Dim lstParams As New List(Of SqlParameter) From {DBTable.Param("@year", parYear), DBTable.Param("@step", parStep)}
            ' Table and column names are joined into the SQL text, and only the year and step are
            ' parameters. Example: a largest number of 7 and a step of 1 give 8; a year with no
            ' rows gives 0+1=1.
            Dim sql As String = "Select IsNull(Max(" & parNoColumn & "),0)+@step From " & parTable & " Where " & parYearColumn & "=@year"
            ' An aggregate with no Group By always returns one row, so Rows(0)(0) exists even when
            ' the year has no rows. The query runs in parTrans when one is given.
            Dim intNext As Integer = CInt(DBTable.Run(Nothing, parTrans, Function(cmd) DBTable.Query(cmd, sql, lstParams).Rows(0)(0)))
            ' Returns the Integer, or its text such as "8".
            Return If(parAsText, CObj(CStr(intNext)), intNext)
        End Function
    End Class

    Public Class relActTrlDataFun
        ''' <summary>
        ''' Updates find the row by the five pay keys.
        ''' </summary>
        Private Shared ReadOnly objTable As New DBTable("relActTrlData", "", "acmYear", "acmNo", "acmNo1", "acpPayYear", "acpPayNoPrv")

        ''' <summary>
        ''' Keeps the related traffic data's link to the payment: parWrite writes the link and the absence
        ''' number, otherwise the link is set to 0.
        ''' </summary>
        Public Shared Sub UpdateRelActTrlData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer,
                                              ByVal parAcpPayNoPrv As Integer, ByVal parRelPayNo As Integer, ByVal parAbsenceNo As String, ByVal parWrite As Boolean,
                                              Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing)
            Dim arrNames As String() = {"acmYear", "acmNo", "acmNo1", "acpPayYear", "acpPayNoPrv", "relPayNo", "relAbsenceNo"}
            ' With parWrite False, the link value is 0 whatever parRelPayNo holds.
            Dim arrValues As Object() = {parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNoPrv, If(parWrite, parRelPayNo, 0), parAbsenceNo}
            DBTable.Run(Nothing, parTrans,
                        Function(cmd)
                            ' Clearing updates only the first six names, the keys plus relPayNo,
                            ' so relAbsenceNo is left as it is and no row is inserted when none
                            ' matches. Write ignores the seventh value.
                            If Not parWrite Then Return objTable.Write(cmd, EnumClass.SqlDMLType.Update, arrNames.Take(6).ToArray(), arrValues)
                            ' Writing updates first and inserts all seven columns only when the
                            ' update touched no row; both statements run on the same command and
                            ' transaction.
                            If objTable.Write(cmd, EnumClass.SqlDMLType.Update, arrNames, arrValues) > 0 Then Return 1
                            Return objTable.Write(cmd, EnumClass.SqlDMLType.Insert, arrNames, arrValues)
                        End Function)
        End Sub
    End Class

End Namespace
