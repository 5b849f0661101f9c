' Stand-in for the maker's DB.BaseSql.DAT library: the pay-visa rows (dbo.ActPayVisa).
Imports System.Data
Imports MyDBTools

Namespace DB.BaseSql.DAT
    Public Class BasePayDT
        ''' <summary>
        ''' The pay-visa rows that match every argument; Nothing, 0 or -1 matches any value. The
        ''' page asks with acmYear, acmNo, acpPayYear and acpPayNo 1, which no row has, for the
        ''' table's structure alone.
        ''' </summary>
        Public Shared Function GetAllPayVisaDT(acmYear As Integer, acmNo As Integer, acvNo As Integer _
                                               , acmNo1 As Integer, acvNo1 As Integer _
                                               , acpPayYear As Integer, acpPayNo As Integer _
                                               , acmNo2 As Integer, acvNo2 As Integer, acvSubNo As Integer _
                                               , acvOutlayYear As Integer, acpItemNo As Integer, acpCheckNo As Integer _
                                               , acvPlanCode As String, acpPayKind As Integer, acvOutlayCode As String _
                                               , acpPayeeNo As Integer, acvBgtDepCode As String, acpGroupNo As String _
                                               , acpPayeeName As String, acpBankCode As String, acpAccount As String _
                                               , acpPayDate As String, acvMemo As String, acpKind As String) As DataTable
            Return DBSQLTool.GetFilteredTable("dbo.ActPayVisa", "[acmYear], [acmNo], [acvNo], [acvSubNo]" _
                , {"acmYear", "acmNo", "acvNo", "acmNo1", "acvNo1", "acpPayYear", "acpPayNo", "acmNo2", "acvNo2", "acvSubNo" _
                , "acvOutlayYear", "acpItemNo", "acpCheckNo", "acvPlanCode", "acpPayKind", "acvOutlayCode", "acpPayeeNo" _
                , "acvBgtDepCode", "acpGroupNo", "acpPayeeName", "acpBankCode", "acpAccount", "acpPayDate", "acvMemo", "acpKind"} _
                , {acmYear, acmNo, acvNo, acmNo1, acvNo1, acpPayYear, acpPayNo, acmNo2, acvNo2, acvSubNo _
                , acvOutlayYear, acpItemNo, acpCheckNo, acvPlanCode, acpPayKind, acvOutlayCode, acpPayeeNo _
                , acvBgtDepCode, acpGroupNo, acpPayeeName, acpBankCode, acpAccount, acpPayDate, acvMemo, acpKind})
        End Function
    End Class
End Namespace
