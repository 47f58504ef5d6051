' Shows and edits one traffic-fee row of actPayTrl that belongs to a pay-adjustment record, keyed
' by year, major and minor category, pay year and previous pay serial. The host page sets those
' keys and PageAction through the properties. PreRender reloads and binds the row from the
' database and locks the inputs, except in Add or Edit mode. AddData and EditData unlock the
' inputs, SaveData validates and then inserts or updates, and DeleteData deletes, each inside one
' transaction. When strCtrlAcmKidNum starts with "Trl", save and delete also update related data
' in that same transaction.
Imports MyLibrary.WebControlExt
Imports MyCoreTools
Imports MyWebTools
Imports MyExtensionsTools
Imports MyAutoDataCollection.CollectByAttributes.SingleData
Imports Sys.BusinessLayer.Info
Imports MyDBTools
Imports MyAutoUpdateDBData
Imports DB.CDCTrl.DAT
Imports DB.CDCTrl.DAT.DataModule
Imports ToolsFun
Imports MySessionTools
Imports System.Data.SqlClient
Imports System.Web.UI

Partial Public Class UCActPayTrl
    Inherits System.Web.UI.UserControl

#Region "私有通用變量"
    ''' <summary>
    ''' Key fields below are set by the host page through the properties and read by PreRender and
    ''' by the insert, update and delete methods.
    ''' </summary>
    Private objCtrlParamsBox As ParamsBox    '用于接收頁面傳送的參數對象
    ''' <summary>
    ''' Decides whether PreRender rebinds from the database and whether SaveData inserts or updates;
    ''' CancelData sets it back to Sel.
    ''' </summary>
    Private enuCtrPageAction As EnumFun.PageAction     ' 2012-04-24
    Private objDTActPayTrl As DataTable      ' 2012-04-24

    Private intCtrlAcmYear As Integer        '年度
    Private intCtrlAcmNo As Integer          '大類代號
    Private intCtrlAcmNo1 As Integer         '小類代號
    Private intCtrlAcpPayYear As Integer     '昇支年度
    ''' <summary>
    ''' Previous pay serial: used as a query key in GetActPayTrlDT and DeleteData, and written into
    ''' acpPayNoPrv on insert.
    ''' </summary>
    Private intCtrlAcpPayNoPrv As Integer    '舊昇支流水號
    ''' <summary>
    ''' New pay serial, written into the acpPayNo column only by UpdateAddData.
    ''' </summary>
    Private intCtrlAcpPayNoNew As Integer    '新昇支流水號
    ''' <summary>
    ''' The AcpTrlNo property reads and writes the ctl_AcpTrlNo control rather than this field.
    ''' </summary>
    Private intCtrlAcpTrlNo As Integer       '交通費流水號 

    '2012-08-14 Add 
    Public strCtrlAcmKidNum As String


#End Region

#Region "屬性定義"
    '2012-04-24 添加
    Public Property PageParamsBox() As ParamsBox
        Get
            Return objCtrlParamsBox
        End Get
        Set(ByVal value As ParamsBox)
            objCtrlParamsBox = value
        End Set
    End Property

    Public Property PageAction() As EnumFun.PageAction
        Get
            Return enuCtrPageAction
        End Get
        Set(ByVal value As EnumFun.PageAction)
            enuCtrPageAction = value
        End Set
    End Property

    Public Property AcmYear() As Integer
        Get
            Return intCtrlAcmYear
        End Get
        Set(ByVal value As Integer)
            intCtrlAcmYear = value
        End Set
    End Property

    Public Property AcmNo() As Integer
        Get
            Return intCtrlAcmNo
        End Get
        Set(ByVal value As Integer)
            intCtrlAcmNo = value
        End Set
    End Property

    Public Property AcmNo1() As Integer
        Get
            Return intCtrlAcmNo1
        End Get
        Set(ByVal value As Integer)
            intCtrlAcmNo1 = value
        End Set
    End Property

    Public Property acpPayYear() As Integer
        Get
            Return intCtrlAcpPayYear
        End Get
        Set(ByVal value As Integer)
            intCtrlAcpPayYear = value
        End Set
    End Property

    Public Property acpPayNoPrv() As Integer
        Get
            Return intCtrlAcpPayNoPrv
        End Get
        Set(ByVal value As Integer)
            intCtrlAcpPayNoPrv = value
        End Set
    End Property

    Public Property acpPayNoNew() As Integer
        Get
            Return intCtrlAcpPayNoNew
        End Get
        Set(ByVal value As Integer)
            intCtrlAcpPayNoNew = value
        End Set
    End Property

    Public Property AcpTrlNo() As Integer
        Get
            ' The value lives in the ctl_AcpTrlNo control, so it survives postbacks with the form;
            ' the control text is converted with ExtenNum.ToMyInteger.
            Return ExtenNum.ToMyInteger(ObjCtrlTool.GetCtrlVal(Me, "ctl_AcpTrlNo").ToString)
        End Get
        Set(ByVal value As Integer)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlNo", value)
        End Set
    End Property
