' Stand-in for the maker's library MyLibrary.WebControlExt, which can't be had here: only the members this program calls.
Namespace MyLibrary

    Public Module WebControlExt
        '以文字讀取容器中控制項的值
        Public Function GetControlValue(ByVal parContainer As Control, ByVal parID As String) As String
            Return CStr(MyWebTools.ObjCtrlTool.GetCtrlVal(parContainer, parID))
        End Function

        Public Sub SetControlValue(ByVal parContainer As Control, ByVal parID As String, ByVal parValue As String)
            MyWebTools.ObjCtrlTool.SetCtrlVal(parContainer, parID, parValue)
        End Sub
    End Module

End Namespace
