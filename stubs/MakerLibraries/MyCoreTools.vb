' Stand-in for the maker's library MyCoreTools, which can't be had here: only the members this program calls.
Namespace MyCoreTools

    '頁面參數對象
    Public Class ParamsBox
    End Class

    Public Class EnumFun
        '頁面動作：Sel 瀏覽，Add 新增，Edit 編輯，Cancel 取消，Complete 存檔完成
        Public Enum PageAction
            Sel
            Add
            Edit
            Cancel
            Complete
        End Enum
    End Class

End Namespace
