' Lets a host page show, add and edit a grid of detail rows selected by key values it sets on this
' control, together with one amount in ctl_aceMoney that is stored as a separate exchange-rate
' record. The host sets the key properties and PageAction, calls AddData or EditData to start
' editing, and calls SaveData, CancelData or DeleteData to finish. On each request Load copies the
' posted grid back into objGridDT while adding or editing, button handlers and SaveData work on
' that table, and PreRender either rebinds it or, for any other action, reloads rows and amount
' from the database. Database writes either join the caller's transaction or run on one opened
' through DBSQLTool.CheckConnection.
Imports System.Web.UI
Imports MyCoreTools
Imports MyDBTools
Imports MyDBTools.DBBaseTool
Imports MyWebTools
Imports MyExtensionsTools
Imports MyAutoDataCollection
Imports MySessionTools
Imports DB.CDCTrl.DAT
Imports DB.ExchangeRate
Public Class UCActPayTrlDtl
    Inherits System.Web.UI.UserControl

    Protected WithEvents ctl_aceMoney As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents savescrollpos As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents GV_actPayDtlTrl As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents BtnAddRow As Global.System.Web.UI.WebControls.Button
    Protected WithEvents TBRowQty As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents CBCopyLastData As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents HideDel_DG_actPayDtlTrl As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents ctl_HideDelDataTxt As Global.System.Web.UI.WebControls.Label

#Region " 自訂變數 "
    Private objCtrlParamsBox As ParamsBox
    ''' <summary>
    ''' Read by Load, PreRender, GetCtrlEnabled and SaveData. Add and Edit keep the posted grid in
    ''' play; every other value makes PreRender reload from the database.
    ''' </summary>
    Private enuCtrPageAction As MyCoreTools.EnumFun.PageAction
    ''' <summary>
    ''' Working copy of the grid rows for this request. It is not kept between requests here, so it
    ''' is rebuilt either from the database or from the posted grid each time.
    ''' </summary>
    Private objGridDT As System.Data.DataTable
    ''' <summary>
    ''' Key values of the record set this control works on. The host must set them before calling
    ''' the button methods and before PreRender, since database reads, new rows and saved rows all
    ''' take them from here.
    ''' </summary>
    Private intCtrlAcmYear As Integer
    Private intCtrlAcmNo As Integer
    Private intCtrlAcmNo1 As Integer
    Private intCtrlAcpPayYear As Integer
    Private intCtrlAcpPayNoPrv As Integer
    Private intCtrlAcpTrlNo As Integer
    Public strCtrlAcmKidNum As String
#End Region

#Region " 設定屬性 "
    Public Property PageParamsBox() As ParamsBox
        Set(ByVal Value As ParamsBox)
            objCtrlParamsBox = Value
        End Set
        Get
            Return objCtrlParamsBox
        End Get
    End Property
    Public Property PageAction() As MyCoreTools.EnumFun.PageAction
        Set(ByVal Value As MyCoreTools.EnumFun.PageAction)
            enuCtrPageAction = Value
        End Set
        Get
            Return enuCtrPageAction
        End Get
    End Property

    Public Property AcmYear() As Integer
        Set(ByVal Value As Integer)
            intCtrlAcmYear = Value
        End Set
        Get
            Return intCtrlAcmYear
        End Get
    End Property

    Public Property AcmNo() As Integer
        Set(ByVal Value As Integer)
            intCtrlAcmNo = Value
        End Set
        Get
            Return intCtrlAcmNo
        End Get
    End Property

    Public Property AcmNo1() As Integer
        Set(ByVal Value As Integer)
            intCtrlAcmNo1 = Value
        End Set
        Get
            Return intCtrlAcmNo1
        End Get
    End Property

    Public Property acpPayYear() As Integer
        Set(ByVal Value As Integer)
            intCtrlAcpPayYear = Value
        End Set
        Get
            Return intCtrlAcpPayYear
        End Get
    End Property

    Public Property acpPayNoPrv() As Integer
        Set(ByVal Value As Integer)
            intCtrlAcpPayNoPrv = Value
        End Set
        Get
            Return intCtrlAcpPayNoPrv
        End Get
    End Property

    Public Property AcpTrlNo() As Integer
        Set(ByVal Value As Integer)
            intCtrlAcpTrlNo = Value
        End Set
        Get
            Return intCtrlAcpTrlNo
        End Get
    End Property

    ''' <summary>
    ''' Lets the host supply the table before Load; Load only fetches one when none was set.
    ''' </summary>
    Public Property DataSource() As DataTable
        Set(ByVal Value As DataTable)
            objGridDT = Value
        End Set
        Get
            Return objGridDT
        End Get
    End Property

