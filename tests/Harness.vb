' Test helper: starts the K3 Cloud stand-in with the tests' data (k3data.json), opens a copy of the
' project with the tests' rows, and runs test code on the one UI thread, closing message boxes.
Imports System.Net
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Harness
    ''' <summary>
    ''' Root is the parent of the folder holding the test assembly; tests/k3data.json,
    ''' out/K3Cloud.exe and the project folder are all found under it.
    ''' </summary>
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Harness).Assembly.Location), ".."))
    ''' <summary>
    ''' Filled by CloseMessageBoxes on the UI thread; tests clear it just before the steps whose
    ''' message boxes they compare.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public Url As String
    Public Window As MainWindow
    ''' <summary>
    ''' Lazy runs Start once, on the first Ui call, so every test shares one server process, one
    ''' project and one UI thread.
    ''' </summary>
    Private ReadOnly Started As New Lazy(Of Control)(AddressOf Start)

    ''' <summary>Runs action on the UI thread.</summary>
    Public Sub Ui(action As Action)
        Dim host = Started.Value
        Dim failure As Exception = Nothing
        ' Invoke blocks until the delegate has run on the UI thread; the exception is caught there
        ' so it can be thrown again on the test's thread.
        host.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        ' ExceptionDispatchInfo keeps the original stack trace, so a failed assertion is reported
        ' where it was raised inside the action.
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Runs action on the UI thread and returns what it wrote to Output.</summary>
    Public Function Written(action As Action) As String
        Dim output As New StringWriter()
        Dim consoleOut = Console.Out
        ' Console.SetOut is process-wide, so the capture is only sound because test
        ' parallelization is disabled; Finally restores the console even when the action fails.
        Console.SetOut(output)
        Try
            Ui(action)
        Finally
            Console.SetOut(consoleOut)
        End Try
        Return output.ToString()
    End Function

    ''' <summary>Raises a control's protected event method, as the user's action would.</summary>
    Public Sub RaiseOn(control As Object, method As String, e As EventArgs)
        ' GetMethod returns Nothing for an unknown name, so a misspelled method ends in a
        ' NullReferenceException on Invoke.
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {e})
    End Sub

    Public Function Ctl(form As String, name As String) As Object
        Return Forms(form).Controls(name)
    End Function

    ''' <summary>The values of one column of a table's shown rows.</summary>
    Public Function Column(table As String, name As String) As List(Of String)
        Dim t = Tables(table)
        ' Counting the grid's rows rather than the table's reads only the rows the grid shows, in
        ' their shown order.
        Return Enumerable.Range(0, t.Grid.Rows.Count).Select(Function(i) CStr(t.Rows(i)(name))).ToList()
    End Function

    ''' <summary>Logs in to the stand-in as the code does and gives the session's cookies.</summary>
    Public Function Login() As CookieContainer
        Dim cookies As New CookieContainer()
        ' The same login endpoint the program uses; the session cookies set by the response are
        ' stored in the container given to the request.
        Dim request = DirectCast(WebRequest.Create(Url & "Kingdee.BOS.WebApi.ServicesStub.AuthService.ValidateUser.common.kdsvc"), HttpWebRequest)
        request.Method = "POST"
        request.CookieContainer = cookies
        Dim body = Text.Encoding.UTF8.GetBytes("{""parameters"":[""YOUR_ACCT_ID"",""api_user_a"",""YOUR_PASSWORD"",2052]}")
        request.GetRequestStream().Write(body, 0, body.Length)
        ' The response body is not needed; closing it releases the connection once the cookies are
        ' recorded.
        request.GetResponse().Close()
        Return cookies
    End Function

    Private Function Start() As Control
        ' Listening on port 0 makes the system pick a free port, which is released straight away
        ' so the server process can bind it.
        Dim listener As New Net.Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "k3test-" & port)).FullName
        ' {YEAR} becomes the current year so the data fall inside the 本年度 period and match the
        ' Date.Today.Year assertions.
        File.WriteAllText(Path.Combine(folder, "k3data.json"), File.ReadAllText(Path.Combine(Root, "tests", "k3data.json")).Replace("{YEAR}", CStr(Date.Today.Year)))
        Dim server = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(Root, "out", "K3Cloud.exe")}"" {port} ""{Path.Combine(folder, "k3data.json")}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the server writes its first line, used as the sign that it is listening
        ' before any request is sent.
        server.StandardOutput.ReadLine()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() server.Kill()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() server.Kill()
        Url = $"http://127.0.0.1:{port}/k3cloud/"
        ' Published as K3CLOUD_URL for this process before the project is opened on the UI thread.
        Environment.SetEnvironmentVariable("K3CLOUD_URL", Url)

        ' The project and its data are copied into the temporary folder, so the rows added below
        ' never change the files under Root.
        File.Copy(Path.Combine(Root, "project", "Project.xml"), Path.Combine(folder, "Project.xml"), True)
        Dim data As New System.Data.DataSet()
        data.ReadXml(Path.Combine(Root, "project", "Data.xml"), System.Data.XmlReadMode.ReadSchema)
        data.Tables("K3CloudZT").Rows.Add("测试帐套", "YOUR_ACCT_ID", "api_user_a", "YOUR_PASSWORD")
        data.Tables("金蝶云产品线对照表").Rows.Add("H3C", "1.01")
        data.Tables("金蝶云单据查询主表").Rows.Add(1, "采购订单", "PUR_PurchaseOrder", "YOUR_ACCT_ID")
        Dim fields = data.Tables("金蝶云关联表字段说明")
        ' Queries 2 and 3 carry 甲 in the last column of one field row;
        ' RuleTests.CombinedQueryNarrowsAFieldByItsNote expects that to narrow their results.
        fields.Rows.Add(1, "FBillNo", "单据编号", "", "C", True, True, "")
        fields.Rows.Add(1, "FDate", "日期", "", "D", True, True, "")
        fields.Rows.Add(1, "FSupplierId", "供应商", "FName", "C", True, True, "")
        fields.Rows.Add(1, "FMaterialId", "物料编码", "FNumber", "C", True, False, "")
        fields.Rows.Add(1, "FQty", "数量", "", "I", True, False, "")
        fields.Rows.Add(1, "FNote", "备注", "", "C", False, True, "")
        data.Tables("金蝶云单据查询主表").Rows.Add(2, "供应商甲的订单", "PUR_PurchaseOrder", "YOUR_ACCT_ID")
        fields.Rows.Add(2, "FBillNo", "单据编号", "", "C", True, True, "")
        fields.Rows.Add(2, "FSupplierId", "供应商", "FName", "C", True, True, "甲")
        data.Tables("金蝶云单据查询主表").Rows.Add(3, "供应商银行账号", "BD_Customer", "YOUR_ACCT_ID")
        fields.Rows.Add(3, "FNumber", "客户代码", "", "C", True, True, "")
        fields.Rows.Add(3, "FName", "客户名称", "", "C", True, True, "甲")
        ' WriteSchema keeps the column types, so the copy reads back as the original did.
        data.WriteXml(Path.Combine(folder, "Data.xml"), System.Data.XmlWriteMode.WriteSchema)

        Dim host As Control = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim thread As New Thread(
            Sub()
                host = New Control()
                ' CreateControl creates the window handle that Invoke needs to marshal calls onto
                ' this thread.
                host.CreateControl()
                Project.Open(Path.Combine(folder, "Project.xml"))
                Window = New MainWindow()
                Window.Show()
                ' This timer ticks on the UI thread every 100 ms; a modal message box runs its own
                ' message loop on the same thread, so the timer still fires and closes it.
                Dim closer As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                AddHandler closer.Tick, AddressOf CloseMessageBoxes
                ' Set before Application.Run; calls invoked before the loop starts wait in the
                ' queue and run once it does.
                ready.Set()
                Application.Run()
            End Sub)
        ' Windows Forms needs an STA thread; as a background thread it cannot keep the test
        ' process alive.
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
        ready.WaitOne()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() host.Invoke(Sub() Application.ExitThread())
        Return host
    End Function

    ''' <summary>Records the text of each open message box and closes it.</summary>
    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        ' ToList copies the matching forms first, because closing one changes
        ' Application.OpenForms during the loop.
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
            ' The message text is taken as the first non-empty private string field that differs
            ' from the caption; Nothing is recorded when none is found.
            Messages.Add(box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(box))).FirstOrDefault(Function(s) s <> "" AndAlso s <> box.Text))
            box.Close()
        Next
    End Sub
End Module