#End Region

#Region "頁面事件"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Fills the table with a lookup using fixed key values of 1; PreRender replaces it with
        ' the real keys whenever the action is neither Add nor Edit.
        If objDTActPayTrl Is Nothing Then
            objDTActPayTrl = GetActPayTrlDT(1, 1, 1, 1, 1)
        End If

        ' On the first request every child control starts disabled until AddData or EditData
        ' enables it.
        If Not IsPostBack Then
            BtnSaveStatus() '初始化按鈕狀態 
        End If
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' Add and Edit do nothing here, so values the user typed into the controls are not
        ' overwritten by database data before rendering; any other action reloads by the current
        ' keys, binds the first row and locks the inputs.
        Select Case PageAction
            Case EnumFun.PageAction.Add    ' 增加一筆資料
            Case EnumFun.PageAction.Edit   ' 編輯一筆資料
            Case Else
                objDTActPayTrl = GetActPayTrlDT(AcmYear, AcmNo, AcmNo1, acpPayYear, acpPayNoPrv)
                SetUCDataSource(objDTActPayTrl)
                BtnSaveStatus() '初始化按鈕狀態 
        End Select

        '------- 供自動化自動儲存程式取得使用者編號用 開始 ---------(2012-09-20)
        SetControlValue(Me, "hdfusrAlias", SysSessions.default_UserAlias)
        '------- 供自動化自動儲存程式取得使用者編號用 結束 -----------
    End Sub
#End Region

#Region "對web用戶控件（UC）中數據的操作"

    '（UC）中用於直接獲取數據源的方法
    Public Function GetUCDataSource(Optional ByRef parEmptyDT As DataTable = Nothing)
        If parEmptyDT Is Nothing Then
            parEmptyDT = GetEmptyDT()
        End If
        parEmptyDT.Clear()

        CollectData(Me, parEmptyDT)

        Dim parEmptyDr As DataRow
        For Each parEmptyDr In parEmptyDT.Rows
            parEmptyDr("acmTrlNo") = 0
        Next

        Return parEmptyDT
    End Function

    Public Sub SetUCDataSource(ByRef parDT As DataTable)
        '添加一空行CDCUC.GetEmptyDT()，否則在PaySalTyp為Nothing時添加標記異常
        If parDT Is Nothing Then
            ' A Nothing table is replaced by an empty schema table, and the caller's variable
            ' receives it because of ByRef.
            parDT = GetEmptyDT()
        End If
        ' Guarantees a row for SetDataToCtrl; an empty table gets one new row with default column
        ' values, which clears the controls instead of failing on Rows(0).
        If parDT.Rows.Count = 0 Then
            Dim parDr As DataRow = parDT.NewRow()
            parDT.Rows.Add(parDr)
        End If

        SetDataToCtrl(Me, parDT.Rows(0))
    End Sub

    Private Function GetEmptyDT() As DataTable
        Return DAL.ActPayTrl.GetEmptyDT()
    End Function

    ''' <summary>
    ''' Builds a filter fragment that DAL.ActPayTrl.GetSelectDT appends, with the year passed to it
    ''' separately as its own argument.
    ''' </summary>
    Private Function GetActPayTrlDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer) As DataTable
        Dim sqlParams As New DBBaseTool.ParameterCollection
        ' IsNull(acmNo1,0) lets a row whose acmNo1 is NULL match a requested minor number of 0.
        Dim sql As String = " And acmNo=@parAcmNo " & _
                            " And IsNull(acmNo1,0)=@parAcmNo1 " & _
                            " And acpPayYear=@parAcpPayYear " & _
                            " And acpPayNoPrv=@parAcpPayNoPrv"
        sqlParams.Add(actPayTrl.TableDBParameter.acmNo(parAcmNo))
        ' acmNo1 is compared with an expression instead of the bare column, so its parameter is
        ' built by hand as SmallInt under the name used in the fragment.
        sqlParams.Add(DBSQLTool.GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt))
        sqlParams.Add(actPayTrl.TableDBParameter.acpPayYear(parAcpPayYear))
        sqlParams.Add(actPayTrl.TableDBParameter.acpPayNoPrv(parAcpPayNoPrv))

        Return DAL.ActPayTrl.GetSelectDT(parAcmYear, 0, 0, Nothing, sql, Nothing, sqlParams)
    End Function