#End Region

#Region " 載入頁面 "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '頁面資料初使設定
        If objGridDT Is Nothing Then
            ' Only the table's columns matter here: in Add or Edit SaveGridData clears the rows at
            ' once, and for any other action PreRender replaces the table.
            objGridDT = GetActPayTrlDtlDT(1, 1, 1, 1, 1)
        End If

        '資料收集
        Select Case PageAction
            Case EnumFun.PageAction.Add, EnumFun.PageAction.Edit
                ' Runs in Load so that click handlers, which fire after Load, and PreRender see
                ' the values typed into the grid rather than the stored copy.
                SaveGridData()
        End Select

        '按鈕區控制項狀態
        If Not IsPostBack Then
            ' Add-row controls start disabled; AddData and EditData enable them.
            BtnSaveStatus()
        End If
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Select Case PageAction
            Case EnumFun.PageAction.Add
            Case EnumFun.PageAction.Edit
            Case Else
                ' Outside Add and Edit the grid shows stored data, so after SaveData sets Complete
                ' or CancelData sets Cancel, unsaved grid input is dropped.
                objGridDT = GetActPayTrlDtlDT(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, intCtrlAcpPayYear, intCtrlAcpPayNoPrv)
                ShowExchangeRateData()
        End Select
        ' Binding happens on every request; in Add and Edit it uses the in-memory table, so rows
        ' appended by AddGridRow appear.
        BindGridData()
    End Sub

    Private Function GetActPayTrlDtlDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer) As DataTable
        Dim strWhereSTR As String
        Dim objParamsCollection As ParameterCollection
        ' The year is not part of this filter; it is passed to GetSelectDT as its own first
        ' argument. The other four keys are bound as parameters, not concatenated into the SQL
        ' text.
        strWhereSTR = " And acmNo=@parAcmNo" & _
            " And acmNo1=@parAcmNo1" & _
            " And acpPayYear=@parAcpPayYear" & _
            " And acpPayNoPrv=@parAcpPayNoPrv"

        objParamsCollection = New ParameterCollection
        objParamsCollection.Add(DataModule.actPayTrl.TableDBParameter.acmNo(parAcmNo))
        objParamsCollection.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt))
        objParamsCollection.Add(DataModule.actPayTrl.TableDBParameter.acpPayYear(parAcpPayYear))
        objParamsCollection.Add(DataModule.actPayTrl.TableDBParameter.acpPayNoPrv(parAcpPayNoPrv))
        'Select SQL Command
        Return DAL.ActPayDtlTrl.GetSelectDT(parAcmYear, , , , , strWhereSTR, , objParamsCollection)
    End Function

    Private Sub SplitString(ByRef parVal1 As Object, ByRef parVal2 As Object, ByVal parTextForSplit As String, ByVal parSplitSymbol As String)
        Dim arrTextForSplit() As String
        If Not String.IsNullOrEmpty(parTextForSplit) Then
            arrTextForSplit = parTextForSplit.Split(CChar(parSplitSymbol))
            If UBound(arrTextForSplit) >= 1 Then
                parVal1 = arrTextForSplit(0)
                parVal2 = arrTextForSplit(1)
            Else
                parVal1 = "0"
                parVal2 = arrTextForSplit(0)
            End If
        Else
            parVal1 = Nothing
            parVal2 = Nothing
        End If
    End Sub
    Private Sub ShowExchangeRateData()
        Dim exchangeRateDT As DataTable

        exchangeRateDT = DAT.actPayTrlExchangeRateFun.GetSelectDT(AcmYear, AcmNo, AcmNo1, acpPayYear, acpPayNoPrv)

        ' Only the first matching row is shown; with no row the box is blanked so an earlier value
        ' does not linger.
        If exchangeRateDT.Rows.Count > 0 Then
            ctl_aceMoney.Text = exchangeRateDT.Rows(0)("aceMoney").ToString.ToMyNumberFormat
        Else
            ctl_aceMoney.Text = ""
        End If
    End Sub
