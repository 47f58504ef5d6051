' Stand-in for the maker's library MyAutoUpdateDBData, which can't be had here: only the members this program calls.
Namespace MyAutoUpdateDBData

    Public Class EnumClass
        Public Enum SqlDMLType
            Insert
            Update
        End Enum
    End Class

End Namespace