#End Region

#Region "新增編制"

    '新增資料
    Public Sub AddData()
        ' Passing True fills in default keys and the next traffic serial before the inputs are
        ' unlocked.
        TxtClear(True)
        BtnAddStatus()
    End Sub

    Public Sub EditData()
        BtnAddStatus()
    End Sub


    ''刪除資料
    Public Sub DeleteData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        UpdateDeleteData(parTrans)
    End Sub

    '保存數據
    Public Sub SaveData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        ' Any result other than "OK" is raised as an exception carrying that text, so nothing is
        ' written; an action other than Add or Edit passes validation and writes nothing.
        Dim parCheckMessage As String = CheckAllInputData()

        If parCheckMessage = "OK" Then
            If enuCtrPageAction = EnumFun.PageAction.Add Then
                If UpdateAddData(parTrans) = "Y" Then ' 新增數據到數據庫

                End If
            ElseIf enuCtrPageAction = EnumFun.PageAction.Edit Then '編輯時將數據更新到數據庫
                If UpdateEditData(parTrans) = "Y" Then '編輯數據到數據庫

                End If
            End If
        Else
            Throw New Exception(parCheckMessage)
        End If
    End Sub


    '取消數據

    Public Sub CancelData()
        ' Locks the inputs and leaves edit mode, so the next PreRender reloads the stored row.
        BtnSaveStatus()
        enuCtrPageAction = EnumFun.PageAction.Sel
    End Sub

    Private Function GetCtrlEnable() As Boolean
        ' True only for Add or Edit.
        If PageAction <> EnumFun.PageAction.Add AndAlso PageAction <> EnumFun.PageAction.Edit Then    ' 2012-04-25
            Return False
        Else
            Return True
        End If
    End Function


    '-----------------设置控件腳本狀態 每UC不盡相同，由使用者實作---------------------------
    '增加時的按鈕狀態
    Public Sub BtnAddStatus()
        Dim ctl As Control
        ' Only the direct children of this control are visited; what happens to nested controls is
        ' up to SetCtrlEnabled.
        For Each ctl In Me.Controls
            ObjCtrlTool.SetCtrlEnabled(ctl, True)
        Next
    End Sub

    '保存時的按鈕狀態
    Public Sub BtnSaveStatus()
        Dim ctl As Control
        For Each ctl In Me.Controls
            ObjCtrlTool.SetCtrlEnabled(ctl, False)
        Next
    End Sub

    '清空所有數據
    Public Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)
        ' With the flag, the year fields take the session year, the categories take the AcmNo and
        ' AcmNo1 properties, and acpTrlNo takes the value MsDbFun.GetDbTableYearInc returns for
        ' actPayTrl within that year; without it those fields are blanked.
        If parReSetFlag Then
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmYear", SessionManager.Default_Year)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo", AcmNo)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo1", AcmNo1)

            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayYear", SessionManager.Default_Year)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlNo", MsDbFun.GetDbTableYearInc("actPayTrl", "acmYear", SessionManager.Default_Year, "acpTrlNo", 1, False, Nothing, Nothing))
        Else 'FOR 新增資料時
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmYear", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo1", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayYear", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlNo", "")
        End If

        ' These fields are cleared in both branches; the two count fields reset to "0" rather than
        ' blank.
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayNo", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayNoPrv", "")

        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlDepName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlEmpName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlEmpCode", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlRankLevelName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlRankName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlDateCount", "0")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlBillCnt", "0")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlMemo", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlSubMemo", "")
    End Sub


    '-----------------检查输入数据的合法性，每UC不盡相同，由使用者實作---------------------------
    '檢查輸入的數據在數據庫中是否合法無衝突
    Private Function CheckAllInputData(Optional ByVal parTrans As SqlTransaction = Nothing)
        ' No conflict checks are made here, so parMessage stays empty and the function returns
        ' "OK", which SaveData accepts.
        Dim parMessage As String = ""
        '檢查是否存在沖突，將信息存放在parMessage中
        '訊息為空白OK
        If parMessage & "" = "" Then parMessage = "OK"
        Return parMessage
    End Function

    '-------------对web用户控件（UC）数据库的更新以及删除查询等，每UC不盡相同，由使用者實作(更新或删除都需要指定查询条件)--------------
    '根據UC中的數據直接更新數據庫
    Private Function UpdateAddData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim parUpdateDBControl As Boolean
        Dim parConnection As SqlConnection = Nothing
        Dim parSqlCmd As SqlCommand = Nothing
        Dim parTb As Web.UI.WebControls.TextBox
        ' When this returns True, this method commits, rolls back and closes the connection
        ' itself; when False, the transaction stays under the caller's control.
        parUpdateDBControl = DBSQLTool.CheckConnection(parSqlCmd, parTrans, parConnection)
        Dim parACPTRLABSENCENO As String = ""
        '20110808
        parTb = DirectCast(Me.FindControl("TBacpTrlAbsenceNo"), Web.UI.WebControls.TextBox)
        If Not parTb Is Nothing Then
            parACPTRLABSENCENO = parTb.Text
        End If

        Try
            Dim dt As DataTable = GetUCDataSource()
            ' Overwrites the collected keys with the host's values: acpPayNo gets the new serial,
            ' acpPayNoPrv the old one, and acpTrlNo the number in ctl_AcpTrlNo.
            For Each pdr As DataRow In dt.Rows
                pdr("acpPayYear") = acpPayYear
                pdr("acpPayNoPrv") = acpPayNoPrv
                pdr("acpPayNo") = acpPayNoNew

                pdr("acpTrlNo") = AcpTrlNo
            Next

            DAL.ActPayTrl.AutoUpdateDataToDBSrv(dt, EnumClass.SqlDMLType.Insert, parSqlCmd, parConnection, parTrans)

            '2012-08-14 更新關聯資料 ?'
            If Left(LCase(strCtrlAcmKidNum), 3) = LCase("Trl") Then
                ' Flag True on insert and update, False on delete; it runs on the same connection
                ' and transaction, so a rollback undoes both writes.
                relActTrlDataFun.UpdateRelActTrlData(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, _
                                                      intCtrlAcpPayYear, intCtrlAcpPayNoPrv, intCtrlAcpPayNoPrv, parACPTRLABSENCENO, True, parConnection, parTrans)
            End If

            If parUpdateDBControl Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If parUpdateDBControl Then parTrans.Rollback()
            Throw ex

        Finally
            If parUpdateDBControl Then
                DBSQLTool.CloseCn(parConnection, parSqlCmd, parTrans)
            End If
        End Try
    End Function

    '刪除數據
    Private Function UpdateDeleteData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim parUpdateDBControl As Boolean
        Dim parConnection As SqlConnection
        Dim parSqlCmd As SqlCommand
        Dim parTb As Web.UI.WebControls.TextBox
        parUpdateDBControl = DBSQLTool.CheckConnection(parSqlCmd, parTrans, parConnection)
        Dim parACPTRLABSENCENO As String = ""
        '20110808
        parTb = DirectCast(Me.FindControl("TBacpTrlAbsenceNo"), Web.UI.WebControls.TextBox)
        If Not parTb Is Nothing Then
            parACPTRLABSENCENO = parTb.Text
        End If
        Try
            ' Timestamp and the session's login name are passed along with the keys to the DAL
            ' delete.
            Dim strNow As String = Format(Now, "yyyy/MM/dd HH:mm:ss")

            ' Rows to delete are selected by the property keys, not by the values in the controls.
            DAL.ActPayTrl.DeleteData(AcmYear, AcmNo, AcmNo1, acpPayYear, acpPayNoPrv, strNow, _
                                        SessionManager.Login_UserName, Nothing, Nothing, parTrans)

            '2012-08-14 當刪除數據的時候將關聯欄位清0
            If Left(LCase(strCtrlAcmKidNum), 3) = LCase("Trl") Then
                relActTrlDataFun.UpdateRelActTrlData(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, _
                                                      intCtrlAcpPayYear, intCtrlAcpPayNoPrv, intCtrlAcpPayNoPrv, parACPTRLABSENCENO, False, parConnection, parTrans)
            End If

            If parUpdateDBControl Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If parUpdateDBControl Then parTrans.Rollback()
            Throw ex
        Finally
            If parUpdateDBControl Then
                DBSQLTool.CloseCn(parConnection, parSqlCmd, parTrans)
            End If
        End Try
    End Function


    'UPDATE資料
    Private Function UpdateEditData(Optional ByVal parTrans As SqlTransaction = Nothing) As String

        Dim parUpdateDBControl As Boolean
        Dim parConnection As SqlConnection
        Dim parSqlCmd As SqlCommand
        Dim parTb As Web.UI.WebControls.TextBox
        parUpdateDBControl = DBSQLTool.CheckConnection(parSqlCmd, parTrans, parConnection)
        Dim parACPTRLABSENCENO As String = ""
        '20110808
        parTb = DirectCast(Me.FindControl("TBacpTrlAbsenceNo"), Web.UI.WebControls.TextBox)
        If Not parTb Is Nothing Then
            parACPTRLABSENCENO = parTb.Text
        End If

        Try
            ' Unlike insert, the rows are not rekeyed, so the update uses the key values exactly
            ' as collected from the controls.
            Dim dt As DataTable = GetUCDataSource()


            DAL.ActPayTrl.AutoUpdateDataToDBSrv(dt, EnumClass.SqlDMLType.Update, parSqlCmd, parConnection, parTrans)

            '2012-08-14 更新關聯資料 ?'
            If Left(LCase(strCtrlAcmKidNum), 3) = LCase("Trl") Then
                relActTrlDataFun.UpdateRelActTrlData(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, _
                                                      intCtrlAcpPayYear, intCtrlAcpPayNoPrv, intCtrlAcpPayNoPrv, parACPTRLABSENCENO, True, parConnection, parTrans)
            End If

            If parUpdateDBControl Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If parUpdateDBControl Then parTrans.Rollback()
            Throw ex

        Finally
            If parUpdateDBControl Then
                DBSQLTool.CloseCn(parConnection, parSqlCmd, parTrans)
            End If
        End Try

    End Function