#End Region

#Region " 按鈕區 "
    ''' <summary>
    ''' Loads stored rows, clears the amount, enables the add-row controls and appends one row,
    ''' copied from the last row when rows exist, otherwise blank. PageAction is not changed here;
    ''' the host must set it for Load to keep collecting the grid.
    ''' </summary>
    Public Sub AddData()
        objGridDT = GetActPayTrlDtlDT(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, intCtrlAcpPayYear, intCtrlAcpPayNoPrv)
        TxtClear()
        BtnAddStatus()
        AddGridRow(1, True)
    End Sub

    ''' <summary>
    ''' Unlike AddData, the amount and stored rows are left as they are and no row is appended.
    ''' </summary>
    Public Sub EditData()
        BtnAddStatus()
        objGridDT = GetActPayTrlDtlDT(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, intCtrlAcpPayYear, intCtrlAcpPayNoPrv)
    End Sub

    Public Sub DeleteData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        ' Detail rows are removed first, then the exchange-rate record, both on parTrans when one
        ' is given.
        UpdateDeleteData(parTrans)
        UpdateDeleteExchangeRate(parTrans)
    End Sub

    ''' <summary>
    ''' The grid is collected before the check so the check sees current input. A failed check
    ''' writes nothing and throws its messages. Details and exchange rate are written on parTrans,
    ''' or without it on one transaction of their own that a failure rolls back, showing the error;
    ''' on success the action becomes Complete, so PreRender reloads from the database.
    ''' </summary>
    Public Sub SaveData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        SaveGridData()
        Dim strCheckAllInputData As String = CheckAllInputData(parTrans)
        If strCheckAllInputData = "OK" Then
            Dim cmdTmp As SqlClient.SqlCommand = Nothing
            Dim SQLCn As SqlClient.SqlConnection = Nothing
            Dim blnOpenCmCn As Boolean = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
            Try
                If PageAction = EnumFun.PageAction.Add Then
                    '進行新增動作
                    UpdateAddData(parTrans)
                    UpdateAddExchangeRate(parTrans)
                    BtnSaveStatus()
                    PageAction = EnumFun.PageAction.Complete
                ElseIf PageAction = EnumFun.PageAction.Edit Then
                    '進行編輯動作
                    UpdateEditData(parTrans)
                    UpdateEditExchangeRate(parTrans)
                    BtnSaveStatus()
                    PageAction = EnumFun.PageAction.Complete
                End If
                ' Commit only when CheckConnection opened the connection here; with a caller's
                ' transaction the caller commits.
                If blnOpenCmCn Then
                    parTrans.Commit()
                End If
            Catch ex As Exception
                If blnOpenCmCn Then
                    parTrans.Rollback()
                    WebMsgBox.Show(ex.Message)
                Else
                    Throw ex
                End If
            Finally
                If blnOpenCmCn Then
                    DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
                End If
            End Try
        Else
            Throw New Exception(strCheckAllInputData)
        End If
    End Sub

    Public Sub CancelData()
        BtnSaveStatus()
        ' Sets the field directly; the Cancel action makes PreRender reload stored rows and
        ' amount, discarding grid edits.
        enuCtrPageAction = EnumFun.PageAction.Cancel
    End Sub

    Public Sub BtnAddStatus()
        BtnAddRow.Enabled = True
        TBRowQty.Enabled = True
        CBCopyLastData.Enabled = True
        ' ctl_aceMoney is toggled by its name through ObjCtrlTool rather than through the field.
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_aceMoney", True)

    End Sub

    Public Sub BtnSaveStatus()
        BtnAddRow.Enabled = False
        TBRowQty.Enabled = False
        CBCopyLastData.Enabled = False
        ObjCtrlTool.SetCtrlEnabled(Me, "ctl_aceMoney", False)

    End Sub
    Public Sub TxtClear()
        ObjCtrlTool.SetCtrlVal(Me, "ctl_aceMoney", "")

    End Sub
