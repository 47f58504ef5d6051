<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The header control's jobs and the rules they rest on.</summary>
Public Class HeaderTests
    Private Const Memo As String = "UCActPayTrl1$ctl_AcpTrlMemo"
    Private Const HeaderSql As String = "Select * From actPayTrl Where acpPayNoPrv=@prv"
    Private Const LinkSql As String = "Select relPayNo From relActTrlData Where acpPayNoPrv=@prv"

    <Fact>
    Public Sub ShowsSavedHeaderLockedWithUserAlias()
        ' The page is reloaded with a GET after the save. The memo must come from the database and
        ' show as disabled. The hidden alias field must hold the user alias demo.
        Dim page As PageClient = New PageClient().SaveNew()
        page.Open()
        Assert.Equal("memo", page.Field(Memo))
        Assert.False(page.Enabled(Memo))
        Assert.Equal("demo", page.Field("UCActPayTrl1$hdfusrAlias"))
    End Sub

    <Fact>
    Public Sub AddClearsFormAndTakesNextAcpTrlNoOfTheYear()
        Dim page As New PageClient()
        ' The maximum is read before Add, so the expected number is whatever this database already
        ' holds plus one. IsNull becomes 0 when the year has no rows. The server rewrites it to
        ' SQLite's ifnull.
        Dim intMax As Integer = CInt(page.Query("Select IsNull(Max(acpTrlNo),0) From actPayTrl Where acmYear=2026").Rows(0)(0))
        page.Click("BtnAdd")
        ' AcmNo 5 and AcmNo1 2 come from the query string that PageClient builds. The year fields
        ' must read 2026, the date count 0, and the memo must be empty.
        Assert.Equal({"2026", "5", "2", "2026", CStr(intMax + 1), "0", ""},
                     {"AcmYear", "AcmNo", "AcmNo1", "AcpPayYear", "AcpTrlNo", "AcpTrlDateCount", "AcpTrlMemo"}.Select(Function(n) page.Field("UCActPayTrl1$ctl_" & n)))
        Assert.True(page.Enabled(Memo))
    End Sub

    <Fact>
    Public Sub PickEmployeeFillsEightFields_EmptyReturnChangesNothing()
        Dim arrNames As String() = {"EmpCode", "EmpName", "DepCode", "DepName", "RankCode", "RankName", "RankLevelCode", "RankLevelName"}
        Dim arrValues As String() = {"E01", "王小明", "D1", "業務部", "R1", "經理", "L1", "一級"}
        Dim page As PageClient = New PageClient().Click("BtnAdd")
        ' hdfReturn carries the eight values joined by "||", in the order of arrNames. Each value
        ' must land in the field of the same position.
        page.Click("UCActPayTrl1$btnSelect", "UCActPayTrl1$hdfReturn", String.Join("||", arrValues))
        Assert.Equal(arrValues, arrNames.Select(Function(n) page.Field("UCActPayTrl1$ctl_AcpTrl" & n)))
        ' An empty return must leave all eight fields as the earlier pick filled them.
        page.Click("UCActPayTrl1$btnSelect", "UCActPayTrl1$hdfReturn", "")
        Assert.Equal(arrValues, arrNames.Select(Function(n) page.Field("UCActPayTrl1$ctl_AcpTrl" & n)))
    End Sub

    <Fact>
    Public Sub SaveNewInsertsWithPayKeysAndWritesLink()
        Dim page As PageClient = New PageClient().SaveNew()
        Dim dr As DataRow = page.Query(HeaderSql).Rows.Cast(Of DataRow).Single()
        ' acpPayNo 77 is the acpPayNoNew in the URL, and acmNo 5 and acmNo1 2 also come from the
        ' URL. acmTrlNo is 0, and acpTrlNo must match what the form showed.
        Assert.Equal({77, 5, 2, 0, CInt(page.Field("UCActPayTrl1$ctl_AcpTrlNo"))}, {"acpPayNo", "acmNo", "acmNo1", "acmTrlNo", "acpTrlNo"}.Select(Function(c) CInt(dr(c))))
        Assert.Equal("memo", dr("acpTrlMemo"))
        ' For kind Trl, the save writes a relActTrlData row whose relPayNo is this page's
        ' PayNoPrv.
        Assert.Equal(page.PayNoPrv, page.Query(LinkSql).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub EditUpdatesRowFromForm()
        Dim page As PageClient = New PageClient().SaveNew().Click("BtnEdit")
        Assert.True(page.Enabled(Memo))
        page.Click("BtnSave", Memo, "changed")
        Assert.Equal("changed", page.Query(HeaderSql).Rows.Cast(Of DataRow).Single()("acpTrlMemo"))
        Assert.Equal("changed", page.Field(Memo))
        Assert.False(page.Enabled(Memo))
    End Sub

    <Fact>
    Public Sub DeleteMarksHeaderWithUserAndClearsLink()
        Dim page As PageClient = New PageClient().SaveNew().Click("BtnDelete")
        ' The delete keeps the header row and marks it with the user and a time. The link row
        ' stays in place, but relPayNo is set to 0. The form is cleared.
        Dim dr As DataRow = page.Query(HeaderSql).Rows(0)
        Assert.Equal("demo", dr("acpDelUser"))
        Assert.False(IsDBNull(dr("acpDelTime")))
        Assert.Equal(0, page.Query(LinkSql).Rows(0)(0))
        Assert.Equal("", page.Field(Memo))
    End Sub

    <Fact>
    Public Sub CancelLocksAndReloadsFromDatabase()
        Dim page As PageClient = New PageClient().SaveNew().Click("BtnEdit").Click("BtnCancel", Memo, "unsaved")
        Assert.Equal("memo", page.Field(Memo))
        Assert.False(page.Enabled(Memo))
    End Sub

    <Fact>
    Public Sub LinkIsLeftAloneForKindOtherThanTrl()
        ' With kind Oth, the header is still saved, but no relActTrlData row is ever written, not
        ' even by the delete.
        Dim page As PageClient = New PageClient("Oth").SaveNew()
        Assert.Equal(1, page.Query(HeaderSql).Rows.Count)
        page.Click("BtnDelete")
        Assert.Equal(0, page.Query(LinkSql).Rows.Count)
    End Sub
End Class
