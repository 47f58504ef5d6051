' Stand-in for the maker's library MyWebTools, which can't be had here: only the members this program calls.
Namespace MyWebTools

    Public Class ObjCtrlTool
        '依 ID 找容器中的控制項（不分大小寫）
        Friend Shared Function FindCtrl(ByVal parContainer As Control, ByVal parID As String) As Control
            For Each ctl As Control In parContainer.Controls
                If String.Equals(ctl.ID, parID, StringComparison.OrdinalIgnoreCase) Then Return ctl
                If Not TypeOf ctl Is INamingContainer Then
                    Dim found As Control = FindCtrl(ctl, parID)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        '讀取控制項的值：文字，或核取方塊的 Boolean
        Public Shared Function GetCtrlVal(ByVal parContainer As Control, ByVal parID As String) As Object
            Dim ctl As Control = FindCtrl(parContainer, parID)
            If TypeOf ctl Is TextBox Then Return CType(ctl, TextBox).Text
            If TypeOf ctl Is Label Then Return CType(ctl, Label).Text
            If TypeOf ctl Is CheckBox Then Return CType(ctl, CheckBox).Checked
            If TypeOf ctl Is HtmlInputCheckBox Then Return CType(ctl, HtmlInputCheckBox).Checked
            If TypeOf ctl Is HtmlInputHidden Then Return CType(ctl, HtmlInputHidden).Value
            Return Nothing
        End Function

        Public Shared Sub SetCtrlVal(ByVal parContainer As Control, ByVal parID As String, ByVal parValue As Object)
            Dim ctl As Control = FindCtrl(parContainer, parID)
            Dim strValue As String = If(IsDBNull(parValue) OrElse parValue Is Nothing, "", CStr(parValue))
            If TypeOf ctl Is TextBox Then CType(ctl, TextBox).Text = strValue
            If TypeOf ctl Is Label Then CType(ctl, Label).Text = strValue
            If TypeOf ctl Is CheckBox Then CType(ctl, CheckBox).Checked = strValue <> "" AndAlso CBool(parValue)
            If TypeOf ctl Is HtmlInputCheckBox Then CType(ctl, HtmlInputCheckBox).Checked = strValue <> "" AndAlso CBool(parValue)
            If TypeOf ctl Is HtmlInputHidden Then CType(ctl, HtmlInputHidden).Value = strValue
        End Sub

        '網頁控制項設 Enabled，HTML 輸入設 Disabled，文字不變
        Public Shared Sub SetCtrlEnabled(ByVal parCtrl As Control, ByVal parEnabled As Boolean)
            If TypeOf parCtrl Is WebControl Then CType(parCtrl, WebControl).Enabled = parEnabled
            If TypeOf parCtrl Is HtmlInputControl Then CType(parCtrl, HtmlInputControl).Disabled = Not parEnabled
        End Sub

        Public Shared Sub SetCtrlEnabled(ByVal parContainer As Control, ByVal parID As String, ByVal parEnabled As Boolean)
            SetCtrlEnabled(FindCtrl(parContainer, parID), parEnabled)
        End Sub
    End Class

    Public Class WebMsgBox
        '在瀏覽器顯示訊息
        Public Shared Sub Show(ByVal parMessage As String)
            Dim objPage As Page = CType(HttpContext.Current.Handler, Page)
            objPage.ClientScript.RegisterStartupScript(GetType(WebMsgBox), parMessage,
                "alert(" & HttpUtility.JavaScriptStringEncode(parMessage, True) & ");", True)
        End Sub
    End Class

    Public Class GridViewTool
        '沒有資料時仍顯示頁首
        Public Shared Sub EmptyGridShowHeader(ByVal parGridView As GridView)
            If parGridView.Rows.Count = 0 AndAlso Not parGridView.ShowHeaderWhenEmpty Then
                parGridView.ShowHeaderWhenEmpty = True
                parGridView.DataBind()
            End If
        End Sub
    End Class

End Namespace