#End Region

#Region " Gridview區 "
    Private Function GetCtrlEnabled() As Boolean
        ' Grid text boxes and check boxes are editable only in Add and Edit; RowDataBound applies
        ' this to each data row.
        If PageAction = EnumFun.PageAction.Add OrElse PageAction = EnumFun.PageAction.Edit Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub BindGridData()
        '----------繫結GridView，將資料表字典檔配合此頁面顯示文字-----------------
        With GV_actPayDtlTrl
            ' RowDataBound fires during DataBind, so row controls get their enabled state before
            ' SetDataToGridCtrl runs.
            .DataSource = objGridDT
            .DataBind()
        End With

        '----設定控制項-----
        CollectByAttributes.MultipleData.SetDataToGridCtrl(GV_actPayDtlTrl, objGridDT)

        '----將空資料集以空白方式顯示頁首-----
        GridViewTool.EmptyGridShowHeader(GV_actPayDtlTrl)

    End Sub

    Public Sub SaveGridData()
        If objGridDT Is Nothing Then
            objGridDT = GetActPayTrlDtlDT(1, 1, 1, 1, 1)
        End If
        ' Clear removes rows but keeps the columns, so the table ends up holding only what the
        ' grid posted back.
        objGridDT.Clear()
        CollectByAttributes.MultipleData.CollectData(GV_actPayDtlTrl, objGridDT, "ctl_Del")
    End Sub

    Protected Sub BtnAddRow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddRow.Click
        Dim intTBRowQty As Integer
        ' Clamped to 1..10: for example 0 or a negative entry adds one row, 25 adds ten. The
        ' clamped value is written back so the box shows the count actually used.
        intTBRowQty = TBRowQty.Text.ToMyInteger
        If intTBRowQty < 1 Then
            intTBRowQty = 1
        ElseIf intTBRowQty > 10 Then
            intTBRowQty = 10
        End If
        TBRowQty.Text = CStr(intTBRowQty)
        AddGridRow(intTBRowQty, CBCopyLastData.Checked)
    End Sub

#Region " 新增列相關 Sub "
    '取得下一個交易編號
    Public Event GetAcpTrlNo(ByRef parAcmYear As Integer, ByRef parAcmNo As Integer, ByRef parAcmNo1 As Integer, ByRef parAcpPayYear As Integer, ByRef parAcpTrlNo As Integer)
    Private Sub AddGridRow(Optional ByVal parQty As Integer = 1, Optional ByVal parCopyLastData As Boolean = False)
        '增加Grid列數
        Dim acpTrlNo As Integer
        ' Properties passed ByRef are written back after the handlers return, so a handler can
        ' change the keys as well as supply acpTrlNo; with no handler attached acpTrlNo stays 0.
        RaiseEvent GetAcpTrlNo(AcmYear, AcmNo, AcmNo1, acpPayYear, acpTrlNo)

        Dim drTmp As DataRow
        Dim intLast As Integer = 0
        For i As Integer = 1 To parQty
            ' Each new acdNo is the current highest plus one, recomputed every pass so a batch
            ' numbers consecutively: with stored 1, 2 and 5 and three rows requested, the new rows
            ' get 6, 7 and 8. An empty table starts at 1.
            If objGridDT.DefaultView.Count > 0 Then
                objGridDT.DefaultView.Sort = " acdNo Desc "
                intLast = objGridDT.DefaultView.Item(0)("acdNo").ToString.ToMyInteger
                ' The view is left sorted ascending after reading the maximum.
                objGridDT.DefaultView.Sort = " acdNo "
            End If

            If parCopyLastData AndAlso objGridDT.DefaultView.Count > 0 Then
                ' The copied row is the last one in physical order, not necessarily the one with
                ' the highest acdNo; only acdNo is changed, every other value including the keys
                ' is copied.
                objGridDT.ImportRow(objGridDT.Rows(objGridDT.Rows.Count - 1))
                objGridDT.Rows(objGridDT.Rows.Count - 1)("acdNo") = intLast + 1

            Else

                drTmp = objGridDT.NewRow()
                drTmp("acmYear") = AcmYear
                drTmp("acmNo") = AcmNo
                drTmp("acmNo1") = AcmNo1
                drTmp("acpPayYear") = acpPayYear
                drTmp("acpPayNoPrv") = acpPayNoPrv
                drTmp("acpTrlNo") = acpTrlNo
                drTmp("acmTrlNo") = 0
                drTmp("acdNo") = intLast + 1
                objGridDT.Rows.Add(drTmp)
            End If
        Next
    End Sub

    Private Sub GV_actPayDtlTrl_RowDataBound(ByVal sender As Object, _
       ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) _
