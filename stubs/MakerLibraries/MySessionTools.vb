' Stand-in for the maker's library MySessionTools, which can't be had here: only the members this program calls.
' It reads the session values that sign-in sets.
Namespace MySessionTools

    Public Class SessionManager
        '預設年度
        Public Shared ReadOnly Property Default_Year As Integer
            Get
                Return CInt(HttpContext.Current.Session("Default_Year"))
            End Get
        End Property

        '登入使用者名稱
        Public Shared ReadOnly Property Login_UserName As String
            Get
                Return CStr(HttpContext.Current.Session("Login_UserName"))
            End Get
        End Property
    End Class

End Namespace
