' Lets a user look up the summed amounts payable for one batch number, tick rows, and hand the
' ticked rows back as payment detail rows. Page_Load copies the caller's keys from the request
' into fields on every request. btnList_Click fills GridView1 through LoadGridData, and
' btnOK_Click reads the ticked grid rows through TypeOneFun or TypeTwoFun, chosen by the type
' value. Both build rows in the table returned by BasePayDT.GetAllPayVisaDT, store that table in
' Session under the key held in ctl_SessionID, and finish with ScriptTool.CloseWebPageNoMsg
' passing fnGetInfo().
Imports MyCoreTools
Imports MyDBTools
Imports MyWebTools
Imports MySessionTools
Imports MyExtensionsTools
Imports MyWebScriptTools
Imports DB.BaseSql.DAT
Imports DB.Prod.DAT
Imports ToolsFun

Partial Public Class FrmActPayeePay
    Inherits MyBasePage

    '傳遞值: acmYear  acmNo()  acmNo1
    Dim intDefAcmYear As Integer
    ''' <summary>
    ''' The fields are rebuilt for each request and filled in Page_Load, which runs before the click
    ''' handlers. A missing or non-numeric request value becomes 0 through Val. acmYear and acmNo go
    ''' into every built row, acmNo1 is used only to select visa records in TypeTwoFun, and
    ''' acpPayYear and acpPayNo fill the payment year and number columns.
    ''' </summary>
    Dim intDefAcmNo As Integer
    Dim intDefAcmNo1 As Integer
    Dim intDefAcpPayYear As Integer
    Dim intDefAcpPayNo As Integer

    ''' <summary>
    ''' Only the exact value "2" sends OK to TypeTwoFun; any other value, including an absent one,
    ''' sends it to TypeOneFun.
    ''' </summary>
    Dim strDefType As String = ""


    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        Me.CheckAuthentication = False
        Me.CheckSession = True
        Me.AddMetaNoCache = True
    End Sub

    Private Sub Page_InitComplete(sender As Object, e As EventArgs) Handles Me.InitComplete
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' This is rewritten from the request on every load, postbacks included. An absent value
        ' leaves the hidden field empty, and the OK handlers then give it a new GUID.
        ctl_SessionID.Value = If(Request("sessionID"), "")

        ' Val reads only the leading number, so "12x" gives 12 and an absent value gives 0. CInt
        ' throws if the number is outside the Integer range.
        intDefAcmYear = CInt(Val(If(Request("acmYear"), "")))
        intDefAcmNo = CInt(Val(If(Request("acmNo"), "")))
        intDefAcmNo1 = CInt(Val(If(Request("acmNo1"), "")))

        intDefAcpPayYear = CInt(Val(If(Request("acpPayYear"), "")))
        intDefAcpPayNo = CInt(Val(If(Request("acpPayNo"), "")))

        strDefType = If(Request("type"), "")

    End Sub

    Private Sub Page_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub

    Private Sub Page_PreRenderComplete(sender As Object, e As EventArgs) Handles Me.PreRenderComplete
    End Sub


    '查詢
    Protected Sub btnList_Click(sender As Object, e As EventArgs) Handles btnList.Click
        ' A blank batch number is refused with a message box, because LoadGridData matches the
        ' batch by equality and would bind nothing useful.
        Dim strAceWordNum As String = ctl_AceWordNum.Text.Trim
        If strAceWordNum <> "" Then
            BindGridData()
        Else
            WebMsgBox.Show("批號不可為空白。")
        End If
    End Sub

    Private Sub BindGridData()
        ' Each search rebinds from a fresh query and replaces any rows the user had already
        ' ticked.
        Dim dtSource As DataTable = LoadGridData()

        With GridView1
            .DataSource = dtSource
            .DataBind()
        End With
        GridViewTool.EmptyGridShowHeader(GridView1)
    End Sub

    Private Function LoadGridData() As DataTable
        ' The query returns one row per year, department, subject year, plan code and use code,
        ' summing 應付金額; plan and use names go through MAX because they are not grouped. Plan codes
        ' starting with 30101 are moved to department 102 with a fixed name, and the same CASE
        ' expressions are repeated in GROUP BY so that SELECT and GROUP BY agree. For example, two
        ' rows for plan 3010101 and use 21, from departments 05 and 07 with 100 each, become one
        ' row for department 102 with 200.
        Dim sql As New Text.StringBuilder

        With sql
            .Append(vbCrLf)
            .Append("   SELECT " & vbCrLf)
            .Append("     [年度]" & vbCrLf)
            .Append("   , (CASE WHEN [計畫代碼] Like '30101%' Then '102' Else [部門代碼] End) As [部門代碼]" & vbCrLf)
            .Append("   , (CASE WHEN [計畫代碼] Like '30101%' Then '人事室' Else [部門名稱] End) As [部門名稱] " & vbCrLf)
            .Append("   , [科目年度別]" & vbCrLf)
            .Append("   , [計畫代碼]" & vbCrLf)
            .Append("   , MAX([計畫名稱]) As [計畫名稱]" & vbCrLf)
            .Append("   , [用途別代碼]" & vbCrLf)
            .Append("   , MAX([用途別名稱]) As [用途別名稱]" & vbCrLf)
            .Append("   , SUM([應付金額]) As [應付金額]" & vbCrLf)
            .Append("   FROM dbo.fn_GetActPayeeDataDT(@parAceYear) fgapdd" & vbCrLf)
            ' WHERE 1 = 1 lets every filter begin with And. The query keeps only expense type 2,
            ' rows not flagged as returned (NULL counts as not returned), audited rows, and the
            ' given batch.
            .Append("       WHERE 1 = 1 " & vbCrLf)
            .Append("   And [費用種類代碼]='2'" & vbCrLf)
            .Append("   AND [年度]=@parAceYear" & vbCrLf)
            ' This piece has no vbCrLf, but the next piece begins with spaces, so the SQL still
            ' reads "'0'   AND".
            .Append("   And IsNull([退件旗標],'0') ='0'")
            .Append("   AND [是否審核]='1'" & vbCrLf)
            .Append("   AND [批號]=@parAceWordNum" & vbCrLf)
            .Append("       GROUP BY [年度]" & vbCrLf)
            .Append("   , (CASE WHEN [計畫代碼] Like '30101%' Then '102' Else [部門代碼] End)" & vbCrLf)
            .Append("   , (CASE WHEN [計畫代碼] Like '30101%' Then '人事室' Else [部門名稱] End)" & vbCrLf)
            .Append("   , [科目年度別]" & vbCrLf)
            .Append("   , [計畫代碼]" & vbCrLf)
            .Append("   , [用途別代碼]" & vbCrLf)
        End With

        Dim ParamColl As New DBBaseTool.ParameterCollection
        ' The year comes from SessionManager.Default_Year, not from the acmYear request value, and
        ' feeds both the function argument and the [年度] filter. The batch is trimmed the same way
        ' as in the check in btnList_Click.
        ParamColl.Add(DBSQLTool.GetSqlParameter("@parAceYear", SessionManager.Default_Year, SqlDbType.SmallInt))
        ParamColl.Add(DBSQLTool.GetSqlParameter("@parAceWordNum", ctl_AceWordNum.Text.Trim, SqlDbType.VarChar))

        Return DBSQLTool.GetDBTable(sql.ToString, ParamColl)
    End Function

    Protected Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If strDefType = "2" Then
            TypeTwoFun()
        Else
            TypeOneFun()

        End If

    End Sub

    '付款
    Private Sub TypeOneFun()

        ' 可視預算 - 取得結構
        Dim dtBase As DataTable = BasePayDT.GetAllPayVisaDT(1 _
                                                            , 1 _
                                                            , 0 _
                                                            , -1 _
                                                            , -1 _
                                                            , 1 _
                                                            , 1 _
                                                            , 0 _
                                                            , 0 _
                                                            , 0 _
                                                            , 0 _
                                                            , 0 _
                                                            , 0 _
                                                            , Nothing _
                                                            , -1 _
                                                            , Nothing _
                                                            , 0 _
                                                            , Nothing _
                                                            , Nothing _
                                                            , Nothing _
                                                            , Nothing _
                                                            , Nothing _
                                                            , Nothing _
                                                            , Nothing _
                                                            , "1")

        Dim dtActList As DataTable = LoadGridData()

        Dim drNew As DataRow

        Dim i As Integer = 0

        ' Only ticked rows become output rows. i counts ticked rows, not grid positions, so
        ' ticking grid rows 1 and 4 gives acvNo and acvSubNo values of 1 and 2. Values are read
        ' from GridView1's controls in this request, so with an empty grid no rows are added.
        For j As Integer = 0 To GridView1.Rows.Count - 1
            If ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "CBdgSelect") = True Then

                i = i + 1

                ' NewRow takes its columns from the table returned by GetAllPayVisaDT, so every
                ' column name assigned below must exist there or the assignment throws.
                drNew = dtBase.NewRow

                drNew("acmYear") = intDefAcmYear '計畫年度
                drNew("acmNo") = intDefAcmNo '作業類別
                drNew("acvNo") = i '作業別
                ' TypeOneFun links no visa record, so these four link columns are always 0, unlike
                ' in TypeTwoFun.
                drNew("acmNo1") = 0
                drNew("acvNo1") = 0
                drNew("acmNo2") = 0
                drNew("acvNo2") = 0

                drNew("acpPayYear") = intDefAcpPayYear '付款年度
                drNew("acpPayNo") = intDefAcpPayNo '付款批號
                drNew("acvSubNo") = i '明細項次

                drNew("acvOutlayYear") = ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvOutlayYear") '"科目年度別"
                drNew("acvPlanCode") = ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvPlanCode") '"計畫代碼"
                drNew("acvOutlayCode") = ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvOutlayCode") '"用途別代碼"

                drNew("acvMoney") = ExtenNum.ToMyNumberNonFormat(ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "LBdgAcvMoney").ToString()) '付款金額

                drNew("acvBgtDepCode") = ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvBgtDepCode") '經費歸屬單位代碼

                ' The batch is read from the text box at OK time and trimmed as in the search.
                drNew("acpGroupNo") = ctl_AceWordNum.Text.Trim() '批號
                dtBase.Rows.Add(drNew)

            End If
        Next

        ' A GUID key is created only when the caller passed no sessionID. It is written to the
        ' hidden field so that the Session key matches the value rendered with the page.
        If ctl_SessionID.Value = "" Then ctl_SessionID.Value = Guid.NewGuid.ToString

        ' The table object itself goes into Session; pressing OK again with the same key replaces
        ' the earlier table.
        Session(ctl_SessionID.Value) = dtBase

        ' This comes after the Session write, so the script named here is sent only once the data
        ' is stored.
        ScriptTool.CloseWebPageNoMsg("fnGetInfo();")

    End Sub

    '轉帳
    Private Sub TypeTwoFun()

        Dim dtBase As DataTable = BasePayDT.GetAllPayVisaDT(1 _
                                                     , 1 _
                                                     , 0 _
                                                     , -1 _
                                                     , -1 _
                                                     , 1 _
                                                     , 1 _
                                                     , 0 _
                                                     , 0 _
                                                     , 0 _
                                                     , 0 _
                                                     , 0 _
                                                     , 0 _
                                                     , Nothing _
                                                     , -1 _
                                                     , Nothing _
                                                     , 0 _
                                                     , Nothing _
                                                     , Nothing _
                                                     , Nothing _
                                                     , Nothing _
                                                     , Nothing _
                                                     , Nothing _
                                                     , Nothing _
                                                     , "1")


        ' The visa records for the caller's acmYear, acmNo and acmNo1 are loaded once, before the
        ' loop. Each ticked row then searches this table with RowFilter instead of querying again.
        Dim dtVisaList As DataTable = ProdDT.GetAllActVisaDT(intDefAcmYear, intDefAcmNo, 0 _
                                                      , intDefAcmNo1, -1, 0, 0 _
                                                      , 0, 0, 0, 0, 0 _
                                                      , Nothing, -1, 0, 0 _
                                                      , Nothing, Nothing _
                                                      , Nothing, Nothing _
                                                      , Nothing, Nothing, Nothing _
                                                      , "3", Nothing, Nothing)

        Dim drNew As DataRow

        Dim intNo As Integer = 0

        Dim strPlanCode As String = ""
        Dim strOutlayCode As String = ""
        Dim dbMoney As Double = 0.0
        Dim dbUseMoney As Double = 0.0

        ' As in TypeOneFun, intNo numbers ticked rows from 1, but acvNo takes that number only
        ' when no visa record matches.
        For j As Integer = 0 To GridView1.Rows.Count - 1
            If ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "CBdgSelect") = True Then

                strPlanCode = CStr(ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvPlanCode"))
                strOutlayCode = CStr(ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvOutlayCode"))
                dbMoney = CDbl(ExtenNum.ToMyNumberNonFormat(ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "LBdgAcvMoney").ToString())) '付款金額

                ' Single quotes are doubled so that codes containing ' stay valid DataView
                ' literals, and only records with VisaMoneyLeft above 0 (NULL counts as 0) match.
                ' For example, plan 3010101 and use 21 give acvPlanCode='3010101' And
                ' acvOutlayCode='21' And IsNull(VisaMoneyLeft,0)>0. Each row's filter replaces the
                ' previous one on the same DefaultView.
                dtVisaList.DefaultView.RowFilter = "acvPlanCode='" & Replace(strPlanCode, "'", "''") & "' And acvOutlayCode='" & Replace(strOutlayCode, "'", "''") & "' And IsNull(VisaMoneyLeft,0)>0 "

                intNo = intNo + 1

                drNew = dtBase.NewRow

                drNew("acmYear") = intDefAcmYear '計畫年度
                drNew("acmNo") = intDefAcmNo '作業類別

                ' With several matches, the first one in view order is used. Its five link columns
                ' are copied together so that the row points at a single record.
                If dtVisaList.DefaultView.Count > 0 Then
                    drNew("acvNo") = dtVisaList.DefaultView(0)("acvNo") ' 作業別
                    drNew("acmNo1") = dtVisaList.DefaultView(0)("acmNo1")
                    drNew("acvNo1") = dtVisaList.DefaultView(0)("acvNo1")
                    drNew("acmNo2") = dtVisaList.DefaultView(0)("acmNo2")
                    drNew("acvNo2") = dtVisaList.DefaultView(0)("acvNo2")
                Else
                    ' When no record matches, acvNo falls back to the ticked-row count and the
                    ' link columns to 0, as in TypeOneFun.
                    drNew("acvNo") = intNo '作業別
                    drNew("acmNo1") = 0
                    drNew("acvNo1") = 0
                    drNew("acmNo2") = 0
                    drNew("acvNo2") = 0
                End If


                drNew("acpPayYear") = intDefAcpPayYear '付款年度
                drNew("acpPayNo") = intDefAcpPayNo '付款批號
                drNew("acvSubNo") = intNo '明細項次


                drNew("acvOutlayYear") = ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvOutlayYear") '"科目年度別"
                drNew("acvPlanCode") = strPlanCode '"計畫代碼"
                drNew("acvOutlayCode") = strOutlayCode '"用途別代碼"
                drNew("acvMoney") = ExtenNum.ToMyNumberNonFormat(ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "LBdgAcvMoney").ToString()) '付款金額
                drNew("acvBgtDepCode") = ObjCtrlTool.GetCtrlVal(GridView1.Rows(j), "TBdgAcvBgtDepCode") '經費歸屬單位代碼

                drNew("acpGroupNo") = ctl_AceWordNum.Text.Trim() '批號

                dtBase.Rows.Add(drNew)

            End If
        Next

        ' The key rule and Session write are the same as in TypeOneFun, so the stored table has
        ' the same layout whichever type ran.
        If ctl_SessionID.Value = "" Then ctl_SessionID.Value = Guid.NewGuid.ToString

        Session(ctl_SessionID.Value) = dtBase

        ScriptTool.CloseWebPageNoMsg("fnGetInfo();")

    End Sub

End Class