Handles GV_actPayDtlTrl.RowDataBound

        ' Only controls placed directly inside each cell are visited; header and footer rows are
        ' left as they are.
        If e.Row.RowType = WebControls.DataControlRowType.DataRow Then
            For Each itmCol As Control In e.Row.Controls
                For Each itmControl As Control In itmCol.Controls
                    If TypeOf itmControl Is WebControls.TextBox Then
                        CType(itmControl, WebControls.TextBox).Enabled = GetCtrlEnabled()
                    End If
                    If TypeOf itmControl Is WebControls.CheckBox Then
                        CType(itmControl, WebControls.CheckBox).Enabled = GetCtrlEnabled()
                    End If

                Next

            Next
        End If
    End Sub

#End Region

#End Region

#Region " 檢查輸入資料 "
    ''' <summary>
    ''' The only check is that the collected grid holds at least one row. An empty message list
    ''' becomes OK; otherwise the concatenated messages are returned for SaveData to throw.
    ''' </summary>
    Private Function CheckAllInputData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing) As Object
        Dim strResult As String
        Dim intCheckCount As Integer
        intCheckCount = 0
        strResult = ""

        '檢查與計算(所有範圍:全部資料表資料)
        If objGridDT.Rows.Count > 0 Then

        Else
            intCheckCount += 1
            strResult += "資料收集器並沒有收集到資料。"
        End If

        If (strResult & "") = "" Then
            strResult = "OK"
        End If
        Return strResult
    End Function
#End Region

