''' <summary>The detail control's jobs and the rules they rest on.</summary>
Public Class DetailTests
    Private Const Money As String = "UCActPayTrlDtl1$ctl_aceMoney"
    Private Const AddRow As String = "UCActPayTrlDtl1$BtnAddRow"
    Private Const RowQty As String = "UCActPayTrlDtl1$TBRowQty"
    Private Const LinesSql As String = "Select * From actPayDtlTrl Where acpPayNoPrv=@prv Order By acdNo"
    Private Const RateSql As String = "Select e.aceMoney From actPayTrlExchangeRate e Inner Join actPayTrl h On e.acmYear=h.acmYear" &
                                      " And e.acmTrlNo=h.acmTrlNo And e.acpTrlNo=h.acpTrlNo Where h.acpPayNoPrv=@prv"

    Private Shared Function Row(ByVal parRow As Integer, ByVal parColumn As String) As String
        Return PageClient.Row(parRow, parColumn)
    End Function

    <Fact>
    Public Sub ShowsSavedLinesAndFormattedAmount_EmptyGridShowsHeader()
        Dim page As New PageClient()
        ' A fresh PageClient has a PayNoPrv that no saved record uses, so the grid has no acdNo
        ' inputs. Even so, the grid must still render its header row.
        Assert.Equal(0, page.RowCount())
        Assert.Contains("<th scope=""col"">說明</th>", page.Html)
        ' SaveNew leaves the page on the postback answer. Open reloads it with a GET, so the
        ' assertions check what is read back from the database. The saved amount 1234.5 must come
        ' back with a thousands separator as 1,234.5.
        page.SaveNew().Open()
        Assert.Equal("taxi", page.Field(Row(0, "acdDesc")))
        Assert.False(page.Enabled(Row(0, "acdDesc")))
        Assert.Equal("1,234.5", page.Field(Money))
    End Sub

    <Fact>
    Public Sub AddStartsRowAfterHighestAcdNo()
        Dim page As PageClient = New PageClient().Click("BtnAdd")
        ' The first row after Add gets acdNo 1 and copies the header's acpTrlNo into its own
        ' acpTrlNo field.
        Assert.Equal({"1", page.Field("UCActPayTrl1$ctl_AcpTrlNo")}, {page.Field(Row(0, "acdNo")), page.Field(Row(0, "acpTrlNo"))})
        Assert.True(page.Enabled(Money))
        ' After a save, Add appends a row numbered one past the highest acdNo shown: the saved
        ' line is 1, so the new row is 2. The exchange-rate money field is emptied.
        page.SaveNew().Click("BtnAdd")
        Assert.Equal({"taxi", "2"}, {page.Field(Row(1, "acdDesc")), page.Field(Row(1, "acdNo"))})
        Assert.Equal("", page.Field(Money))
    End Sub

    <Fact>
    Public Sub AddRowsCopiesLastRowOnlyWhenChecked()
        Dim page As PageClient = New PageClient().Click("BtnAdd")
        ' Starting from one row, a quantity of 2 adds rows with acdNo 2 and 3. With the copy box
        ' checked, each new row repeats the last row's description, here bus.
        page.Click(AddRow, Row(0, "acdDesc"), "bus", RowQty, "2", "UCActPayTrlDtl1$CBCopyLastData", "on")
        Assert.Equal({"bus", "3"}, {page.Field(Row(2, "acdDesc")), page.Field(Row(2, "acdNo"))})
        ' Passing Nothing removes the checkbox from the post, as an unchecked box would be. The
        ' quantity field posts back as 2, and row index 3 (acdNo 4) starts with an empty
        ' description.
        page.Click(AddRow, "UCActPayTrlDtl1$CBCopyLastData", Nothing)
        Assert.Equal({"", "4"}, {page.Field(Row(3, "acdDesc")), page.Field(Row(3, "acdNo"))})
    End Sub

    <Fact>
    Public Sub RowCountIsClampedToOneToTen()
        ' 1 row plus 25 clamped to 10 gives 11 rows, and the field is rewritten to 10. Then 0 is
        ' raised to 1, which gives 12 rows.
        Dim page As PageClient = New PageClient().Click("BtnAdd").Click(AddRow, RowQty, "25")
        Assert.Equal({11, "10"}, {CObj(page.RowCount()), page.Field(RowQty)})
        page.Click(AddRow, RowQty, "0")
        Assert.Equal({12, "1"}, {CObj(page.RowCount()), page.Field(RowQty)})
    End Sub

    <Fact>
    Public Sub SaveInsertsLinesAndExchangeRate_LeavesOutRowsMarkedDelete()
        Dim page As PageClient = New PageClient().Click("BtnAdd").Click(AddRow)
        ' Row 1 is ticked Del, so only the taxi line may reach actPayDtlTrl. The money field 50
        ' goes to the exchange-rate table.
        page.Click("BtnSave", Row(0, "acdDesc"), "taxi", Row(0, "acdMoney"), "120", Row(1, "acdDesc"), "bus", Row(1, "Del"), "on", Money, "50")
        Dim dr As DataRow = page.Query(LinesSql).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"taxi", "120", page.Field("UCActPayTrl1$ctl_AcpTrlNo")}, {dr("acdDesc"), dr("acdMoney").ToString(), dr("acpTrlNo").ToString()})
        ' The server on port 14330 sends decimal and float columns as 8-byte floats, so the rate
        ' arrives as the Double 50.0.
        Assert.Equal(50.0, page.Query(RateSql).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub EmptyGridIsRefusedAndBothControlsRollBack()
        Dim page As PageClient = New PageClient().Click("BtnAdd").Click("BtnSave", Row(0, "Del"), "on")
        Assert.Contains("資料收集器並沒有收集到資料。", page.Html)
        ' The header has no line left to save, so the save must be refused. The header insert must
        ' also be undone: both counts are added up and must be 0.
        Assert.Equal(0, page.Query("Select * From actPayTrl Where acpPayNoPrv=@prv").Rows.Count + page.Query(LinesSql).Rows.Count)
    End Sub

    <Fact>
    Public Sub EditReplacesLinesAndExchangeRate()
        Dim page As PageClient = New PageClient().SaveNew().Click("BtnEdit")
        Assert.True(page.Enabled(Row(0, "acdDesc")))
        page.Click("BtnSave", Row(0, "acdDesc"), "train", Money, "99")
        ' Single() fails if the old taxi line was kept next to the edited one. So this proves that
        ' lines are replaced, not appended.
        Assert.Equal("train", page.Query(LinesSql).Rows.Cast(Of DataRow).Single()("acdDesc"))
        Assert.Equal(99.0, page.Query(RateSql).Rows.Cast(Of DataRow).Single()(0))
    End Sub

    <Fact>
    Public Sub DeleteRemovesLinesAndExchangeRate()
        Dim page As PageClient = New PageClient().SaveNew().Click("BtnDelete")
        ' Both the lines and the exchange rate of this PayNoPrv must be gone after the delete, and
        ' the grid must be empty.
        Assert.Equal(0, page.Query(LinesSql).Rows.Count + page.Query(RateSql).Rows.Count)
        Assert.Equal(0, page.RowCount())
    End Sub

    <Fact>
    Public Sub CancelLocksAndReloadsLines()
        ' The text typed into the row is posted with Cancel. It must be dropped: the saved taxi
        ' line is reloaded and the row is disabled again.
        Dim page As PageClient = New PageClient().SaveNew().Click("BtnEdit").Click("BtnCancel", Row(0, "acdDesc"), "unsaved")
        Assert.Equal("taxi", page.Field(Row(0, "acdDesc")))
        Assert.False(page.Enabled(Row(0, "acdDesc")))
    End Sub
End Class
