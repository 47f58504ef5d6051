' Stand-in for the maker's library MyExtensionsTools, which can't be had here: only the members this program calls.
Namespace MyExtensionsTools

    Public Module ExtenNum
        '不是數字的文字為 0
        <Extension()>
        Public Function ToMyInteger(ByVal parText As String) As Integer
            Return CInt(Math.Round(ToMyDouble(parText)))
        End Function

        <Extension()>
        Public Function ToMyDouble(ByVal parText As String) As Double
            Dim dblValue As Double
            If Double.TryParse(parText, NumberStyles.Any, CultureInfo.CurrentCulture, dblValue) Then Return dblValue
            Return 0
        End Function

        '千分位及小數
        <Extension()>
        Public Function ToMyNumberFormat(ByVal parText As String) As String
            Return ToMyDouble(parText).ToString("#,0.##########", CultureInfo.CurrentCulture)
        End Function
    End Module

End Namespace