#Region " 更新資料庫資料 "
    ''' <summary>
    ''' Stamps the control's key properties onto every collected row, so copied or posted rows carry
    ''' the current keys, then inserts them all.
    ''' </summary>
    Private Sub UpdateAddData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        '新增一筆
        Dim blnOpenCmCn As Boolean
        Dim cmdTmp As SqlClient.SqlCommand = Nothing
        Dim SQLCn As SqlClient.SqlConnection = Nothing
        ' True means CheckConnection opened the connection here: this method then commits, on
        ' failure rolls back and shows the message without rethrowing, and closes in Finally.
        ' Otherwise the caller owns the transaction and failures are rethrown to it. The other
        ' Update methods follow the same rule.
        blnOpenCmCn = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
        Try
            For Each tmpDR As DataRow In objGridDT.Rows
                tmpDR("acmYear") = AcmYear
                tmpDR("acmNo") = AcmNo
                tmpDR("acpPayYear") = acpPayYear
                tmpDR("acpPayNoPrv") = acpPayNoPrv
                tmpDR("acpTrlNo") = AcpTrlNo
            Next
            objGridDT.AcceptChanges()
            DAL.ActPayDtlTrl.AutoUpdateDataToDBSrv(objGridDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, cmdTmp, SQLCn, parTrans)
            If blnOpenCmCn Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnOpenCmCn Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If
        Finally
            '關閉與Command關聯的connection
            If blnOpenCmCn Then
                DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
            End If
        End Try
    End Sub

    Private Sub UpdateDeleteData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        '刪除資料，以Me.PK為參數
        Dim blnOpenCmCn As Boolean
        Dim cmdTmp As SqlClient.SqlCommand
        Dim SQLCn As SqlClient.SqlConnection
        blnOpenCmCn = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
        Try
            ' Removes the stored detail rows for the five key values of this control.
            DAL.ActPayDtlTrl.DeleteMixPayData(AcmYear, AcmNo, AcmNo1, acpPayYear, acpPayNoPrv, , , parTrans)
            If blnOpenCmCn Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnOpenCmCn Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If
        Finally
            '關閉與Command關聯的connection
            If blnOpenCmCn Then
                DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
            End If
        End Try
    End Sub

    Private Sub UpdateEditData(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        '編輯資料
        Dim blnOpenCmCn As Boolean
        Dim cmdTmp As SqlClient.SqlCommand
        Dim SQLCn As SqlClient.SqlConnection
        blnOpenCmCn = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
        Try
            ' Delete then re-insert, so the stored rows become exactly the collected grid rows,
            ' including the removal of rows no longer in the grid; both steps share parTrans.
            UpdateDeleteData(parTrans)
            UpdateAddData(parTrans)
            If blnOpenCmCn Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnOpenCmCn Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If
        Finally
            If blnOpenCmCn Then
                DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
            End If
        End Try
    End Sub


    Private Sub UpdateAddExchangeRate(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        '新增一筆
        Dim blnOpenCmCn As Boolean
        Dim cmdTmp As SqlClient.SqlCommand = Nothing
        Dim SQLCn As SqlClient.SqlConnection = Nothing
        blnOpenCmCn = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
        Try
            ' The amount is read from the text box at save time; the remaining arguments are fixed
            ' literal values besides the year and AcpTrlNo.
            Dim dblMoney As Double = ctl_aceMoney.Text.ToMyDouble
            DAT.DAL.ActPayTrlExchangeRate.InsertData(AcmYear, 0, AcpTrlNo, 1, "01", "美金", , , dblMoney, , , , parTrans)
            If blnOpenCmCn Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnOpenCmCn Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If
        Finally
            '關閉與Command關聯的connection
            If blnOpenCmCn Then
                DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
            End If
        End Try
    End Sub

    Private Sub UpdateDeleteExchangeRate(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        '刪除資料，以Me.PK為參數
        Dim blnOpenCmCn As Boolean
        Dim cmdTmp As SqlClient.SqlCommand
        Dim SQLCn As SqlClient.SqlConnection
        blnOpenCmCn = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
        Try
            ' Uses the same year, 0, AcpTrlNo and 1 as the insert, so it removes what
            ' UpdateAddExchangeRate wrote.
            DAT.DAL.ActPayTrlExchangeRate.DeleteData(AcmYear, 0, AcpTrlNo, 1, , , parTrans)
            If blnOpenCmCn Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnOpenCmCn Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If
        Finally
            '關閉與Command關聯的connection
            If blnOpenCmCn Then
                DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
            End If
        End Try
    End Sub

    Private Sub UpdateEditExchangeRate(Optional ByVal parTrans As SqlClient.SqlTransaction = Nothing)
        '編輯資料
        Dim blnOpenCmCn As Boolean
        Dim cmdTmp As SqlClient.SqlCommand
        Dim SQLCn As SqlClient.SqlConnection
        blnOpenCmCn = DBSQLTool.CheckConnection(cmdTmp, parTrans, SQLCn)
        Try
            ' Delete then insert, so the stored amount is replaced by the one now in the text box.
            UpdateDeleteExchangeRate(parTrans)
            UpdateAddExchangeRate(parTrans)
            If blnOpenCmCn Then
                parTrans.Commit()
            End If
        Catch ex As Exception
            If blnOpenCmCn Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If
        Finally
            If blnOpenCmCn Then
                DBSQLTool.CloseCn(SQLCn, cmdTmp, parTrans)
            End If
        End Try
    End Sub
#End Region

End Class
