''' <summary>
''' A browser's part: opens the example page with its keys, posts back its form fields (view state
''' included, disabled inputs left out) with the button clicked, and reads the answer.
''' </summary>
Public Class PageClient
    Private Shared intNextPayNo As Integer = CInt(Date.Now.Ticks Mod 100000) * 10
    ''' <summary>
    ''' The cookie container carries the session cookie from the GET to every later post of this
    ''' client.
    ''' </summary>
    Private ReadOnly objHttp As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Private ReadOnly strUrl As String
    Public ReadOnly PayNoPrv As Integer = Threading.Interlocked.Increment(intNextPayNo)
    Public Html As String

    Public Sub New(Optional ByVal parKind As String = "Trl")
        strUrl = "http://127.0.0.1:8080/Default.aspx?AcmNo=5&AcmNo1=2&acpPayNoNew=77&acpPayNoPrv=" & PayNoPrv & "&strCtrlAcmKidNum=" & parKind
        Open()
    End Sub

    Public Sub Open()
        Html = objHttp.GetStringAsync(strUrl).Result
    End Sub

    Private Function Inputs() As IEnumerable(Of Match)
        ' Only <input> tags are seen, so Field, Enabled and Click ignore any textarea or select.
        Return Regex.Matches(Html, "<input([^>]*)>").Cast(Of Match)()
    End Function

    Private Shared Function Attr(ByVal parInput As Match, ByVal parName As String) As String
        ' The attribute counts only when a space comes before it and its value is in double
        ' quotes. The value is HTML-decoded so it matches what a browser would post.
        Dim m As Match = Regex.Match(parInput.Value, " " & parName & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Public Function Field(ByVal parName As String) As String
        Dim m As Match = Inputs().FirstOrDefault(Function(i) Attr(i, "name") = parName)
        ' The result is Nothing when no input has that name, and "" when the input has no value
        ' attribute.
        Return If(m Is Nothing, Nothing, If(Attr(m, "value"), ""))
    End Function

    Public Function Enabled(ByVal parName As String) As Boolean
        ' First throws if the name is missing. Any "disabled" in the tag text counts as disabled.
        Return Not Inputs().First(Function(i) Attr(i, "name") = parName).Value.Contains("disabled")
    End Function

    Public Shared Function Row(ByVal parRow As Integer, ByVal parColumn As String) As String
        ' Data row 0 maps to ctl02. For example, Row(1, "acdNo") gives
        ' "UCActPayTrlDtl1$GV_actPayDtlTrl$ctl03$ctl_acdNo".
        Return "UCActPayTrlDtl1$GV_actPayDtlTrl$ctl" & (parRow + 2).ToString("00") & "$ctl_" & parColumn
    End Function

    Public Function RowCount() As Integer
        ' Each grid row has one acdNo input, so counting its name ending gives the row count. An
        ' empty grid gives 0.
        Return Regex.Matches(Html, "\$ctl_acdNo""").Count
    End Function

    Public Function Click(ByVal parButton As String, ParamArray parValues As String()) As PageClient
        Dim dicForm As New Dictionary(Of String, String)
        For Each i As Match In Inputs()
            Dim strType As String = If(Attr(i, "type"), "text")
            ' Like a browser, the post leaves out unnamed inputs, disabled inputs and submit
            ' buttons other than the one clicked. It also leaves out unchecked checkboxes. A
            ' checked box with no value posts "on".
            If Attr(i, "name") Is Nothing OrElse i.Value.Contains("disabled") OrElse strType = "submit" Then Continue For
            If strType = "checkbox" AndAlso Not i.Value.Contains("checked") Then Continue For
            dicForm(Attr(i, "name")) = If(Attr(i, "value"), If(strType = "checkbox", "on", ""))
        Next
        ' parValues holds name and value pairs. An odd count throws here. A Nothing value removes
        ' the field from the post.
        For k As Integer = 0 To parValues.Length - 1 Step 2
            If parValues(k + 1) Is Nothing Then dicForm.Remove(parValues(k)) Else dicForm(parValues(k)) = parValues(k + 1)
        Next
        ' The clicked button must be in the post for the page to know which button fired. Its
        ' value is arbitrary.
        dicForm(parButton) = "x"
        Dim strBody As String = String.Join("&", dicForm.Select(Function(p) WebUtility.UrlEncode(p.Key) & "=" & WebUtility.UrlEncode(p.Value)))
        Dim objResponse As HttpResponseMessage = objHttp.PostAsync(strUrl, New StringContent(strBody, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
        Html = objResponse.Content.ReadAsStringAsync().Result
        ' A failing status fails the test and shows the returned HTML as the message.
        Assert.True(objResponse.IsSuccessStatusCode, Html)
        Return Me
    End Function

    '新增並存檔一筆表頭與一列明細
    Public Function SaveNew(Optional ByVal parDesc As String = "taxi") As PageClient
        Click("BtnAdd")
        Return Click("BtnSave", "UCActPayTrl1$ctl_AcpTrlMemo", "memo", Row(0, "acdDesc"), parDesc, Row(0, "acdMoney"), "120", "UCActPayTrlDtl1$ctl_aceMoney", "1234.5")
    End Function

    Public Function Query(ByVal parSql As String) As DataTable
        ' Because @prv is set, SqlClient sends the query as an sp_executesql RPC. The server on
        ' 14330 binds @prv only when the text names it, so queries without @prv, such as the one
        ' in HeaderTests, still run.
        Using cn As New SqlConnection("Data Source=127.0.0.1,14330;User ID=sa;Password=standin"), da As New SqlDataAdapter(parSql, cn)
            da.SelectCommand.Parameters.AddWithValue("@prv", PayNoPrv)
            Dim dt As New DataTable
            da.Fill(dt)
            Return dt
        End Using
    End Function
End Class
