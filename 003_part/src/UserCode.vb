Option Compare Text
Imports System
Imports Foxtable
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports System.Net   '引用部件
Imports System.Security.Cryptography
Imports System.Convert
Imports System.IO
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Holds every call this program makes to the WebAPI server. Each public function takes one Args()
''' As Object array and reads its inputs by position. There are three kinds: senders, which POST a
''' ready JSON body to one service method and return the raw reply; builders, which return a JSON
''' fragment as text; and workflows, which log in and then chain save, submit and audit through
''' Functions.Execute using one cookie container. K3CloudUrl is the only shared state. Under Option
''' Compare Text, "=" and "&lt;&gt;" on strings ignore case.
''' </summary>
Public Module UserCode
    ' The K3 Cloud WebAPI base address: the setting K3CLOUD_URL, else the company server.
    Private ReadOnly K3CloudUrl As String = If(Environment.GetEnvironmentVariable("K3CLOUD_URL"), "http://10.200.8.1/k3cloud/")

    ''' <summary>
    ''' Logs in with Args(0) to Args(2) and, if the login result is 1, runs a bill query for form
    ''' Args(3) with field keys Args(4) and filter Args(5), returning the query reply unparsed. A
    ''' login result other than 1 returns "err". Inside the Try, a network error, an HTTP error
    ''' status or a reply that is not JSON is shown in a message box. The function then ends with no
    ''' Return, so the caller gets Nothing.
    ''' </summary>
    Public Function AQoq3GVaWcC9nwqqC(Args() As Object) As Object
        ' These reads sit before the Try, so an Args array with fewer than six entries throws to
        ' the caller and never reaches the message box.
        Dim formId As String = Args(3)
        Dim fieldKeys As String = Args(4)
        Dim filterString As String = Args(5)
        '01 登陆函数（传入3个参数）
        Dim Data = New JObject()
        ' The login body is {"parameters":[Args(0),Args(1),Args(2),2052]}. Every login in this
        ' module uses this order: three caller values followed by the fixed 2052.
        Dim jaData = New JArray()
        jaData.Add(Args(0))
        jaData.Add(Args(1))
        jaData.Add(Args(2))
        jaData.Add(2052)
        Data("parameters") = jaData

        Try

            System.GC.Collect()
            Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc")
            Dim responseStream As Stream
            Dim responseData As String
            Dim reqStream As System.IO.Stream
            Dim aa As Object
            myReq.Method = "POST"
            myReq.ContentType = "application/json;charset=UTF-8"
            myReq.KeepAlive = True
            ' This container keeps the cookies set by the login reply. The query request below is
            ' given the same container, which is how the login session carries over to it.
            Dim cc As CookieContainer = New System.Net.CookieContainer()
            myReq.CookieContainer = cc '创建请求
            ' ContentLength is the count of UTF-8 bytes, not of characters. A body holding the two
            ' characters "登陆" adds 6 bytes to it, not 2.
            Dim aByte As Byte() = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data))
            myReq.ContentLength = aByte.LongLength
            myReq.MaximumAutomaticRedirections = 50
            myReq.AllowAutoRedirect = True
            ' HttpWebRequest allows no header or length changes once the request stream is open,
            ' so every property above has to be set before this call.
            reqStream = myReq.GetRequestStream()
            '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
            reqStream.Write(aByte, 0, aByte.Length)
            reqStream.Close()
            '写入数据到请求流
            aa = myReq.GetResponse()
            responseStream = aa.GetResponseStream()
            '4、接收响应:HttpWebResponse 对象GetResponse且获取流
            Dim responseReader As New StreamReader(responseStream)
            With responseReader
                responseData = .ReadToEnd()

                ' The reply must be a JSON object, or JObject.Parse throws. Only a LoginResultType
                ' of 1 leads on to the query.
                Dim jo As JObject = JObject.Parse(responseData)

                Dim status As Integer

                status = jo("LoginResultType")


                ' On this branch the login response, its stream and its reader stay open until the
                ' query finishes. They are closed inside the nested block just before the Return,
                ' because that Return leaves the method.
                If status = 1 Then

                    '02如果返回结果为1，才执行这一步
                    '02 查询函数（传入4个参数）

                    Dim Data2 = New JObject()
                    ' The query parameters are nested under "data" as
                    ' {"data":{"FormId":...,"FieldKeys":...,"FilterString":...,...}}, and the
                    ' three caller values go in unchanged.
                    Dim dataContent As JObject = New JObject()
                    dataContent("FormId") = formId
                    dataContent("FieldKeys") = fieldKeys
                    dataContent("FilterString") = filterString
                    dataContent("OrderString") = ""
                    dataContent("TopRowCount") = 0
                    dataContent("StartRow") = 0
                    dataContent("Limit") = 0
                    Data2("data") = dataContent
                    System.GC.Collect()
                    ' The second request uses the same base address. Because it is given the same
                    ' container, cc, it sends the cookies gathered at login.
                    Dim myReq2 As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.ExecuteBillQuery.common.kdsvc")
                    Dim responseStream2 As Stream
                    Dim responseData2 As String
                    Dim reqStream2 As System.IO.Stream
                    Dim aa2 As Object
                    myReq2.Method = "POST"
                    myReq2.ContentType = "application/json;charset=UTF-8"
                    myReq2.CookieContainer = cc '创建请求
                    Dim aByte2 As Byte() = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data2))
                    myReq2.ContentLength = aByte2.LongLength
                    myReq2.MaximumAutomaticRedirections = 50
                    myReq2.AllowAutoRedirect = True
                    reqStream2 = myReq2.GetRequestStream()
                    '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
                    reqStream2.Write(aByte2, 0, aByte2.Length)
                    reqStream2.Close()
                    reqStream2.Dispose()
                    '写入数据到请求流
                    aa2 = myReq2.GetResponse()
                    responseStream2 = aa2.GetResponseStream()
                    '4、接收响应:HttpWebResponse 对象GetResponse且获取流
                    With New StreamReader(responseStream2)
                        responseData2 = .ReadToEnd()
                        ' The query reply has already been read into responseData2, so the objects
                        ' for both requests can now be closed. The login objects are closed here
                        ' too, because the Return below skips any code after this block.
                        aa2.Close()
                        responseStream2.Close()
                        .Close()
                        myReq2.Abort()

                        aa.Close()
                        responseStream.Close()
                        responseReader.Close()
                        myReq.Abort()

                        ' The reply is shown and returned as raw text, so callers must parse the
                        ' JSON themselves.
                        Output.Show(responseData2)
                        Return responseData2
                    End With

                Else
                    ' No query was sent, so only the login objects need closing. The caller gets
                    ' the plain string "err" and no server reply.
                    Output.Show("登陆失败!")
                    aa.Close()
                    responseStream.Close()
                    .Close()
                    myReq.Abort()
                    Return "err"
                End If


            End With

        Catch ex As Exception

            ' The box shows a fixed reminder followed by the exception text. Because no value is
            ' returned after this, the caller must treat Nothing as failure.
            MessageBox.Show("请检查VPN是否连接!" & vbCrLf & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Loads a JSON array of rows into the Foxtable table named Args(0). First it runs a Fill whose
    ''' select list sets the table's columns. Then it adds one row for each JSON element and copies
    ''' cells by position. Last it formats money-like numeric columns and limits column widths.
    ''' Args(1) holds comma-separated aliases and Args(2) the matching comma-separated column names.
    ''' Args(3) is the JSON text. Results appear only in the table, since the function returns
    ''' nothing.
    ''' </summary>
    Public Function A2qXxAEbfftIKyPR5(Args() As Object) As Object

        ' This table name is written in braces as the source table of the select built below.
        Dim tableName As String = "列属性"
        Dim outputTable As String = Args(0)
        Dim columnAlias As String = Args(1)
        Dim columnName As String = Args(2)
        Dim jsonStr As String = Args(3)

        ' With Args(2) = "a,b" and Args(1) = "X,Y", the loop builds " select a AS X,b AS Y," and
        ' the Trim below drops the trailing comma.
        Dim sql = " select "
        Dim [alias] = columnAlias.Split(",")
        Dim column = columnName.Split(",")

        Dim i As Integer
        If column.Length > 0 Then
            Try
                For i = 0 To column.Length - 1
                    ' The alias at index i is paired with column i. The alias list needs at least
                    ' as many entries as the column list; otherwise indexing throws and the Catch
                    ' shows the parse-failure message.
                    sql = sql & column(i) & " AS " & [alias](i) & ","
                Next
                ' Trim(",") removes commas only at the ends, so the commas between columns stay.
                ' The fixed where condition limits which rows of the source table the Fill loads.
                sql = sql.Trim(",") & " from {" & tableName & "} where c='-1-1-1a' "
                Tables(outputTable).Fill(sql, True)
                RibbonMenu.StatusBar.Message1 = "正在统计..."
                RibbonMenu.StatusBar.Refresh()
                ' The text must be an array of arrays. For example, [[1,"a"],[2,"b"]] gives two
                ' rows, each with two cells.
                Dim JObj2 As JArray = JArray.Parse(jsonStr)

                ' Redraw stays off until ResumeRedraw. Both the normal path and the Catch call it,
                ' so the grid never stays frozen.
                Tables(outputTable).StopRedraw()

                Dim row As Integer = 0
                Dim totalRowCount As Integer = 0
                Dim row2 As Integer

                ' AddNew adds all the rows in a single call. For an empty JSON array no rows are
                ' added, and the copy loop below does nothing.
                totalRowCount = JObj2.Count
                If totalRowCount > 0 Then
                    Tables(outputTable).AddNew(totalRowCount)
                End If
                RibbonMenu.StatusBar.ProgressBar.Visible = True
                For rowIndex As Integer = 0 To JObj2.Count - 1
                    ' Rows(rowIndex) counts from the top of the table. The JSON rows therefore
                    ' land in the newly added rows only when the Fill above left the table empty.
                    Dim r As Row = Tables(outputTable).Rows(rowIndex)
                    ' Cells are matched by position, not by name. In a JSON row [1,"a"], 1 goes to
                    ' column 0 and "a" to column 1, following the order of the select list. A JSON
                    ' row longer than the column count throws and is caught.
                    For row2 = 0 To JObj2(rowIndex).Count() - 1
                        r(row2) = JObj2(rowIndex)(row2)
                    Next
                Next

                For Each col As Col In Tables(outputTable).Cols
                    If col.IsNumeric Then
                        ' String.Contains compares ordinally and is not affected by Option Compare
                        ' Text. A numeric column whose name contains 额 or 价 gets the format
                        ' #,##0.00, so 12345.6 shows as 12,345.60.
                        If col.Name.Contains("额") OrElse col.Name.Contains("价") Then
                            DataTables(outputTable).DataCols(col.Name).SetFormat("#,##0.00")
                        End If
                    End If
                Next
                ' The columns are sized to their content first, and the loop below then caps any
                ' column wider than 400 so that long text does not stretch the grid.
                Tables(outputTable).AutoSizeCols(2)
                For Each col As Col In Tables(outputTable).Cols
                    If col.Width > 400 Then
                        col.Width = 400
                    End If
                Next
                Tables(outputTable).ResumeRedraw()
                ' Reset clears the message set before the fill started and the progress bar that
                ' was made visible.
                RibbonMenu.StatusBar.Reset()

            Catch ex As Exception
                ' The Catch restores redraw and the status bar before showing the message, so a
                ' failed parse leaves the table usable. Rows added before the failure stay in the
                ' table.
                Tables(outputTable).ResumeRedraw()
                RibbonMenu.StatusBar.Reset()
                MessageBox.Show("解析失败,请检查!")
            End Try
        End If
    End Function


    ''' <summary>
    ''' Sends the Audit service call. Args(0) must be the CookieContainer from a successful login,
    ''' and Args(1) the finished JSON body. The reply is returned as raw text. Nothing is caught
    ''' here, so network or HTTP errors pass to the caller.
    ''' </summary>
    Public Function AqsUGdw71YB5rR9I2(Args() As Object) As Object
        '传入参数
        '1 cookie  2 data
        Dim cc As CookieContainer = Args(0)
        Dim aByte As Byte()
        Dim aa As Object
        ' The body is sent exactly as given. The callers in this module pass it already serialized
        ' through HttpFunctions.CompressJson.
        Dim value2 As String = Args(1)
        System.GC.Collect()
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.Audit.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream

        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(value2)
        ' The length must equal the number of bytes written below. Measuring the encoded array
        ' keeps the two in step even for non-ASCII text.
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            ' The body is already held in responseData, so closing the response and its stream,
            ' and aborting the request, do not affect the returned text.
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Return responseData
        End With
    End Function
    ''' <summary>
    ''' Sends the Save service call. It has the same inputs and reply handling as the Audit sender,
    ''' and differs only in the service name added to K3CloudUrl.
    ''' </summary>
    Public Function AZNDsfkVzkDvQKJmQ(Args() As Object) As Object
        '传入参数
        '1 cookie  2 data
        Dim cc As CookieContainer = Args(0)
        Dim aByte As Byte()
        Dim aa As Object
        Dim value2 As String = Args(1)
        System.GC.Collect()
        ' The service name is appended directly to the base address, so K3CloudUrl must end with a
        ' slash.
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.Save.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream

        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(value2)
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Return responseData
        End With

    End Function

    ''' <summary>
    ''' Creates one purchase order from a fixed JSON body. It logs in with fixed account, user and
    ''' password strings. Then it runs the project functions "save", "submit" and "audit" in order,
    ''' each only if the step before reports IsSuccess. Every outcome goes to the Output window, and
    ''' the function returns Nothing on all paths. Any exception passes to the caller.
    ''' </summary>
    Public Function AnXK9TuGHwvp2uWGp(Args() As Object) As Object
        '获取登录结果，验证账号和密码是否正确
        Dim Data = New JObject()
        Dim dataContent As JArray = New JArray()
        ' These three strings and 2052 form the login array, in the same order as the
        ' caller-supplied logins elsewhere in this module.
        dataContent.Add("YOUR_ACCT_ID")
        dataContent.Add("api_user_a")
        dataContent.Add("YOUR_PASSWORD")
        dataContent.Add(2052)
        Data("parameters") = dataContent
        System.GC.Collect()
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream
        Dim aa As Object
        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        ' A new container is created for each run, so no session is shared with earlier calls. The
        ' same container is passed to every later step of this run.
        Dim cc As CookieContainer = New System.Net.CookieContainer()
        myReq.CookieContainer = cc '创建请求
        Dim aByte As Byte() = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data))
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            ' The reply is parsed only after the connection is closed, which is possible because
            ' the full text is already in responseData.
            Dim jo As JObject = JObject.Parse(responseData)
            Dim status As Integer

            status = jo("LoginResultType")
            If status = 1 Then

                '生成JSON字符串 （正常生成，保留）
                Dim v_json_input66 As StringBuilder = New StringBuilder()
                v_json_input66.Append("{ ""NeedUpDateFields"": [], ")
                v_json_input66.Append(" ""NeedReturnFields"": [], ""IsDeleteEntry"": ""true"", ""SubSystemId"": """", ""IsVerifyBaseDataField"": ""false"", ""IsEntryBatchFill"": ""true"", ""ValidateFlag"": ""true"", ""NumberSearch"": ""true"", ""IsAutoAdjustField"": ""false"", ""InterationFlags"": """", ")
                v_json_input66.Append(" ""Model"": { ""FID"": 0, ""F_BHR_DDLB"": ""2"", ")
                v_json_input66.Append(" ""FBillTypeID"": { ""FNUMBER"": ""CGDD01_SYS"" }, ""FDate"": ""2022-06-29 00:00:00"", ""FSupplierId"": { ""FNumber"": ""01.0009"" }, ")
                v_json_input66.Append(" ""FPurchaseOrgId"": { ""FNumber"": ""101"" }, ""FPurchaseDeptId"": { ""FNumber"": ""BM000001"" }, ""FPurchaserId"": { ""FNumber"": ""0001"" }, ")
                v_json_input66.Append(" ""FProviderId"": { ""FNumber"": ""01.0009"" }, ""FSettleId"": { ""FNumber"": ""01.0009"" }, ""FChargeId"": { ""FNumber"": ""01.0009"" }, ")
                v_json_input66.Append(" ""FBase"": { ""FNUMBER"": ""10086"" }, ""FBase1"": { ""FNUMBER"": ""BM000001"" }, ""FIsModificationOperator"": false, ")
                v_json_input66.Append(" ""FChangeStatus"": ""A"", ""FACCTYPE"": ""Q"", ""FPOOrderFinance"": { ""FSettleCurrId"": { ""FNumber"": ""PRE001"" }, ")
                v_json_input66.Append(" ""FExchangeTypeId"": { ""FNumber"": ""HLTX01_SYS"" }, ""FExchangeRate"": 1.0, ""FPriceTimePoint"": ""1"", ")
                v_json_input66.Append(" ""FFOCUSSETTLEORGID"": { ""FNumber"": ""101"" }, ""FIsIncludedTax"": true, ""FISPRICEEXCLUDETAX"": true, ")
                v_json_input66.Append(" ""FLocalCurrId"": { ""FNumber"": ""PRE001"" }, ""FSupToOderExchangeBusRate"": 1.0, ""FSEPSETTLE"": false }, ")
                v_json_input66.Append(" ""FPOOrderEntry"": [ { ""FProductType"": ""1"", ""FMaterialId"": { ""FNumber"": ""001"" }, ""FMaterialDesc"": ""物业管理费"", ")
                v_json_input66.Append(" ""FUnitId"": { ""FNumber"": ""Pcs"" }, ""FQty"": 10.0, ""FPriceUnitId"": { ""FNumber"": ""Pcs"" }, ")
                ' FPrice is the tax-exclusive form of FTaxPrice at FEntryTaxRate: 10.0 / 1.13 =
                ' 8.8495575…, rounded to 8.849558. If either FTaxPrice or the rate changes, FPrice
                ' has to change with it.
                v_json_input66.Append(" ""FPriceUnitQty"": 10.0, ""FPriceBaseQty"": 10.0, ""FDeliveryDate"": ""2022-06-29 10:14:17"", ""FPrice"": 8.849558, ")
                v_json_input66.Append(" ""FTaxPrice"": 10.0, ""FEntryTaxRate"": 13.00, ""FRequireOrgId"": { ""FNumber"": ""101"" }, ")
                v_json_input66.Append(" ""FReceiveOrgId"": { ""FNumber"": ""101"" }, ""FEntrySettleOrgId"": { ""FNumber"": ""101"" }, ""FGiveAway"": false, ")
                v_json_input66.Append(" ""FStockUnitID"": { ""FNumber"": ""Pcs"" }, ""FStockQty"": 10.0, ""FStockBaseQty"": 10.0, ""FDeliveryControl"": true, ")
                v_json_input66.Append(" ""FTimeControl"": false, ""FDeliveryMaxQty"": 10.0, ""FDeliveryMinQty"": 10.0, ")
                v_json_input66.Append(" ""FDeliveryEarlyDate"": ""2022-06-29 10:14:17"", ""FDeliveryLastDate"": ""2022-06-29 10:14:17"", ")
                v_json_input66.Append(" ""FPriceCoefficient"": 1.0, ""FPlanConfirm"": true, ""FSalUnitID"": { ""FNumber"": ""Pcs"" }, ""FSalQty"": 10.0, ")
                v_json_input66.Append(" ""FCentSettleOrgId"": { ""FNumber"": ""101"" }, ""FDispSettleOrgId"": { ""FNumber"": ""101"" }, ")
                v_json_input66.Append(" ""FDeliveryStockStatus"": { ""FNumber"": ""KCZT02_SYS"" }, ""FIsStock"": false, ""FSalBaseQty"": 10.0, ")
                v_json_input66.Append(" ""FEntryPayOrgId"": { ""FNumber"": ""101"" }, ")
                v_json_input66.Append(" ""FEntryDeliveryPlan"": [ { ""FDeliveryDate_Plan"": ""2022-06-29 10:14:17"", ""FPlanQty"": 10.0, ""FPREARRIVALDATE"": ""2022-06-29 10:14:17"" } ] } ] } }")

                ' The parsed object becomes the "data" part of the wrapper,
                ' {"FormId":"PUR_PurchaseOrder","data":{...}}, which is serialized before it is
                ' handed on.
                Dim orderObject As JObject = JObject.Parse(v_json_input66.ToString)

                Dim webapidataset As New JObject() '数据请求
                webapidataset("FormId") = "PUR_PurchaseOrder"
                webapidataset("data") = orderObject
                '发起第一个现在流程

                Dim resultStr As String = Functions.Execute("save", {cc, HttpFunctions.CompressJson(webapidataset)})
                ' The reply must contain Result.ResponseStatus.IsSuccess. If a level is missing,
                ' the indexer yields Nothing and the next index throws NullReferenceException.
                ' Nothing is caught in this method.
                Dim resultJobject As JObject = JObject.Parse(resultStr)
                Dim resultStatus As Boolean = resultJobject("Result")("ResponseStatus")("IsSuccess")
                If resultStatus Then
                    '获取单据主表的ID
                    Dim BillId As Integer = resultJobject("Result")("Id")

                    '单据提交
                    Dim v_json_input2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""SelectedPostId"": 0, ""NetworkCtrl"": """" }"
                    ' Ids is sent as a JSON string built by joining text. For example, a BillId of
                    ' 100123 gives "Ids": "100123" and not a number or an array.
                    Dim Jobject2 As JObject = JObject.Parse(v_json_input2)
                    Dim webapidataset2 As New JObject() '数据请求
                    webapidataset2("FormId") = "PUR_PurchaseOrder"
                    webapidataset2("data") = Jobject2

                    ' Submit uses the same container, and so the same session, as the save. The
                    ' audit further down runs only if this reply reports IsSuccess.
                    Dim resultStr2 As String = Functions.Execute("submit", {cc, HttpFunctions.CompressJson(webapidataset2)})
                    Dim resultJobject2 As JObject = JObject.Parse(resultStr2)
                    If resultJobject2("Result")("ResponseStatus")("IsSuccess") Then
                        '单据审核
                        Dim v_json As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                        Dim Jobject3 As JObject = JObject.Parse(v_json)
                        Dim webapidataset3 As New JObject() '数据请求
                        webapidataset3("FormId") = "PUR_PurchaseOrder"
                        webapidataset3("data") = Jobject3
                        Dim resultStr3 As String = Functions.Execute("audit", {cc, HttpFunctions.CompressJson(webapidataset3)})
                        ' The audit reply is shown and not checked, and nothing is returned. A
                        ' caller can learn the outcome only from the Output window.
                        Output.Show(resultStr3)

                    End If
                End If
            Else
                ' A failed login leaves no order behind. Only "err" is shown.
                Output.Show("err")
            End If
        End With

    End Function


    ''' <summary>
    ''' Sends the Submit service call. Args(0) is the session container and Args(1) the JSON body.
    ''' The reply is returned unparsed, and errors go to the caller.
    ''' </summary>
    Public Function AZNBbkNRct5qaGV9K(Args() As Object) As Object
        '传入参数
        '1 cookie  2 data
        Dim cc As CookieContainer = Args(0)
        Dim aByte As Byte()
        Dim aa As Object
        Dim value2 As String = Args(1)
        System.GC.Collect()
        ' This request differs from the other senders only in the Submit service name appended to
        ' the base address.
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.Submit.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream

        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(value2)
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Return responseData
        End With

    End Function
    ''' <summary>
    ''' Sends the Push service call. It takes the same two positional inputs as the other senders,
    ''' returns the raw reply and lets errors propagate.
    ''' </summary>
    Public Function Ar3PPx4RGS8SkIwvt(Args() As Object) As Object
        '传入参数
        '1 cookie  2 data
        Dim cc As CookieContainer = Args(0)
        Dim aByte As Byte()
        Dim aa As Object
        Dim value2 As String = Args(1)
        System.GC.Collect()
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.Push.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream

        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(value2)
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Return responseData
        End With

    End Function

    ''' <summary>
    ''' Creates or updates one material record and carries it through save, submit and audit.
    ''' Args(0) to Args(2) are the login values and Args(3) to Args(8) the material fields. Args(9)
    ''' is the id of an existing record (0 or less means create), and Args(10) set to 1 asks for an
    ''' unaudit before saving. The function returns "成功_" plus the id, or "反审失败_" plus the id, or an
    ''' "err_" string naming the step that failed.
    ''' </summary>
    Public Function Ag7hoxV9HciyxtYvy(Args() As Object) As Object
        Dim value As String = Args(0)
        Dim value2 As String = Args(1)
        Dim value3 As String = Args(2)
        Dim value4 As String = Args(3) '物料编码
        Dim value5 As String = Args(4) '物料名称
        Dim value6 As String = Args(5) '物料型号
        Dim value7 As String = Args(6) '描述
        Dim value8 As String = Args(7) '物料属性
        Dim value9 As String = Args(8) '计量单位
        ' Both values are converted to Integer when read. An argument that cannot be converted
        ' throws here, before any request is sent.
        Dim value10 As Integer = Args(9) 'k3材料ID
        Dim value11 As Integer = Args(10) '更新单位状态

        ' The save further down runs only when this flag is 1. It is set to 1 either directly or
        ' after a successful unaudit.
        Dim AddOrUp As Integer = 0 '设置一个变量，如果是1 则保存物料
        '获取Cookie
        Dim Data = New JObject()
        Dim dataContent As JArray = New JArray()
        dataContent.Add(value)
        dataContent.Add(value2)
        dataContent.Add(value3)
        dataContent.Add(2052)
        Data("parameters") = dataContent
        System.GC.Collect()
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream
        Dim aa As Object
        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        Dim cc As CookieContainer = New System.Net.CookieContainer()
        myReq.CookieContainer = cc '创建请求
        Dim aByte As Byte() = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data))
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            ' The login response has been closed before parsing. From here on only cc carries the
            ' session.
            Dim jo As JObject = JObject.Parse(responseData)
            Dim status As Integer

            status = jo("LoginResultType")
            If status = 1 Then


                '生成JSON字符串 （正常生成，保留）

                Dim input As JObject = New JObject()
                ' The payload nests as input → "data" (input2) → "Model" (input3). Fields are
                ' added to input3 further down, and they appear in input because the same objects
                ' are referenced.
                Dim input2 As JObject = New JObject()
                Dim input3 As JObject = New JObject()
                input2("Model") = input3

                '物料保存编辑的说明
                '1. 如果物料已经存在，存在代码，就进行更新(添加ID,依然保存）；2.如果同时需要修改单位，则step1.反审批  step2.保存   3.单位更新  4.提交  5.审核
                '2. 如果是生成的物料，则按正常流程处理
                input("FormId") = "BD_MATERIAL"
                input("data") = input2

                ' A positive id turns the save into an update of that record through FMATERIALID,
                ' with IsDeleteEntry sent as "false".
                If value10 > 0 Then
                    input2("IsDeleteEntry") = "false"
                    input3("FMATERIALID") = value10

                Else
                    ' For a new record the unaudit flag is forced to 0, so a 1 passed with no id
                    ' can never start an unaudit.
                    value11 = 0
                End If
                ' The create and use organisation numbers are both fixed at "126" and do not come
                ' from the arguments.
                input3("FCreateOrgId") = New JObject()
                input3("FCreateOrgId")("FNumber") = "126"
                input3("FUseOrgId") = New JObject()
                input3("FUseOrgId")("FNumber") = "126"
                input3("FNumber") = value4  '物料代码
                input3("FName") = value5  '物料名称
                input3("FSpecification") = value6  '物料型号
                input3("FDescription") = value7  '描述信息
                input3("SubHeadEntity") = New JObject()

                ''''2022112风管物料分类修改
                input3("SubHeadEntity")("FCategoryID") = New JObject()
                input3("SubHeadEntity")("FTaxRateId") = New JObject()
                ' Under Option Compare Text, Args(7) equal to "服务" or "6" selects ErpClsID "6"
                ' together with its category and tax-rate codes. Any other value, including an
                ' empty string, selects the "1" set.
                If value8 = "服务" OrElse value8 = "6" Then '2022112风管物料分类修改
                    input3("SubHeadEntity")("FErpClsID") = "6"
                    input3("SubHeadEntity")("FCategoryID")("FNumber") = "CHLB06_SYS"  '物料分类
                    input3("SubHeadEntity")("FTaxRateId")("FNumber") = "SL06_SYS"   '默认税率
                Else '其他都是外购
                    input3("SubHeadEntity")("FErpClsID") = "1"
                    input3("SubHeadEntity")("FCategoryID")("FNumber") = "CHLB05_SYS"  '物料分类
                    input3("SubHeadEntity")("FTaxRateId")("FNumber") = "SL02_SYS"   '默认税率
                End If

                '2022112风管物料单位修改
                input3("SubHeadEntity")("FBaseUnitId") = New JObject()
                ' Args(8) equal to "套", "tao" (in any letter case, such as "TAO") or "03" sends
                ' base unit "03". Any other value, such as "个", sends "Pcs".
                If value9 = "套" OrElse value9 = "tao" OrElse value9 = "03" Then  '2022112风管物料单位修改
                    input3("SubHeadEntity")("FBaseUnitId")("FNumber") = "03"  '基本单位
                Else
                    input3("SubHeadEntity")("FBaseUnitId")("FNumber") = "Pcs"  '基本单位
                End If

                '单位更新需先反审
                If value11 = 1 AndAlso value10 > 0 Then ''单位需更新
                    ' The unaudit runs only for an existing record with Args(10) = 1, and its Ids
                    ' field carries Args(9) as a string.
                    Dim v_json2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & value10 & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                    Dim Jobject2_1 As JObject = JObject.Parse(v_json2)
                    Dim webapidataset2_1 As New JObject() '数据请求
                    webapidataset2_1("FormId") = "BD_MATERIAL"
                    webapidataset2_1("data") = Jobject2_1

                    Dim resultStr As String = Functions.Execute("WEBAPI_unaudit", {cc, HttpFunctions.CompressJson(webapidataset2_1)})
                    Dim resultJobject As JObject = JObject.Parse(resultStr)
                    ' If the unaudit fails, the reply is shown and the function returns at once,
                    ' so the record is neither saved nor submitted.
                    If resultJobject("Result")("ResponseStatus")("IsSuccess") Then
                        AddOrUp = 1
                    Else
                        Output.Show(resultStr)
                        Return "反审失败_" & value10
                    End If
                Else
                    AddOrUp = 1
                End If

                If AddOrUp = 1 Then  '保存编辑
                    ' The body sent is the full payload: FormId "BD_MATERIAL", with the model
                    ' under "data".
                    Dim resultStr As String = Functions.Execute("WEBAPI_save", {cc, HttpFunctions.CompressJson(input)})
                    Dim resultJobject As JObject = JObject.Parse(resultStr)
                    Dim resultStatus As Boolean = resultJobject("Result")("ResponseStatus")("IsSuccess")
                    If resultStatus Then
                        ' The id comes from the save reply, so submit and audit use the record the
                        ' server reports, both for a new record and for an update.
                        Dim newMaterialId As Integer = resultJobject("Result")("Id")   '返回物料的ID
                        Output.Show(newMaterialId)

                        '单据提交
                        Dim v_json_input2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & newMaterialId & """, ""SelectedPostId"": 0, ""NetworkCtrl"": """" }"
                        ' This Ids string builds the submit body, and a second body built with the
                        ' same id feeds the audit.
                        Dim Jobject2 As JObject = JObject.Parse(v_json_input2)
                        Dim webapidataset2 As New JObject() '数据请求
                        webapidataset2("FormId") = "BD_MATERIAL"
                        webapidataset2("data") = Jobject2

                        Dim resultStr2 As String = Functions.Execute("WEBAPI_submit", {cc, HttpFunctions.CompressJson(webapidataset2)})
                        Dim resultJobject2 As JObject = JObject.Parse(resultStr2)
                        ' Audit runs only after a successful submit. The audit reply is shown but
                        ' not checked before success is reported.
                        If resultJobject2("Result")("ResponseStatus")("IsSuccess") Then
                            Output.Show("提交成功")
                            '单据审核
                            Dim v_json As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & newMaterialId & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                            Dim Jobject3 As JObject = JObject.Parse(v_json)
                            Dim webapidataset3 As New JObject() '数据请求
                            webapidataset3("FormId") = "BD_MATERIAL"
                            webapidataset3("data") = Jobject3
                            Dim resultStr3 As String = Functions.Execute("WEBAPI_audit", {cc, HttpFunctions.CompressJson(webapidataset3)})
                            Output.Show(resultStr3)
                            ' Success is signalled by the prefix followed by the id, for example
                            ' "成功_100235". Callers can split on the underscore to get the id.
                            Return "成功_" & newMaterialId
                        Else
                            Output.Show("提交失败" & resultStr2)
                            Return "err_提交失败"
                        End If

                    Else
                        Output.Show("保存失败" & resultStr)
                        ' No submit is tried after a failed save, and the server reply goes to
                        ' Output only.
                        Return "err_保存失败"
                    End If
                Else
                    Output.Show("反审失败")
                    Return "err_反审失败"
                End If

            Else
                Output.Show("err_登陆")
                ' A failed login returns before any payload is sent.
                Return "err_登陆"
            End If
        End With

    End Function

    ''' <summary>
    ''' Builds the JSON for one sales-order line: material number Args(0), quantity Args(1),
    ''' tax-inclusive price Args(2), tax rate Args(3), outgoing stock number Args(4) and note
    ''' Args(5). It returns the text {"FSaleOrderEntry":[{...}]}, the key the sales-order workflow
    ''' below reads out of its line JSON.
    ''' </summary>
    Public Function ADvnGYrpVUt6MjPsB(Args() As Object) As Object

        Dim materialCode As String = Args(0)
        ' Quantity and tax rate are converted to Integer using VB rounding, which rounds halves to
        ' even. A quantity of 2.5 becomes 2 and 3.5 becomes 4, while the price keeps its decimals
        ' as a Double.
        Dim qty As Integer = Args(1)
        Dim taxprice As Double = Args(2)
        Dim entryTaxRate As Integer = Args(3)
        Dim outStockCode As String = Args(4)
        Dim entryNote As String = Args(5)

        Dim lineItem As New JObject
        Dim materialId As New JObject
        Dim SoSrcStockId As New JObject
        Dim SaleOrderEntry As New JArray
        Dim jo As New JObject

        lineItem("FRowType") = "Standard"
        materialId("FNumber") = materialCode
        lineItem("FMaterialId") = materialId
        lineItem("FQty") = qty
        lineItem("FTaxPrice") = taxprice
        lineItem("FEntryTaxRate") = entryTaxRate
        SoSrcStockId("FNumber") = outStockCode
        lineItem("FSOStockId") = SoSrcStockId
        lineItem("FEntryNote") = entryNote

        ' The entry array always holds exactly one line. An order with several lines needs several
        ' results merged into a single array.
        SaleOrderEntry.Add(lineItem)
        jo("FSaleOrderEntry") = SaleOrderEntry
        Return jo.ToString()

    End Function


    ''' <summary>
    ''' Builds the header JSON for a sales-order save from seventeen positional strings, Args(0) to
    ''' Args(16), and returns it as text. The bill type is fixed, and the customer, sales
    ''' organisation, department and base field always take Args(0), Args(1), Args(2) and Args(4).
    ''' Salesperson and several text fields are left out when empty. F_BHR_Text and F_BHR_Text11 are
    ''' always written, even when empty.
    ''' </summary>
    Public Function A9pd7gJgBKApMEd4o(Args() As Object) As Object
        Dim FCustNumber As String = Args(0)
        Dim FSaleOrgNumber As String = Args(1)
        Dim FSaleDeptNumber As String = Args(2)
        Dim FSalerNumber As String = Args(3)
        Dim FBaseNumber As String = Args(4)
        ' The names here differ from the targets: Args(5) is written to FNote, Args(6) becomes the
        ' F_TENU_Assistant number, and Args(8) becomes the F_TENU_Assistant1 number.
        Dim F_TENU_Assistant As String = Args(5)
        Dim F_TENU_Assistant2 As String = Args(6)
        Dim F_BHR_BASE As String = Args(7)
        Dim F_BHR_ASSISTANT1 As String = Args(8)
        Dim F_TENU_Text As String = Args(9)
        Dim F_TENU_Text1 As String = Args(10)
        Dim Ftext2 As String = Args(11)
        Dim Ftext As String = Args(12)
        Dim Ftext1 As String = Args(13)
        Dim F_BHR_Text As String = Args(14)
        Dim F_BHR_Text11 As String = Args(15)
        Dim F_TENU_Text11 As String = Args(16)

        '任务1. 整理出模型本体节点下的属性值（直接下级属性），赋值。
        Dim lineItem As New JObject() '主bd_MatSupplierRel 实体标识key
        ' Each reference field gets its own small JObject in the form {"FNumber":...}. lineItem is
        ' the outer save body, and its "Model" holds the header.
        Dim lineItem0 As New JObject()
        Dim lineItem1 As New JObject()
        Dim lineItem2 As New JObject()
        Dim lineItem3 As New JObject()
        Dim lineItem4 As New JObject()
        Dim lineItem5 As New JObject()
        Dim lineItem6 As New JObject()
        Dim lineItem7 As New JObject()

        Dim lineItem9 As New JObject()
        Dim NeedUpDateFields As New JArray()
        Dim NeedReturnFields As New JArray()

        lineItem("NeedUpDateFields") = NeedUpDateFields
        lineItem("NeedReturnFields") = NeedReturnFields
        lineItem("IsDeleteEntry") = "true"
        lineItem("SubSystemId") = ""
        lineItem("IsVerifyBaseDataField") = "false"
        lineItem("IsEntryBatchFill") = "true"
        lineItem("ValidateFlag") = "true"
        lineItem("NumberSearch") = "true"
        lineItem("IsAutoAdjustField") = "false"
        lineItem("IsAutoSubmitAndAudit") = "true"
        lineItem("InterationFlags") = ""

        lineItem("Model") = New JObject()
        lineItem("Model")("FID") = 0
        ' The bill type number is a constant, so every header built here carries the same type.
        lineItem0("FNUMBER") = "XSDD11_SYS"
        lineItem("Model")("FBillTypeID") = lineItem0
        lineItem("Model")("FNote") = F_TENU_Assistant
        lineItem4("FNumber") = FCustNumber
        lineItem("Model")("FCustId") = lineItem4
        lineItem5("FNumber") = FSaleOrgNumber
        lineItem("Model")("FSaleOrgId") = lineItem5
        lineItem6("FNumber") = FSaleDeptNumber
        lineItem("Model")("FSaleDeptId") = lineItem6
        ' In VB string comparison Nothing equals "", so a null argument also leaves FSalerId out
        ' of the model.
        If FSalerNumber <> "" Then
            lineItem7("FNumber") = FSalerNumber
            lineItem("Model")("FSalerId") = lineItem7
        End If
        lineItem9("FNumber") = FBaseNumber
        lineItem("Model")("FBase") = lineItem9
        lineItem2("FNumber") = F_TENU_Assistant2
        lineItem("Model")("F_TENU_Assistant") = lineItem2
        lineItem3("FNumber") = F_BHR_BASE
        lineItem("Model")("F_BHR_Base") = lineItem3
        lineItem1("FNumber") = F_BHR_ASSISTANT1
        lineItem("Model")("F_TENU_Assistant1") = lineItem1
        ' These optional texts follow the same rule: an empty or null argument leaves the property
        ' out of the JSON rather than sending an empty string.
        If F_TENU_Text <> "" Then
            lineItem("Model")("F_TENU_Text") = F_TENU_Text
        End If
        If F_TENU_Text1 <> "" Then
            lineItem("Model")("F_TENU_Text1") = F_TENU_Text1
        End If
        If F_TENU_Text11 <> "" Then
            lineItem("Model")("F_TENU_Text11") = F_TENU_Text11
        End If

        If Ftext2 <> "" Then
            lineItem("Model")("FText2") = Ftext2
        End If

        If Ftext <> "" Then
            lineItem("Model")("FText") = Ftext
        End If

        If Ftext1 <> "" Then
            lineItem("Model")("FText1") = Ftext1
        End If
        ' These two fields have no emptiness test, so an empty argument is still sent as "".
        lineItem("Model")("F_BHR_Text") = F_BHR_Text
        lineItem("Model")("F_BHR_Text11") = F_BHR_Text11
        Return lineItem.ToString()

    End Function


    ''' <summary>
    ''' Creates a sales order from fixed test values. It logs in with fixed credentials and builds
    ''' the header and one line through the project's builder functions. It grafts the line array
    ''' into the header and then runs "save", "submit" and "audit", each only after the step before
    ''' reports IsSuccess. Every reply is written to Output. Nothing is returned, and exceptions
    ''' pass to the caller.
    ''' </summary>
    Public Function ACLPNly8MyI1ZEbil(Args() As Object) As Object
        Dim Data = New JObject()
        Dim dataContent As JArray = New JArray()
        dataContent.Add("YOUR_ACCT_ID")

        ' The user name differs from the one in the purchase-order workflow; the account and
        ' password strings match it.
        dataContent.Add("api_user_b")  'k3用户名   接口用户名

        dataContent.Add("YOUR_PASSWORD")  '密码   接口用户密码

        dataContent.Add(2052)
        Data("parameters") = dataContent
        System.GC.Collect()
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream
        Dim aa As Object
        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        Dim cc As CookieContainer = New System.Net.CookieContainer()
        myReq.CookieContainer = cc '创建请求
        Dim aByte As Byte() = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data))
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Dim jo As JObject = JObject.Parse(responseData)
            Dim status As Integer

            status = jo("LoginResultType")
            If status = 1 Then
                ' The array holds seventeen values, six given and eleven empty. This matches the
                ' positional layout of the header builder above, so the optional text fields come
                ' out omitted.
                Dim SaleOrderEntryItem As String = Functions.Execute("K3_XSDD_ZBJSON", {"21201231001", "126", "Q0014", "Q1192", "HT126000063", "abc-ceshi-719001", "", "", "", "", "", "", "", "", "", "", ""})
                Dim orderObject As JObject = JObject.Parse(SaleOrderEntryItem)
                '销售订单明细行
                Dim SaleOrderEntryItem3 As String = Functions.Execute("K3_XSDD_MXJSON", {"002", 1, 380.00, 13, "", "abc-ceshi-物料-719001"})
                Dim Jobject2 As JObject = JObject.Parse(SaleOrderEntryItem3)

                '赋值子表单行到JSON结构中
                orderObject("Model")("FSaleOrderEntry") = Jobject2("FSaleOrderEntry")

                ''打印 测试赋值是否ok
                Output.Show("返回主表+子表综合生成的整体json串:" & orderObject.ToString)

                ' orderObject now holds the header Model with FSaleOrderEntry taken from the line
                ' JSON, and it is wrapped under "data" with the sales-order FormId.
                Dim webapidataset As New JObject() '数据请求
                webapidataset("FormId") = "SAL_SaleOrder"
                webapidataset("data") = orderObject

                Dim resultStr As String = Functions.Execute("save", {cc, HttpFunctions.CompressJson(webapidataset)})
                Output.Show("销售订单保存成功返回:" & resultStr)
                ' Parsing the save reply uses the same Result.ResponseStatus.IsSuccess path as the
                ' other workflows, and a missing level throws here.
                Dim resultJobject As JObject = JObject.Parse(resultStr)
                Dim resultStatus As Boolean = resultJobject("Result")("ResponseStatus")("IsSuccess")
                If resultStatus Then
                    '获取单据主表的ID
                    Dim BillId As Integer = resultJobject("Result")("Id")

                    '单据提交
                    Dim v_json_input2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""SelectedPostId"": 0, ""NetworkCtrl"": """" }"
                    ' Submit and audit address the saved order by the BillId from the save reply,
                    ' sent as the string value of Ids.
                    Dim Jobject2_1 As JObject = JObject.Parse(v_json_input2)
                    Dim webapidataset2_1 As New JObject() '数据请求
                    webapidataset2_1("FormId") = "SAL_SaleOrder"
                    webapidataset2_1("data") = Jobject2_1
                    Dim resultStr2 As String = Functions.Execute("submit", {cc, HttpFunctions.CompressJson(webapidataset2_1)})
                    Output.Show("销售订单提交成功返回:" & resultStr2)
                    Dim resultJobject2 As JObject = JObject.Parse(resultStr2)
                    ' A failed submit ends the run quietly, because its reply was already shown
                    ' before this test.
                    If resultJobject2("Result")("ResponseStatus")("IsSuccess") Then
                        '单据审核
                        Dim v_json As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                        Dim Jobject3 As JObject = JObject.Parse(v_json)
                        Dim webapidataset3 As New JObject() '数据请求
                        webapidataset3("FormId") = "SAL_SaleOrder"
                        webapidataset3("data") = Jobject3
                        Dim resultStr3 As String = Functions.Execute("audit", {cc, HttpFunctions.CompressJson(webapidataset3)})
                        Output.Show("销售订单审核成功返回:" & resultStr3)
                    End If
                End If
            Else
                ' A failed login shows "err", and no order JSON is built.
                Output.Show("err")
            End If

        End With

    End Function
    ''' <summary>
    ''' Sends the unAudit service call. Args(0) is the session container and Args(1) the JSON body,
    ''' and the raw reply is returned to the caller.
    ''' </summary>
    Public Function A00OHmPnKwN8059nz(Args() As Object) As Object
        '传入参数
        '1 cookie  2 data
        Dim cc As CookieContainer = Args(0)
        Dim aByte As Byte()
        Dim aa As Object
        Dim value2 As String = Args(1)
        System.GC.Collect()
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.unAudit.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream

        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(value2)
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Return responseData
        End With
    End Function
    ''' <summary>
    ''' Creates a record of any form id Args(3), with number Args(4) and name Args(5), under
    ''' organisation Args(7), and runs it through save, submit and audit. No id is ever set, so each
    ''' call creates a record. The return values follow the material routine: "成功_" plus the id, or
    ''' an "err_" string for the step that failed.
    ''' </summary>
    Public Function AylHPs5Il6NDeEk4r(Args() As Object) As Object
        Dim value As String = Args(0)   '账套中心ID
        Dim value2 As String = Args(1)  '账户用户名
        Dim value3 As String = Args(2)  '接口用户密码
        Dim value4 As String = Args(3) '表单ID
        Dim value5 As String = Args(4) '编码
        Dim value6 As String = Args(5) '名称
        ' Args(6) must convert to Double, or the function throws before logging in.
        Dim value7 As Double = Args(6) '税率
        Dim value8 As String = Args(7) 'k3组织代码

        '登陆函数
        Dim Data = New JObject()
        Dim dataContent As JArray = New JArray()
        dataContent.Add(value)
        dataContent.Add(value2)
        dataContent.Add(value3)
        dataContent.Add(2052)
        Data("parameters") = dataContent

        Dim responseStream As Stream
        Dim responseData As String
        Dim myReq As System.Net.HttpWebRequest
        Dim aByte As Byte()
        Dim reqStream As System.IO.Stream
        Dim aa As Object

        System.GC.Collect()

        ' The login here is the same as in the other workflows, with the caller's three values
        ' followed by 2052 and a new cookie container.
        myReq = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc")
        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        Dim cc As CookieContainer = New System.Net.CookieContainer()
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data))
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            ' After a successful login, a save body is built for the caller's form id, using that
            ' single organisation number for both create and use organisation.
            Dim jo As JObject = JObject.Parse(responseData)
            '判断登陆是否成功
            Dim status As Integer

            status = jo("LoginResultType")

            '组建单据保存参数


            If status = 1 Then
                Dim input As JObject = New JObject()
                Dim input2 As JObject = New JObject()
                Dim input3 As JObject = New JObject()
                input2("Model") = input3
                ' The same form id is reused for the submit and audit bodies below, so all three
                ' calls address one form.
                input("FormId") = value4
                input("data") = input2
                input3("FUseOrgId") = New JObject()
                input3("FUseOrgId")("FNumber") = value8
                input3("FCreateOrgId") = New JObject()
                input3("FCreateOrgId")("FNumber") = value8
                '''''风管，客户物料代码需加流水号  20220102
                Output.Show(value8)
                ' The number and name go into the model exactly as given, and nothing is added to
                ' them.
                input3("FNumber") = value5

                input3("FName") = value6

                ' Only IsSuccess and Id are read from the save reply. Any other content is shown
                ' in Output only when the save fails.
                Dim resultStr As String = Functions.Execute("WEBAPI_save", {cc, HttpFunctions.CompressJson(input)})
                Dim resultJobject As JObject = JObject.Parse(resultStr)
                Dim resultStatus As Boolean = resultJobject("Result")("ResponseStatus")("IsSuccess")
                If resultStatus Then
                    Dim BillId As Integer = resultJobject("Result")("Id")
                    Output.Show(BillId)

                    '单据提交
                    Dim v_json_input2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""SelectedPostId"": 0, ""NetworkCtrl"": """" }"
                    Dim Jobject2 As JObject = JObject.Parse(v_json_input2)
                    Dim webapidataset2 As New JObject() '数据请求
                    webapidataset2("FormId") = value4
                    webapidataset2("data") = Jobject2

                    ' Submit runs only after a successful save, and the audit only after a
                    ' successful submit.
                    Dim resultStr2 As String = Functions.Execute("WEBAPI_submit", {cc, HttpFunctions.CompressJson(webapidataset2)})
                    Dim resultJobject2 As JObject = JObject.Parse(resultStr2)
                    If resultJobject2("Result")("ResponseStatus")("IsSuccess") Then
                        Output.Show("提交成功")
                        '单据审核
                        Dim v_json As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                        Dim Jobject3 As JObject = JObject.Parse(v_json)
                        Dim webapidataset3 As New JObject() '数据请求
                        webapidataset3("FormId") = value4
                        webapidataset3("data") = Jobject3
                        Dim resultStr3 As String = Functions.Execute("WEBAPI_audit", {cc, HttpFunctions.CompressJson(webapidataset3)})
                        Output.Show(resultStr3)
                        ' As in the material routine, the id follows the prefix, and the audit
                        ' reply is only shown.
                        Return "成功_" & BillId
                    Else
                        Output.Show("提交失败" & resultStr2)
                        Return "err_提交失败"
                    End If

                Else
                    Output.Show("保存失败" & resultStr)
                    Return "err_保存失败"
                End If
            Else
                Output.Show("err_登陆")
                Return "err_登陆"
            End If

        End With


    End Function
    ''' <summary>
    ''' Creates or updates a customer-style record on form Args(3) and runs it through save, submit
    ''' and audit. Args(4) to Args(9) fill the number, name, F_BHR_Text, the F_BHR_Assistant number,
    ''' the description and the organisation. Args(10) greater than 0 updates that id through FID.
    ''' Args(11) = 1 with an id first sends an unaudit. The return strings match the material
    ''' routine.
    ''' </summary>
    Public Function A6P89eZ2iwDuLADvr(Args() As Object) As Object

        Dim value As String = Args(0)
        Dim value2 As String = Args(1)
        Dim value3 As String = Args(2)
        Dim value4 As String = Args(3)
        Dim value5 As String = Args(4)   '参数传入--编码
        Dim value6 As String = Args(5)   '参数传入--客户名称
        ' Args(6) is written to F_BHR_Text exactly as passed, and this routine puts nothing in its
        ' place when it is empty.
        Dim value7 As String = Args(6)   '客户简称 如果为空 则赋值为客户名称
        Dim value8 As String = Args(7)   'k3业务员编码
        Dim value9 As String = Args(8)   '客户简称聚合
        Dim value10 As String = Args(9)  'k3组织代码
        ' Both values are read as Integer. A non-numeric argument throws before the login request
        ' is sent.
        Dim value11 As Integer = Args(10) ' 客户ID
        Dim value12 As Integer = Args(11)

        Dim AddOrUp As Integer = 0 '设置一个变量，如果是1 则保存客户
        '获取cookie
        '登陆函数
        Dim Data = New JObject()
        Dim dataContent As JArray = New JArray()
        dataContent.Add(value)
        dataContent.Add(value2)
        dataContent.Add(value3)
        dataContent.Add(2052)
        Data("parameters") = dataContent

        Dim responseStream As Stream
        Dim responseData As String
        Dim myReq As System.Net.HttpWebRequest
        Dim aByte As Byte()
        Dim reqStream As System.IO.Stream
        Dim aa As Object

        System.GC.Collect()

        myReq = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc")
        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        Dim cc As CookieContainer = New System.Net.CookieContainer()
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(HttpFunctions.CompressJson(Data))
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Dim jo As JObject = JObject.Parse(responseData)
            '判断登陆是否成功
            Dim status As Integer

            status = jo("LoginResultType")

            '组建单据保存参数


            If status = 1 Then
                Dim input As JObject = New JObject()
                Dim input2 As JObject = New JObject()
                Dim input3 As JObject = New JObject()
                input2("Model") = input3
                ' The caller's form id drives all four possible calls: unaudit, save, submit and
                ' audit.
                input("FormId") = value4
                input("data") = input2
                input3("FUseOrgId") = New JObject()
                input3("FUseOrgId")("FNumber") = value10
                input3("FCreateOrgId") = New JObject()
                input3("FCreateOrgId")("FNumber") = value10
                ' The reference is sent as {"FNumber": Args(7)}, even when that value is empty.
                input3("F_BHR_Assistant") = New JObject()
                input3("F_BHR_Assistant")("FNumber") = value8
                input3("FNumber") = value5
                input3("FName") = value6
                input3("F_BHR_Text") = value7
                input3("FDescription") = value9

                ' A positive id turns the save into an update, with IsDeleteEntry sent as "false".
                If value11 > 0 Then  '更新客户
                    input2("IsDeleteEntry") = "false"
                    input3("FID") = value11
                Else
                    ' Clearing the flag when there is no id means an unaudit request is never
                    ' built without a record id.
                    value12 = 0
                End If
                ' The unaudit body carries the existing id as the string value of Ids.
                If value12 = 1 AndAlso value11 > 0 Then ''需要反审单据
                    Dim v_json2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & value11 & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                    Dim Jobject2_1 As JObject = JObject.Parse(v_json2)
                    Dim webapidataset2_1 As New JObject() '数据请求
                    webapidataset2_1("FormId") = value4
                    webapidataset2_1("data") = Jobject2_1

                    Dim resultStr As String = Functions.Execute("WEBAPI_unaudit", {cc, HttpFunctions.CompressJson(webapidataset2_1)})
                    Dim resultJobject As JObject = JObject.Parse(resultStr)
                    If resultJobject("Result")("ResponseStatus")("IsSuccess") Then
                        AddOrUp = 1
                    Else
                        Output.Show(resultStr)
                        ' A failed unaudit returns "反审失败_" plus the id, and nothing is saved.
                        Return "反审失败_" & value11
                    End If
                Else
                    AddOrUp = 1
                End If

                If AddOrUp = 1 Then ''需要保存单据
                    ' The body is the full payload, including FID when this is an update.
                    Dim resultStr As String = Functions.Execute("WEBAPI_save", {cc, HttpFunctions.CompressJson(input)})
                    Dim resultJobject As JObject = JObject.Parse(resultStr)
                    Dim resultStatus As Boolean = resultJobject("Result")("ResponseStatus")("IsSuccess")
                    If resultStatus Then
                        ' The id from the save reply addresses both the submit and the audit.
                        Dim BillId As Integer = resultJobject("Result")("Id")
                        Output.Show(BillId)

                        '单据提交
                        Dim v_json_input2 As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""SelectedPostId"": 0, ""NetworkCtrl"": """" }"
                        Dim Jobject2 As JObject = JObject.Parse(v_json_input2)
                        Dim webapidataset2 As New JObject() '数据请求
                        webapidataset2("FormId") = value4
                        webapidataset2("data") = Jobject2

                        Dim resultStr2 As String = Functions.Execute("WEBAPI_submit", {cc, HttpFunctions.CompressJson(webapidataset2)})
                        Dim resultJobject2 As JObject = JObject.Parse(resultStr2)
                        If resultJobject2("Result")("ResponseStatus")("IsSuccess") Then
                            Output.Show("提交成功")
                            '单据审核
                            Dim v_json As String = "{ ""CreateOrgId"": 0, ""Numbers"": [], ""Ids"": """ & BillId & """, ""InterationFlags"": """", ""NetworkCtrl"": """", ""IsVerifyProcInst"": """" }"
                            Dim Jobject3 As JObject = JObject.Parse(v_json)
                            Dim webapidataset3 As New JObject() '数据请求
                            webapidataset3("FormId") = value4
                            webapidataset3("data") = Jobject3
                            Dim resultStr3 As String = Functions.Execute("WEBAPI_audit", {cc, HttpFunctions.CompressJson(webapidataset3)})
                            Output.Show(resultStr3)
                            ' Success is reported as soon as the submit succeeds, whatever the
                            ' audit reply says.
                            Return "成功_" & BillId
                        Else
                            Output.Show("提交失败" & resultStr2)
                            Return "err_提交失败"
                        End If

                    Else
                        Output.Show("保存失败" & resultStr)
                        Return "err_保存失败"
                    End If

                End If
            Else
                Output.Show("err_登陆")
                Return "err_登陆"

            End If
        End With

    End Function
    ''' <summary>
    ''' Builds a save body for a simple record whose number and name are both Args(1), with create
    ''' and use organisation Args(0). It returns the serialized text.
    ''' </summary>
    Public Function AsHsxLQE4y4UlfGC6(Args() As Object) As Object

        Dim value As String = Args(0)
        Dim value2 As String = Args(1)
        Dim Data = New JObject()
        Dim Data_content = New JObject()
        Dim Data_work = New JObject()
        Dim Work_help1 = New JArray()
        Dim Work_help2 = New JArray()
        Data("NeedUpDateFields") = Work_help1
        Data("NeedReturnFields") = Work_help2
        Data("IsDeleteEntry") = "true"
        Data("SubSystemId") = ""
        Data("IsVerifyBaseDataField") = "false"
        Data("IsEntryBatchFill") = "true"
        Data("ValidateFlag") = "true"
        Data("NumberSearch") = "true"
        Data("IsAutoAdjustField") = "false"
        Data("IsAutoSubmitAndAudit") = "true"
        Data("InterationFlags") = ""

        Data("Model") = New JObject()
        Data("Model")("FID") = 0
        ' Number and name take the same value, so Args(1) = "A01" gives "FNumber":"A01" and
        ' "FName":"A01".
        Data("Model")("FNumber") = value2
        Data("Model")("FName") = value2

        ' Both organisation fields get this one {"FNumber": Args(0)} object, so they always carry
        ' the same number.
        Data_content("FNumber") = value
        Data("Model")("FUseOrgId") = Data_content
        Data("Model")("FCreateOrgId") = Data_content

        Return Data.ToString()
    End Function


    ''' <summary>
    ''' Builds one bill line that moves quantity Args(1) of material Args(0) from source stock
    ''' Args(2) to destination stock Args(3), with note Args(4). It returns {"FBillEntry":[{...}]}
    ''' as text.
    ''' </summary>
    Public Function AoQVqp4hGordiJjwP(Args() As Object) As Object
        Dim materialCode As String = Args(0)
        ' The quantity is converted to Integer with round-half-to-even, so 2.5 becomes 2, and it
        ' cannot carry fractional amounts.
        Dim qty As Integer = Args(1)
        Dim srcStockCode As String = Args(2)
        Dim destStockCode As String = Args(3)
        Dim fNoteEntry As String = Args(4)

        Dim rowItem As New JObject()
        Dim materialId As New JObject()
        Dim srcStockId As New JObject()
        Dim destStockId As New JObject()
        Dim billEntry As New JArray
        Dim data As New JObject()

        materialId("FNumber") = materialCode
        rowItem("FMaterialId") = materialId
        rowItem("FQty") = qty
        srcStockId("FNumber") = srcStockCode
        rowItem("FSrcStockId") = srcStockId
        destStockId("FNumber") = destStockCode
        rowItem("FDestStockId") = destStockId
        rowItem("FNoteEntry") = fNoteEntry
        billEntry.Add(rowItem)
        ' The entry array always holds one line. More lines have to be merged into FBillEntry by
        ' the caller.
        data("FBillEntry") = billEntry
        Return data.ToString()
    End Function

    ''' <summary>
    ''' Sends the BatchSave service call. Args(0) is the session container and Args(1) the already
    ''' serialized body, and the raw reply is returned.
    ''' </summary>
    Public Function AqBvVBdXMLwxb7TcL(Args() As Object) As Object
        '批量保存单据
        Dim cc As CookieContainer = Args(0)
        Dim aByte As Byte()
        Dim aa As Object
        Dim value2 As String = Args(1)
        System.GC.Collect()
        ' Only the service name differs from the other senders, and errors from GetResponse still
        ' pass to the caller.
        Dim myReq As System.Net.HttpWebRequest = System.Net.WebRequest.Create(K3CloudUrl & "Kingdee.BOS.WebApi.ServicesStub.DynamicFormService.BatchSave.common.kdsvc")
        Dim responseStream As Stream
        Dim responseData As String
        Dim reqStream As System.IO.Stream

        myReq.Method = "POST"
        myReq.ContentType = "application/json;charset=UTF-8"
        myReq.KeepAlive = True
        myReq.CookieContainer = cc '创建请求
        aByte = New System.Text.UTF8Encoding().GetBytes(value2)
        myReq.ContentLength = aByte.LongLength
        myReq.MaximumAutomaticRedirections = 50
        myReq.AllowAutoRedirect = True
        reqStream = myReq.GetRequestStream()
        '3、发送请求:请求发送数据使用请求的 GetRequestStream 方法创建一个 Stream 来写入数据
        reqStream.Write(aByte, 0, aByte.Length)
        reqStream.Close()
        '写入数据到请求流
        aa = myReq.GetResponse()
        responseStream = aa.GetResponseStream()
        '4、接收响应:HttpWebResponse 对象GetResponse且获取流
        With New StreamReader(responseStream)
            responseData = .ReadToEnd()
            aa.Close()
            responseStream.Close()
            .Close()
            myReq.Abort()
            Return responseData
        End With
    End Function

End Module
