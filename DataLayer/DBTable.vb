''' <summary>
''' SQL shared by the tables: a command on the transaction given, or on a connection of its own that
''' it commits and closes; select, insert and update by the table's key.
''' </summary>
Friend Class DBTable
    Private ReadOnly strName As String
    ''' <summary>
    ''' Appended verbatim after the year test in GetSelectDT only; Write and Delete ignore it.
    ''' </summary>
    Private ReadOnly strCondition As String
    ''' <summary>
    ''' The first key is taken to be the year column: GetSelectDT tests acmYear itself and maps its
    ''' key values to the keys from the second on. Write and Delete put all keys in the Where
    ''' clause.
    ''' </summary>
    Private ReadOnly arrKeys As String()

    Public Sub New(ByVal parName As String, ByVal parCondition As String, ByVal ParamArray parKeys As String())
        strName = parName
        strCondition = parCondition
        arrKeys = parKeys
    End Sub

    ''' <summary>
    ''' With parCmd, the work runs on it and nothing else happens. Otherwise the work runs on the
    ''' command CheckConnection fills in. If CheckConnection reports that it opened the connection,
    ''' this call commits on success, rolls back and rethrows on failure, and closes everything. If
    ''' it joined parTrans, only the command is disposed and the caller still owns the commit.
    ''' </summary>
    Public Shared Function Run(Of T)(ByVal parCmd As SqlCommand, ByVal parTrans As SqlTransaction, ByVal parWork As Func(Of SqlCommand, T)) As T
        If parCmd IsNot Nothing Then Return parWork(parCmd)
        Dim cn As SqlConnection = Nothing
        Dim blnOwn As Boolean = DBSQLTool.CheckConnection(parCmd, parTrans, cn)
        Try
            Dim result As T = parWork(parCmd)
            If blnOwn Then parTrans.Commit()
            Return result
        Catch
            If blnOwn Then parTrans.Rollback()
            Throw
        Finally
            If blnOwn Then DBSQLTool.CloseCn(cn, parCmd, parTrans) Else parCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameters are cleared first because one command can carry several statements, such as each
    ''' row in AutoUpdate or the update and insert in UpdateRelActTrlData; otherwise the previous
    ''' statement's parameters would stay.
    ''' </summary>
    Private Shared Sub Prepare(ByVal parCmd As SqlCommand, ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter))
        parCmd.CommandText = parSql
        parCmd.Parameters.Clear()
        For Each p As SqlParameter In parParams
            parCmd.Parameters.Add(p)
        Next
    End Sub

    Public Shared Function Execute(ByVal parCmd As SqlCommand, ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter)) As Integer
        Prepare(parCmd, parSql, parParams)
        ' Returns the rows affected, which UpdateRelActTrlData uses to decide on an insert.
        Return parCmd.ExecuteNonQuery()
    End Function

    Public Shared Function Query(ByVal parCmd As SqlCommand, ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter)) As DataTable
        Prepare(parCmd, parSql, parParams)
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(parCmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Shared Function Param(ByVal parName As String, ByVal parValue As Object) As SqlParameter
        Return New SqlParameter(parName, parValue)
    End Function

    '支付的五個鍵值條件
    Public Shared Function PayKeys(ByVal parPrefix As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer,
                                   ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer, ByVal parParams As List(Of SqlParameter)) As String
        ' All five values are always added, 0 included, unlike in GetSelectDT. Example: prefix
        ' "h." with values 1 to 5 adds @acmYear=1 through @acpPayNoPrv=5 to the list and returns "
        ' Where h.acmYear=@acmYear And ... And h.acpPayNoPrv=@acpPayNoPrv". The prefix goes on
        ' columns only, so parameter names stay plain.
        Dim arrNames As String() = {"acmYear", "acmNo", "acmNo1", "acpPayYear", "acpPayNoPrv"}
        Dim arrValues As Integer() = {parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNoPrv}
        For i As Integer = 0 To 4
            parParams.Add(Param("@" & arrNames(i), arrValues(i)))
        Next
        Return WhereEqual(parPrefix, arrNames)
    End Function

    '各欄位等於同名參數的條件
    Private Shared Function WhereEqual(ByVal parPrefix As String, ByVal parNames As IEnumerable(Of String)) As String
        ' The result starts with " Where ", so callers append it straight after a table name or a
        ' join.
        Return " Where " & String.Join(" And ", parNames.Select(Function(n) parPrefix & n & "=@" & n))
    End Function

    Public Function GetEmptyDT() As DataTable
        ' 1=0 matches no row, but the adapter still fills the columns, which gives an empty table
        ' with the real schema.
        Return Run(Nothing, Nothing, Function(cmd) Query(cmd, "Select * From " & strName & " Where 1=0", {}))
    End Function

    '年度的資料，以不為 0 的鍵值及條件片段縮小
    Public Function GetSelectDT(ByVal parAcmYear As Integer, ByVal parKeyValues As Integer(), ByVal parWhere As String, ByVal parOrderBy As String,
                                ByVal parParams As IEnumerable(Of SqlParameter), ByVal parTrans As SqlTransaction) As DataTable
        ' Because 0 means not filtered, a key whose real value is 0 can't be selected by key. More
        ' key values than there are keys after the first throw an index error.
        Dim sql As String = "Select * From " & strName & " Where acmYear=@acmYear" & strCondition
        Dim lstParams As New List(Of SqlParameter) From {Param("@acmYear", parAcmYear)}
        For i As Integer = 0 To parKeyValues.Length - 1
            If parKeyValues(i) <> 0 Then
                sql &= " And " & arrKeys(i + 1) & "=@" & arrKeys(i + 1)
                lstParams.Add(Param("@" & arrKeys(i + 1), parKeyValues(i)))
            End If
        Next
        ' parWhere goes after the key tests and before Order By, so it must begin with And.
        sql &= parWhere
        If Not String.IsNullOrEmpty(parOrderBy) Then sql &= " Order By " & parOrderBy
        ' Caller parameters come after the built ones; a name that repeats one of them fails when
        ' the statement runs.
        If parParams IsNot Nothing Then lstParams.AddRange(parParams)
        Return Run(Nothing, parTrans, Function(cmd) Query(cmd, sql, lstParams))
    End Function

    '新增一列，或依鍵值更新
    Public Function Write(ByVal parCmd As SqlCommand, ByVal parDMLType As EnumClass.SqlDMLType, ByVal parNames As String(), ByVal parValues As Object()) As Integer
        Dim sql As String
        If parDMLType = EnumClass.SqlDMLType.Insert Then
            ' Example with the names acmYear and aceNo: Insert Into t (acmYear,aceNo) Values
            ' (@acmYear,@aceNo).
            sql = "Insert Into " & strName & " (" & String.Join(",", parNames) & ") Values (@" & String.Join(",@", parNames) & ")"
        Else
            ' Any type but Insert is treated as an update. Every non-key name, compared without
            ' case, goes in Set and all keys go in the Where, so parNames must hold every key
            ' column or its parameter is missing.
            sql = "Update " & strName & " Set " & String.Join(",", parNames.Except(arrKeys, StringComparer.OrdinalIgnoreCase).Select(Function(n) n & "=@" & n)) & KeyWhere()
        End If
        ' Each value is read at the index of its name, so parValues may be longer than parNames
        ' and the extra values are ignored.
        Return Execute(parCmd, sql, parNames.Select(Function(n, i) Param("@" & n, parValues(i))).ToList())
    End Function

    '依鍵值刪除
    Public Function Delete(ByVal parCmd As SqlCommand, ByVal ParamArray parKeyValues As Object()) As Integer
        ' parKeyValues must give one value per key, in key order; fewer values throw an index
        ' error.
        Return Execute(parCmd, "Delete From " & strName & KeyWhere(), arrKeys.Select(Function(n, i) Param("@" & n, parKeyValues(i))).ToList())
    End Function

    Private Function KeyWhere() As String
        Return WhereEqual("", arrKeys)
    End Function

    Public Sub AutoUpdate(ByVal parDT As DataTable, ByVal parDMLType As EnumClass.SqlDMLType, ByVal parCmd As SqlCommand, ByVal parTrans As SqlTransaction)
        ' Names come from the columns in order, matching each row's ItemArray. Every row is
        ' written whatever its RowState, all inside one Run, so on a connection of its own they
        ' commit or roll back together.
        Dim arrNames As String() = parDT.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
        Run(parCmd, parTrans, Function(cmd)
                                  For Each dr As DataRow In parDT.Rows
                                      Write(cmd, parDMLType, arrNames, dr.ItemArray)
                                  Next
                                  ' This return only satisfies Run's result type.
                                  Return 0
                              End Function)
    End Sub
End Class