#Region " 選擇員工按紐事件 "
    Protected Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        ' The hidden field holds one employee as eight "||"-separated parts in the order code,
        ' name, department code, department name, rank code, rank name, level code, level name;
        ' for example "A||B||C||D||E||F||G||H" gives empCode "A" and ranklevelName "H".
        Dim strRet As String = GetControlValue(Me, "hdfReturn")
        If Not String.IsNullOrEmpty(strRet) Then
            ' StringSplitOptions.None keeps empty parts, so positions stay fixed; "A||||C" splits
            ' into "A", "" and "C".
            Dim arrRetValue As String() = strRet.Split(New String() {"||"}, StringSplitOptions.None)
            If arrRetValue.Length > 0 Then
                Dim empCode As String = arrRetValue(0)             '員工編號
                Dim empName As String = arrRetValue(1)             '員工姓名
                Dim depcode As String = arrRetValue(2)             '部門代號
                Dim depName As String = arrRetValue(3)             '部門名稱
                Dim rankcode As String = arrRetValue(4)            '職稱代號
                Dim rankName As String = arrRetValue(5)            '職稱
                Dim ranklevelCode As String = arrRetValue(6)       '職務代號
                Dim ranklevelName As String = arrRetValue(7)       '職務名稱

                ' Only the text boxes are filled; nothing is saved until SaveData collects them.
                ctl_AcpTrlEmpCode.Text = empCode
                ctl_AcpTrlEmpName.Text = empName
                ctl_AcpTrlDepCode.Text = depcode
                ctl_AcpTrlDepName.Text = depName
                ctl_AcpTrlRankCode.Text = rankcode
                ctl_AcpTrlRankName.Text = rankName
                ctl_AcpTrlRankLevelCode.Text = ranklevelCode
                ctl_AcpTrlRankLevelName.Text = ranklevelName

            End If
        End If

    End Sub
#End Region


#End Region

End Class
