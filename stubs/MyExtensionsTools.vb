' Stand-in for the maker's MyExtensionsTools library: number text as the grid shows it.
Namespace MyExtensionsTools
    Public Class ExtenNum
        ''' <summary>The number in a text shown with thousands separators.</summary>
        Public Shared Function ToMyNumberNonFormat(text As String) As Decimal
            Return Decimal.Parse(text, Globalization.NumberStyles.Number)
        End Function
    End Class
End Namespace
