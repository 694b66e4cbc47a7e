' The custom functions of part 003, called by name as the program calls them, against the K3 Cloud stand-in.
Imports Newtonsoft.Json.Linq

Public Class FunctionTests
    Private Const Acct = "YOUR_ACCT_ID", User = "api_user_a", Password = "YOUR_PASSWORD"

    ''' <summary>The rows of a query, read through WEBAPI_read.</summary>
    Private Shared Function Query(formId As String, keys As String, filter As String) As JArray
        Return JArray.Parse(CStr(Functions.Execute("WEBAPI_read", Acct, User, Password, formId, keys, filter)))
    End Function

    ''' <summary>
    ''' Expects answer to be JSON object text carrying Result.ResponseStatus.IsSuccess; text that is
    ''' not a JSON object makes JObject.Parse throw instead of giving False.
    ''' </summary>
    Private Shared Function Succeeded(answer As Object) As Boolean
        Return CBool(JObject.Parse(CStr(answer))("Result")("ResponseStatus")("IsSuccess"))
    End Function

    <Fact>
    Public Sub ReadAndAnalyzeFillAGridWithTheCaptionsAndTypesGiven()
        ' Written captures the console, because the failed login at the end of this block reports
        ' 登陆失败! there rather than in its return value.
        Dim output = Written(
            Sub()
                Forms("WEBAPI测试窗口").Show()
                ' The filter keeps exactly one order, so row 0 of the grid below is CGDD001.
                Dim json = Functions.Execute("WEBAPI_read", Acct, User, Password, "PUR_PurchaseOrder", "FBillNo,FDate,FBillAllAmount", "FBillNo = 'CGDD001'")
                ' The third argument gives one type letter per caption, in the same order: C, D
                ' and B become String, Date and Double columns, as the next assertion checks.
                Functions.Execute("WEBAPI_analyze", "WEBAPI测试窗口_Table1", "单据编号,日期,价税合计", "C,D,B", json)
                Dim table = DataTables("WEBAPI测试窗口_Table1").Base
                Assert.Equal({GetType(String), GetType(Date), GetType(Double)}, table.Columns.Cast(Of System.Data.DataColumn).Select(Function(c) c.DataType))
                ' The date uses the current year because Harness.Start replaces {YEAR} in
                ' k3data.json with today's year before the server reads it.
                Assert.Equal({"CGDD001", New Date(Date.Today.Year, 2, 10), 226.0}, table.Rows(0).ItemArray)
                ' A wrong password turns the whole answer into the plain text "err", which
                ' WEBAPI_analyze would later fail to parse.
                Assert.Equal("err", Functions.Execute("WEBAPI_read", Acct, User, "wrong", "PUR_PurchaseOrder", "FBillNo", ""))
            End Sub)
        Assert.Contains("登陆失败!", output)
    End Sub

    <Fact>
    Public Sub MaterialChainSavesSubmitsAndAuditsAndUnauditsBeforeAUnitChange()
        Ui(Sub()
               ' With 0 and 0 as the last two arguments a new material is made, and the answer is
               ' 成功_ followed by the material id the server stored, which the query below reads
               ' back.
               Dim answer = Functions.Execute("Ag7hoxV9HciyxtYvy", Acct, User, Password, "M100", "新物料", "型号", "描述", "服务", "套", 0, 0)
               Dim stored = Query("BD_MATERIAL", "FMATERIALID,FDocumentStatus", "FNumber = 'M100'")
               Assert.Equal("成功_" & CStr(stored(0)(0)), answer)
               Assert.Equal("C", CStr(stored(0)(1)))
               ' With the existing id 502 and 1 as the last argument, the answer carries that same
               ' id and the material ends in status C again, as the next line checks.
               Assert.Equal("成功_502", Functions.Execute("Ag7hoxV9HciyxtYvy", Acct, User, Password, "M002", "螺母", "", "", "外购", "套", 502, 1))
               Assert.Equal("C", CStr(Query("BD_MATERIAL", "FDocumentStatus", "FMATERIALID = 502")(0)(0)))
           End Sub)
    End Sub

    <Fact>
    Public Sub CustomerAndBaseDataChainsSaveAndTellAFailedSaveOrLogin()
        Ui(Sub()
               Dim answer = CStr(Functions.Execute("A6E06wL2lrNoQKSfl", Acct, User, Password, "BD_Customer", "C100", "客户乙", "乙", "S01", "乙乙", "126", 0, 0))
               Assert.StartsWith("成功_", answer)
               Assert.Equal("客户乙", CStr(Query("BD_Customer", "FName", "FNumber = 'C100'")(0)(0)))
               ' C001 already exists in the server data, so this save fails and the function
               ' answers err_保存失败 rather than throwing.
               Assert.Equal("err_保存失败", Functions.Execute("A6E06wL2lrNoQKSfl", Acct, User, Password, "BD_Customer", "C001", "客户甲", "", "S01", "", "126", 0, 0))
               Assert.Equal("err_登陆", Functions.Execute("A6E06wL2lrNoQKSfl", Acct, User, "wrong", "BD_Customer", "C101", "", "", "", "", "126", 0, 0))
               Assert.StartsWith("成功_", CStr(Functions.Execute("AynLOr6Hy7APxIk9w", Acct, User, Password, "BD_Department", "D100", "部门甲", 13, "126")))
               Assert.Equal("C", CStr(Query("BD_Department", "FDocumentStatus", "FNumber = 'D100'")(0)(0)))
               ' D100 was created two lines above on the same running server, so saving it again
               ' is refused; this step relies on that earlier call.
               Assert.Equal("err_保存失败", Functions.Execute("AynLOr6Hy7APxIk9w", Acct, User, Password, "BD_Department", "D100", "部门甲", 13, "126"))
               Assert.Equal("err_登陆", Functions.Execute("AynLOr6Hy7APxIk9w", Acct, User, "wrong", "BD_Department", "D101", "", 13, "126"))
           End Sub)
    End Sub

    <Fact>
    Public Sub SamplePurchaseOrderIsSavedSubmittedAndAudited()
        ' AnXK9TuGHwvp2uWGp takes no arguments; the whole console output it writes must parse as a
        ' single JSON object for Succeeded.
        Dim output = Written(Sub() Functions.Execute("AnXK9TuGHwvp2uWGp"))
        Assert.True(Succeeded(output))
        ' The sample order is found by F_BHR_DDLB = '2' and must end audited, status C.
        Ui(Sub() Assert.Equal("C", CStr(Query("PUR_PurchaseOrder", "FDocumentStatus", "F_BHR_DDLB = '2'")(0)(0))))
    End Sub

    <Fact>
    Public Sub SampleSaleOrderIsSavedSubmittedAndAudited()
        ' Splitting on both CRLF and LF, without empty entries, gives one entry per written line
        ' whichever line ending is used.
        Dim lines = Written(Sub() Functions.Execute("ACLPNly8MyI1ZEbil")).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each prefix In {"销售订单保存成功返回:", "销售订单提交成功返回:", "销售订单审核成功返回:"}
            ' Single demands exactly one line per step; the text after the prefix must be that
            ' step's JSON answer.
            Assert.True(Succeeded(lines.Single(Function(l) l.StartsWith(prefix)).Substring(prefix.Length)), prefix)
        Next
        Ui(Sub()
               Dim order = Query("SAL_SaleOrder", "FDocumentStatus,FCustId.FNumber,FNote,FMaterialId.FNumber,FQty,FTaxPrice", "FCustId.FNumber = '21201231001'")
               ' The compact JSON text checks value types as well as values: quantity 1 stays an
               ' integer and the price 380.0 a float.
               Assert.Equal("[[""C"",""21201231001"",""abc-ceshi-719001"",""002"",1,380.0]]", order.ToString(Newtonsoft.Json.Formatting.None))
           End Sub)
    End Sub

    <Fact>
    Public Sub JsonBuildersMakeTheModelAndTheTransferLines()
        Ui(Sub()
               ' Both FNumber and FName take the second argument, X001, and both organisation
               ' numbers take the first, 126.
               Dim model = JObject.Parse(CStr(Functions.Execute("AsHsxLQE4y4UlfGC6", "126", "X001")))("Model")
               Assert.Equal({"X001", "X001", "126", "126"}, {model("FNumber"), model("FName"), model("FUseOrgId")("FNumber"), model("FCreateOrgId")("FNumber")}.Select(Function(v) CStr(v)))
               Dim line = JObject.Parse(CStr(Functions.Execute("AoQVqp4hGordiJjwP", "M001", 3, "CK01", "CK02", "备注")))("FBillEntry")(0)
               ' CStr of the quantity token turns the number 3 into "3" so all five values compare
               ' as strings.
               Assert.Equal({"M001", "3", "CK01", "CK02", "备注"}, {line("FMaterialId")("FNumber"), line("FQty"), line("FSrcStockId")("FNumber"), line("FDestStockId")("FNumber"), line("FNoteEntry")}.Select(Function(v) CStr(v)))
           End Sub)
    End Sub

    <Fact>
    Public Sub PushAndBatchSaveRunWithTheCookieOfALogin()
        Ui(Sub()
               ' The cookies come from Harness.Login; these two functions take a cookie container
               ' in place of the account and password.
               Dim cookies = Login()
               Assert.True(Succeeded(Functions.Execute("Ar3PPx4RGS8SkIwvt", cookies, "{""FormId"":""STK_TransferDirect"",""data"":{""Numbers"":[""DB001""],""TargetFormId"":""STK_TRANSFEROUT""}}")))
               ' The empty filter reads every STK_TRANSFEROUT row, so this expects the push from
               ' DB001 to be the only one: quantity 4, status A.
               Assert.Equal("[[4,""A""]]", Query("STK_TRANSFEROUT", "FQty,FDocumentStatus", "").ToString(Newtonsoft.Json.Formatting.None))
               Assert.True(Succeeded(Functions.Execute("AqBvVBdXMLwxb7TcL", cookies, "{""FormId"":""BD_Supplier"",""data"":{""Model"":[{""FNumber"":""S1"",""FName"":""甲""},{""FNumber"":""S2"",""FName"":""乙""}]}}")))
               ' Again an empty filter: all BD_Supplier rows must be exactly the two saved in this
               ' batch.
               Assert.Equal("[[""S1""],[""S2""]]", Query("BD_Supplier", "FNumber", "").ToString(Newtonsoft.Json.Formatting.None))
               ' A new, empty CookieContainer carries no session, so the same push is refused with
               ' IsSuccess False.
               Assert.False(Succeeded(Functions.Execute("Ar3PPx4RGS8SkIwvt", New Net.CookieContainer(), "{""FormId"":""STK_TransferDirect"",""data"":{""Numbers"":[""DB001""],""TargetFormId"":""STK_TRANSFEROUT""}}")))
           End Sub)
    End Sub
End Class
