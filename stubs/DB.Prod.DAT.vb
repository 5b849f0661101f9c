' Stand-in for the maker's DB.Prod.DAT library: the visa rows (dbo.ActVisa) with their money left.
Imports System.Data
Imports MyDBTools

Namespace DB.Prod.DAT
    Public Class ProdDT
        ''' <summary>The visa rows that match every argument, in acvNo order; Nothing, 0 or -1 matches any value.</summary>
        Public Shared Function GetAllActVisaDT(acmYear As Integer, acmNo As Integer, acvNo As Integer _
                                               , acmNo1 As Integer, acvNo1 As Integer, acmNo2 As Integer, acvNo2 As Integer _
                                               , acvSubNo As Integer, acvOutlayYear As Integer, acvItemNo As Integer _
                                               , acvCheckNo As Integer, acvPayeeNo As Integer _
                                               , acvPlanCode As String, acvPayKind As Integer, acvBgtYear As Integer, acvMonth As Integer _
                                               , acvOutlayCode As String, acvBgtDepCode As String _
                                               , acvDate As String, acvMemo As String _
                                               , acvPayeeName As String, acvBankCode As String, acvAccount As String _
                                               , acvKind As String, acvUserID As String, acvNote As String) As DataTable
            Return DBSQLTool.GetFilteredTable("dbo.ActVisa", "[acmYear], [acmNo], [acvNo]" _
                , {"acmYear", "acmNo", "acvNo", "acmNo1", "acvNo1", "acmNo2", "acvNo2", "acvSubNo", "acvOutlayYear", "acvItemNo" _
                , "acvCheckNo", "acvPayeeNo", "acvPlanCode", "acvPayKind", "acvBgtYear", "acvMonth", "acvOutlayCode" _
                , "acvBgtDepCode", "acvDate", "acvMemo", "acvPayeeName", "acvBankCode", "acvAccount", "acvKind", "acvUserID", "acvNote"} _
                , {acmYear, acmNo, acvNo, acmNo1, acvNo1, acmNo2, acvNo2, acvSubNo, acvOutlayYear, acvItemNo _
                , acvCheckNo, acvPayeeNo, acvPlanCode, acvPayKind, acvBgtYear, acvMonth, acvOutlayCode _
                , acvBgtDepCode, acvDate, acvMemo, acvPayeeName, acvBankCode, acvAccount, acvKind, acvUserID, acvNote})
        End Function
    End Class
End Namespace
