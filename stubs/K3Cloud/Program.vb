' Stand-in of the K3 Cloud WebAPI server for tests and local runs (not the real server)
Option Strict On
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Program
    Const OIC As StringComparison = StringComparison.OrdinalIgnoreCase
    Const AuthPath As String = "/k3cloud/Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc"
    Const FormPath As String = "/k3cloud/Kingdee.BOS.WebApi.ServicesStub.DynamicFormService."
    Const Suffix As String = ".common.kdsvc"

    Dim Accounts As JArray, Bills As JObject
    ReadOnly Sessions As New HashSet(Of String)

    Sub Main(args As String())
        Dim root = CType(Parse(File.ReadAllText(args(1), Encoding.UTF8)), JObject)
        Accounts = If(TryCast(root("Accounts"), JArray), New JArray())
        Bills = If(TryCast(root("Bills"), JObject), New JObject())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("K3Cloud stand-in listening on http://127.0.0.1:" & args(0) & "/k3cloud/")
        Console.Out.Flush()
        Do
            Dim ctx = listener.GetContext()
            Try
                Dim result As JToken
                Try
                    result = Handle(ctx)
                Catch ex As Exception
                    result = Failure(ex.Message)
                End Try
                Dim bytes = New UTF8Encoding(False).GetBytes(result.ToString(Formatting.None))
                ctx.Response.ContentType = "application/json; charset=utf-8"
                ctx.Response.ContentLength64 = bytes.Length
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        Loop
    End Sub

    Function Handle(ctx As HttpListenerContext) As JToken
        Dim path = ctx.Request.Url.AbsolutePath
        Dim body As JObject
        Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            body = TryCast(Parse(r.ReadToEnd()), JObject)
        End Using
        If body Is Nothing Then Return Failure("请求内容不是 JSON 对象")
        ' Only the first three parameters are read (account id, user name and password), while the
        ' real ValidateUser also takes a language id as its fourth, which this stub ignores.
        If path.EndsWith(AuthPath, OIC) Then Return Login(ctx, CType(Prop(body, "parameters"), JArray))
        Dim i = path.IndexOf(FormPath, OIC)
        If i < 0 OrElse Not path.EndsWith(Suffix, OIC) Then Return Failure("未知的服务: " & path)
        Dim op = path.Substring(i + FormPath.Length, path.Length - i - FormPath.Length - Suffix.Length).ToLowerInvariant()
        Dim cookie = ctx.Request.Cookies("kdservice-sessionid")
        If cookie Is Nothing OrElse Not Sessions.Contains(cookie.Value) Then Return Failure("会话信息已丢失，请重新登录")
        Dim data = TryCast(Prop(body, "data"), JObject)
        If data Is Nothing Then Return Failure("缺少 data")
        Dim form = Txt(If(Prop(body, "FormId"), Prop(data, "FormId")))
        Select Case op
            ' When a query fails, Handle answers with the same Result object that the other
            ' operations use, while the real server wraps its query errors in nested arrays around
            ' that object.
            Case "executebillquery" : Return Query(form, data)
            Case "save" : Return Answer(New List(Of JObject) From {Save(form, TryCast(Prop(data, "Model"), JObject))})
            Case "batchsave" : Return BatchSave(form, data)
            Case "submit" : Return SetStatus(form, data, "AD", "B")
            Case "audit" : Return SetStatus(form, data, "B", "C")
            Case "unaudit" : Return SetStatus(form, data, "C", "D")
            Case "push" : Return Push(form, data)
        End Select
        Return Failure("未知的操作: " & op)
    End Function

    Function Login(ctx As HttpListenerContext, p As JArray) As JToken
        For Each a In Accounts.OfType(Of JObject)()
            If Txt(a("AcctId")) = Txt(p(0)) AndAlso Txt(a("UserName")) = Txt(p(1)) AndAlso Txt(a("Password")) = Txt(p(2)) Then
                Dim sid = Guid.NewGuid().ToString()
                Sessions.Add(sid)
                ctx.Response.AppendHeader("Set-Cookie", "kdservice-sessionid=" & sid & "; path=/")
                Return New JObject(New JProperty("LoginResultType", 1), New JProperty("Message", "登录成功"))
            End If
        Next
        Return New JObject(New JProperty("LoginResultType", 0), New JProperty("Message", "用户名或密码错误"))
    End Function

    Function Answer(entities As List(Of JObject), Optional errors As List(Of String) = Nothing) As JObject
        errors = If(errors, New List(Of String))
        ' Each error carries only FieldName and Message, and each success entity only Id and
        ' Number, while the real ResponseStatus also has fields such as ErrorCode and a DIndex on
        ' each entry; callers reading those get nothing from this stub.
        Dim status As New JObject(New JProperty("IsSuccess", errors.Count = 0),
            New JProperty("Errors", New JArray(errors.Select(Function(m) New JObject(New JProperty("FieldName", ""), New JProperty("Message", m))))),
            New JProperty("SuccessEntitys", New JArray(entities)))
        Dim result As New JObject(New JProperty("ResponseStatus", status))
        If errors.Count = 0 AndAlso entities.Count > 0 Then
            result("Id") = entities(0)("Id")
            result("Number") = entities(0)("Number")
        End If
        Return New JObject(New JProperty("Result", result))
    End Function

    Function Failure(message As String) As JObject
        Return Answer(New List(Of JObject), New List(Of String) From {message})
    End Function

    Function FormBills(form As String) As JArray
        Dim list = TryCast(Prop(Bills, form), JArray)
        If list Is Nothing Then list = New JArray() : Bills(form) = list
        Return list
    End Function

    Function IdKeyOf(o As JObject) As String
        For Each p In o.Properties()
            If (p.Name.Equals("FID", OIC) OrElse p.Name.EndsWith("ID", OIC)) AndAlso p.Value.Type = JTokenType.Integer Then Return p.Name
        Next
        Return Nothing
    End Function

    Function IdKey(form As String, model As JObject) As String
        Dim first = FormBills(form).OfType(Of JObject)().FirstOrDefault()
        Dim key = If(first Is Nothing, Nothing, IdKeyOf(first))
        Return If(If(key, IdKeyOf(model)), "FID")
    End Function

    Function IdOf(o As JObject, key As String) As Long
        Dim t = Prop(o, key)
        Return If(t IsNot Nothing AndAlso t.Type = JTokenType.Integer, t.ToObject(Of Long)(), 0L)
    End Function

    Function BillNo(o As JObject) As String
        Dim n = Txt(Prop(o, "FBillNo"))
        Return If(n <> "", n, Txt(Prop(o, "FNumber")))
    End Function

    Function Entity(bill As JObject, key As String) As JObject
        Return New JObject(New JProperty("Id", IdOf(bill, key)), New JProperty("Number", BillNo(bill)))
    End Function

    Sub SetProp(o As JObject, name As String, value As JToken)
        Dim p = o.Property(name, OIC)
        If p Is Nothing Then o.Add(name, value) Else p.Value = value
    End Sub

    Function Save(form As String, model As JObject) As JObject
        If model Is Nothing Then Throw New Exception("缺少 Model")
        model = CType(model.DeepClone(), JObject)
        Dim key = IdKey(form, model)
        Dim id = IdOf(model, key)
        If id <= 0 Then Return Create(form, model)
        Dim bill = FormBills(form).OfType(Of JObject)().FirstOrDefault(Function(b) IdOf(b, key) = id)
        If bill Is Nothing Then Throw New Exception("单据不存在: " & key & "=" & id)
        ' An existing bill is overwritten whatever its FDocumentStatus, even when it is audited,
        ' where the real server refuses to change an audited bill; options such as
        ' NeedUpDateFields are ignored, and every sent field is merged in.
        For Each p In model.Properties()
            If Not p.Name.Equals("FDocumentStatus", OIC) Then SetProp(bill, p.Name, p.Value)
        Next
        Return Entity(bill, key)
    End Function

    Function Create(form As String, model As JObject) As JObject
        Dim list = FormBills(form).OfType(Of JObject)().ToList()
        Dim key = IdKey(form, model)
        Dim number = BillNo(model)
        If number <> "" AndAlso list.Any(Function(b) BillNo(b) = number) Then Throw New Exception("编码重复: " & number & " 已存在")
        Dim id = Math.Max(100000L, list.Select(Function(b) IdOf(b, key)).DefaultIfEmpty(0L).Max()) + 1
        SetProp(model, key, id)
        SetProp(model, "FDocumentStatus", "A")
        If number = "" Then SetProp(model, "FBillNo", form & id)
        FormBills(form).Add(model)
        Return Entity(model, key)
    End Function

    Function BatchSave(form As String, data As JObject) As JObject
        Dim models = TryCast(Prop(data, "Model"), JArray)
        If models Is Nothing Then Return Failure("Model 应为数组")
        Dim made As New List(Of JObject), errors As New List(Of String)
        For Each m In models
            Try
                made.Add(Save(form, TryCast(m, JObject)))
            Catch ex As Exception
                errors.Add(ex.Message)
            End Try
        Next
        Return Answer(made, errors)
    End Function

    Function Items(t As JToken) As IEnumerable(Of String)
        Dim parts = If(TypeOf t Is JArray, t.Select(Function(x) Txt(x)), Txt(t).Split(","c).AsEnumerable())
        Return parts.Select(Function(s) s.Trim()).Where(Function(s) s <> "")
    End Function

    ' Bills named by data.Ids and data.Numbers; any unknown one fails the call.
    Function Pick(form As String, data As JObject) As List(Of JObject)
        Dim list = FormBills(form).OfType(Of JObject)().ToList()
        Dim key = IdKey(form, New JObject())
        Dim found As New List(Of JObject)
        For Each s In Items(Prop(data, "Ids"))
            found.Add(list.FirstOrDefault(Function(b) IdOf(b, key).ToString() = s))
            If found.Last() Is Nothing Then Throw New Exception("单据不存在: Id " & s)
        Next
        For Each s In Items(Prop(data, "Numbers"))
            found.Add(list.FirstOrDefault(Function(b) BillNo(b) = s))
            If found.Last() Is Nothing Then Throw New Exception("单据不存在: 编号 " & s)
        Next
        If found.Count = 0 Then Throw New Exception("没有指定单据")
        Return found
    End Function

    Function SetStatus(form As String, data As JObject, from As String, target As String) As JObject
        Dim found = Pick(form, data)
        For Each b In found
            Dim st = Txt(Prop(b, "FDocumentStatus"))
            If st.Length <> 1 OrElse Not from.Contains(st) Then Throw New Exception("单据 " & BillNo(b) & " 的状态为 " & st & "，不能执行此操作")
        Next
        found.ForEach(Sub(b) SetProp(b, "FDocumentStatus", target))
        Return Answer(found.Select(Function(b) Entity(b, IdKey(form, b))).ToList())
    End Function

    Function Push(form As String, data As JObject) As JObject
        Dim target = Txt(Prop(data, "TargetFormId"))
        If target = "" Then Return Failure("缺少 TargetFormId")
        Dim key = IdKey(form, New JObject())
        Dim made As New List(Of JObject)
        ' RuleId and the other push options are ignored, and each target bill is a plain copy of
        ' the source fields minus the id, numbers and status, with no conversion rule applied.
        For Each b In Pick(form, data)
            Dim copy = CType(b.DeepClone(), JObject)
            For Each name In {key, "FBillNo", "FNumber", "FDocumentStatus"}
                copy.Property(name, OIC)?.Remove()
            Next
            made.Add(Create(target, copy))
        Next
        Return Answer(made)
    End Function

    Function Query(form As String, data As JObject) As JToken
        ' TopRowCount, StartRow, Limit and OrderString are ignored, so every matching row comes
        ' back in stored order, unlike the real ExecuteBillQuery, which pages and sorts by them.
        Dim keys = Txt(Prop(data, "FieldKeys")).Split(","c).Select(Function(k) k.Trim()).Where(Function(k) k <> "").ToList()
        Dim filter = Tokenize(Txt(Prop(data, "FilterString")))
        Dim names = keys.Concat(filter.Where(AddressOf IsWordTok))
        Dim rows As New List(Of JToken)
        For Each bill In FormBills(form).OfType(Of JObject)()
            Dim entry = FindEntry(bill, names)
            Dim lines = If(entry Is Nothing, {CType(Nothing, JObject)}, entry.OfType(Of JObject)())
            For Each line In lines
                If filter.Count = 0 OrElse New Filter With {.Toks = filter, .Bill = bill, .Line = line}.Eval() Then
                    rows.Add(New JArray(keys.Select(Function(k) If(Lookup(bill, line, k), JValue.CreateNull()))))
                End If
            Next
        Next
        Return New JArray(rows)
    End Function

    ' The first entry array whose lines hold a field named (first part) but missing on the header.
    Function FindEntry(bill As JObject, names As IEnumerable(Of String)) As JArray
        For Each n In names
            Dim first = n.Split("."c)(0)
            If Prop(bill, first) IsNot Nothing Then Continue For
            For Each p In bill.Properties()
                Dim arr = TryCast(p.Value, JArray)
                If arr IsNot Nothing AndAlso arr.OfType(Of JObject)().Any(Function(l) Prop(l, first) IsNot Nothing) Then Return arr
            Next
        Next
        Return Nothing
    End Function

    Function Lookup(bill As JObject, line As JObject, key As String) As JToken
        Dim parts = key.Split("."c)
        Dim t = If(Prop(bill, parts(0)), Prop(line, parts(0)))
        For i = 1 To parts.Length - 1
            t = Prop(t, parts(i))
        Next
        ' A base-data reference read without a sub-field gives its Id, as the server answers.
        Return If(TypeOf t Is JObject, Prop(t, "Id"), t)
    End Function

    ' Tokens: 'string literal', number, word (field key or keyword), operator or parenthesis.
    Function Tokenize(s As String) As List(Of String)
        ' Only comparisons, LIKE, AND, OR, NOT and parentheses are understood, while the real
        ' server takes a SQL condition; forms like IN (fails on the comma), IS NULL or BETWEEN
        ' (fail as unknown operators) and SQL functions raise an error here.
        Dim rx As New Regex("\G\s*('(?:[^']|'')*'|-?\d+(?:\.\d+)?|[^\W\d][\w.]*|<>|!=|>=|<=|[=<>()])")
        Dim list As New List(Of String), pos = 0
        Dim m = rx.Match(s, pos)
        While m.Success
            list.Add(m.Groups(1).Value)
            pos = m.Index + m.Length
            m = rx.Match(s, pos)
        End While
        If s.Substring(pos).Trim() <> "" Then Throw New Exception("无法解析的过滤条件: " & s.Substring(pos))
        Return list
    End Function

    Function IsWordTok(t As String) As Boolean
        Return Char.IsLetter(t(0)) OrElse t(0) = "_"c
    End Function

    Class Filter
        Public Toks As List(Of String), Bill As JObject, Line As JObject
        Dim Pos As Integer

        Function Eval() As Boolean
            Dim r = Expr(0)
            If Pos < Toks.Count Then Throw New Exception("过滤条件语法错误: " & Toks(Pos))
            Return r
        End Function

        Function IsWord(w As String) As Boolean
            Return Pos < Toks.Count AndAlso Toks(Pos).Equals(w, OIC)
        End Function

        Function Take() As String
            If Pos >= Toks.Count Then Throw New Exception("过滤条件不完整")
            Pos += 1
            Return Toks(Pos - 1)
        End Function

        ' Level 0 joins terms with OR, level 1 with AND, level 2 is NOT, a parenthesis or a comparison.
        Function Expr(level As Integer) As Boolean
            If level = 2 Then Return NotExpr()
            Dim r = Expr(level + 1)
            While IsWord({"OR", "AND"}(level))
                Pos += 1
                Dim b = Expr(level + 1)
                r = If(level = 0, r Or b, r And b)
            End While
            Return r
        End Function

        Function NotExpr() As Boolean
            If IsWord("NOT") Then Pos += 1 : Return Not NotExpr()
            If IsWord("(") Then
                Pos += 1
                Dim r = Expr(0)
                If Not IsWord(")") Then Throw New Exception("过滤条件缺少 )")
                Pos += 1
                Return r
            End If
            Dim a = Operand()
            Dim op = Take().ToUpperInvariant()
            If op = "NOT" AndAlso IsWord("LIKE") Then Pos += 1 : op = "NOT LIKE"
            If Not {"=", "<>", "!=", ">", "<", ">=", "<=", "LIKE", "NOT LIKE"}.Contains(op) Then Throw New Exception("过滤条件语法错误: " & op)
            Return Compare(a, op, Operand())
        End Function

        Function Operand() As JToken
            Dim t = Take()
            If t(0) = "'"c Then Return New JValue(t.Substring(1, t.Length - 2).Replace("''", "'"))
            If IsWordTok(t) Then Return Lookup(Bill, Line, t)
            If Char.IsDigit(t(t.Length - 1)) Then Return New JValue(Double.Parse(t, CultureInfo.InvariantCulture))
            Throw New Exception("过滤条件语法错误: " & t)
        End Function
    End Class

    Function Compare(a As JToken, op As String, b As JToken) As Boolean
        If IsNull(a) OrElse IsNull(b) Then Return False
        Dim x = Txt(a), y = Txt(b)
        If op.EndsWith("LIKE") Then
            Dim pattern = "^" & Regex.Escape(y).Replace("%", ".*").Replace("_", ".") & "$"
            Return Regex.IsMatch(x, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline) <> (op = "NOT LIKE")
        End If
        Dim c As Integer, nx, ny As Double, dx, dy As DateTime
        Dim numeric = {a, b}.Any(Function(t) t.Type = JTokenType.Integer OrElse t.Type = JTokenType.Float)
        If numeric AndAlso Double.TryParse(x, NumberStyles.Float, CultureInfo.InvariantCulture, nx) AndAlso Double.TryParse(y, NumberStyles.Float, CultureInfo.InvariantCulture, ny) Then
            c = nx.CompareTo(ny)
        ElseIf TryDate(x, dx) AndAlso TryDate(y, dy) Then
            c = dx.CompareTo(dy)
        Else
            c = String.Compare(x, y, OIC)
        End If
        Select Case op
            Case "=" : Return c = 0
            Case "<>", "!=" : Return c <> 0
            Case ">" : Return c > 0
            Case "<" : Return c < 0
            Case ">=" : Return c >= 0
        End Select
        Return c <= 0
    End Function

    Function Parse(s As String) As JToken
        Return JToken.ReadFrom(New JsonTextReader(New StringReader(s)) With {.DateParseHandling = DateParseHandling.None, .FloatParseHandling = FloatParseHandling.Decimal})
    End Function

    Function Prop(o As JToken, name As String) As JToken
        Dim j = TryCast(o, JObject)
        Return If(j Is Nothing, Nothing, j.GetValue(name, OIC))
    End Function

    Function IsNull(t As JToken) As Boolean
        Return t Is Nothing OrElse t.Type = JTokenType.Null
    End Function

    Function TryDate(s As String, ByRef d As DateTime) As Boolean
        Return DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, d) OrElse DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d)
    End Function

    Function Txt(t As JToken) As String
        If IsNull(t) Then Return ""
        Dim v = TryCast(t, JValue)
        Return If(v Is Nothing, t.ToString(Formatting.None), Convert.ToString(v.Value, CultureInfo.InvariantCulture))
    End Function
End Module
