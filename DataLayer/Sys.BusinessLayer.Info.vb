Namespace Sys.BusinessLayer.Info

    Public Class SysSessions
        '使用者別名，登入時存入 Session
        Public Shared ReadOnly Property default_UserAlias As String
            Get
                ' A missing UserAlias entry gives Nothing, since CStr of Nothing is Nothing; this
                ' needs a request with session state.
                Return CStr(HttpContext.Current.Session("UserAlias"))
            End Get
        End Property
    End Class

End Namespace
