''' <summary>
''' Example host page: sets the keys and PageAction on both controls on every request, calls their
''' methods from the buttons, and saves or deletes both in one transaction. It also stands in for
''' sign-in by putting the session values from web.config.
''' </summary>
Partial Public Class _Default
    Inherits System.Web.UI.Page

    Protected WithEvents BtnAdd As Button
    Protected WithEvents BtnEdit As Button
    Protected WithEvents BtnSave As Button
    Protected WithEvents BtnDelete As Button
    Protected WithEvents BtnCancel As Button
    Protected WithEvents UCActPayTrl1 As UCActPayTrl
    Protected WithEvents UCActPayTrlDtl1 As UCActPayTrlDtl

    ''' <summary>
    ''' Falls back to Sel when view state has no action yet. The setter stores the action and pushes
    ''' it to both controls, so they get the same action.
    ''' </summary>
    Private Property PageAction() As EnumFun.PageAction
        Get
            Return If(ViewState("PageAction"), EnumFun.PageAction.Sel)
        End Get
        Set(ByVal value As EnumFun.PageAction)
            ViewState("PageAction") = value
            UCActPayTrl1.PageAction = value
            UCActPayTrlDtl1.PageAction = value
        End Set
    End Property

    '查詢字串的鍵值，沒有時用預設值
    Private Function QueryKey(ByVal parName As String, ByVal parDefault As Integer) As Integer
        ' A missing parameter gives the default, e.g. no AcmNo gives 1. Text that is present but
        ' not a number, the empty string included, makes CInt throw.
        Return If(Request.QueryString(parName) Is Nothing, parDefault, CInt(Request.QueryString(parName)))
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        For Each strKey As String In {"Default_Year", "Login_UserName", "UserAlias"}
            ' Only missing entries are filled, so values already in the session are kept.
            If Session(strKey) Is Nothing Then Session(strKey) = ConfigurationManager.AppSettings(strKey)
        Next

        ' This is read after the session is filled above, so the year comes from web.config when
        ' sign-in set none.
        Dim intYear As Integer = SessionManager.Default_Year
        UCActPayTrl1.AcmYear = QueryKey("AcmYear", intYear)
        UCActPayTrl1.AcmNo = QueryKey("AcmNo", 1)
        UCActPayTrl1.AcmNo1 = QueryKey("AcmNo1", 0)
        UCActPayTrl1.acpPayYear = QueryKey("acpPayYear", intYear)
        UCActPayTrl1.acpPayNoPrv = QueryKey("acpPayNoPrv", 1)
        UCActPayTrl1.acpPayNoNew = QueryKey("acpPayNoNew", 1)
        ' Only a missing parameter falls back to Trl; an empty one stays empty.
        UCActPayTrl1.strCtrlAcmKidNum = If(Request.QueryString("strCtrlAcmKidNum"), "Trl")
        UCActPayTrlDtl1.AcmYear = UCActPayTrl1.AcmYear
        UCActPayTrlDtl1.AcmNo = UCActPayTrl1.AcmNo
        UCActPayTrlDtl1.AcmNo1 = UCActPayTrl1.AcmNo1
        UCActPayTrlDtl1.acpPayYear = UCActPayTrl1.acpPayYear
        UCActPayTrlDtl1.acpPayNoPrv = UCActPayTrl1.acpPayNoPrv
        UCActPayTrlDtl1.strCtrlAcmKidNum = UCActPayTrl1.strCtrlAcmKidNum
        ' The detail control takes the header's acpTrlNo as it stands at load time; GetAcpTrlNo
        ' below asks for it again later.
        UCActPayTrlDtl1.AcpTrlNo = UCActPayTrl1.AcpTrlNo
        '將 view state 中的動作交給兩個控制項
        PageAction = PageAction
    End Sub

    Private Sub UCActPayTrlDtl1_GetAcpTrlNo(ByRef parAcmYear As Integer, ByRef parAcmNo As Integer, ByRef parAcmNo1 As Integer,
                                            ByRef parAcpPayYear As Integer, ByRef parAcpTrlNo As Integer) Handles UCActPayTrlDtl1.GetAcpTrlNo
        ' Only the acpTrlNo argument is set, read from the header control when the event is
        ' raised, so the detail gets a number the header set after Page_Load.
        parAcpTrlNo = UCActPayTrl1.AcpTrlNo
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAdd.Click
        ' The action is set first, so both controls are in Add mode before AddData runs.
        PageAction = EnumFun.PageAction.Add
        UCActPayTrl1.AddData()
        UCActPayTrlDtl1.AddData()
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEdit.Click
        PageAction = EnumFun.PageAction.Edit
        UCActPayTrl1.EditData()
        UCActPayTrlDtl1.EditData()
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        ' The header saves before the detail on one transaction, so the detail's statements see
        ' the header's uncommitted rows. PageAction becomes Complete only when the commit
        ' succeeded.
        If RunInTransaction(Sub(parTrans)
                                UCActPayTrl1.SaveData(parTrans)
                                UCActPayTrlDtl1.SaveData(parTrans)
                            End Sub) Then
            PageAction = EnumFun.PageAction.Complete
        End If
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDelete.Click
        ' A delete leaves PageAction as it was.
        RunInTransaction(Sub(parTrans)
                             UCActPayTrl1.DeleteData(parTrans)
                             UCActPayTrlDtl1.DeleteData(parTrans)
                         End Sub)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
        ' This sets view state directly instead of through PageAction, so the controls are not
        ' given Sel on this request; the next Page_Load passes it on.
        ViewState("PageAction") = EnumFun.PageAction.Sel
        UCActPayTrl1.CancelData()
        UCActPayTrlDtl1.CancelData()
    End Sub

    '兩個控制項在同一交易中存檔或刪除，失敗時回復並顯示訊息
    Private Function RunInTransaction(ByVal parWork As Action(Of SqlTransaction)) As Boolean
        ' All three start as Nothing for CheckConnection to fill, and trans is used from then on.
        ' An exception from the work is not rethrown, so callers learn of failure only from the
        ' False result, and the connection is closed in every case.
        Dim cmd As SqlCommand = Nothing
        Dim cn As SqlConnection = Nothing
        Dim trans As SqlTransaction = Nothing
        DBSQLTool.CheckConnection(cmd, trans, cn)
        Try
            parWork(trans)
            trans.Commit()
            Return True
        Catch ex As Exception
            trans.Rollback()
            WebMsgBox.Show(ex.Message)
            Return False
        Finally
            DBSQLTool.CloseCn(cn, cmd, trans)
        End Try
    End Function
End Class
