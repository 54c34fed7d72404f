Imports System.Globalization

''' <summary>
''' Drives the discharge requisition page over HTTP against the running site and its database. Each
''' test seeds rows under a hospital code of its own with AddRequest or Execute, signs in with
''' SignIn, fetches the page with GetPage, and reads the HTML with StepOf, Total and regular
''' expressions. Together the tests cover the sign-in redirect, the one-day list with its step
''' times, delays and totals, the vdate day, the async reload, the entry right from user_menu, and
''' the logged and shown load failure.
''' </summary>
Public Class DischargeRequisitionTests

    ''' <summary>
    ''' Matches the page's data-date text on a 12-hour clock, so today plus 30 minutes reads as
    ''' "dd/MM/yyyy 12:30 AM".
    ''' </summary>
    Private Shared Function Stamp(d As Date) As String
        Return d.ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The vdate query text, which the page reads in this day-first form.
    ''' </summary>
    Private Shared Function DayOf(d As Date) As String
        Return d.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub SignInGateSendsToSignInAndBack()
        ' The default handler follows redirects and keeps cookies, so RequestUri is the final
        ' sign-in address and the session cookie carries over to the next post.
        Dim client As New HttpClient() With {.BaseAddress = New Uri(BaseUrl)}
        Dim gate As HttpResponseMessage = client.GetAsync(PagePath).Result
        Dim signInUrl As Uri = gate.RequestMessage.RequestUri
        Assert.Equal("/Login.aspx", signInUrl.AbsolutePath)
        Dim form As New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"hocode", NewHospital()}, {"usercode", "U1"}, {"username", "Nurse"}})
        ' Posting to signInUrl keeps its ReturnUrl query, which sends the client back to PagePath.
        Dim back As HttpResponseMessage = client.PostAsync(signInUrl, form).Result
        Assert.Equal(PagePath, back.RequestMessage.RequestUri.AbsolutePath)
        Assert.Contains("tblDischargeRqstn", back.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub TodaysListShowsStepsDelaysAndTotals()
        Dim h As String = NewHospital()
        Dim today As Date = Date.Today
        ' Expected delays are minutes since the previous completed step: 45−30=15 for MRR, 50−45=5
        ' for DBG, 55−50=5 for RG.
        AddRequest(h, "B", today.AddMinutes(30), "MedicineReturnRequest", today.AddMinutes(45), "BillGenerated", today.AddMinutes(50),
                   "DisBillNo", "BN9", "DisBillMode", "R", "DisBillSerial", "7", "BillReceipt", today.AddMinutes(55))
        AddRequest(h, "A", today.AddMinutes(10))
        AddRequest(h, "OLD", today.AddDays(-1).AddHours(9))
        AddRequest(NewHospital(), "OTHER", today.AddMinutes(5))
        Dim html As String = GetPage(SignIn(h, "U1"))

        ' Removing line feeds lets . cross lines; A at +10 must come first with serial 1, ahead of
        ' B at +30 with serial 2.
        Assert.Matches("data-ptno='A'.*?<td style=''>1</td>.*data-ptno='B'.*?<td style=''>2</td>", html.Replace(vbLf, ""))
        Assert.DoesNotContain("data-ptno='OLD'", html)
        Assert.DoesNotContain("data-ptno='OTHER'", html)
        Assert.Contains("Completed' data-date='" & Stamp(today.AddMinutes(30)) & "'", StepOf(html, "B", "DR"))
        Assert.Contains("Completed' data-date='" & Stamp(today.AddMinutes(45)) & "' data-delay='15'", StepOf(html, "B", "MRR"))
        ' A pending step on today's list shows a running delay but no Completed status.
        Assert.DoesNotContain("Completed", StepOf(html, "B", "MR"))
        Assert.Contains("data-delay=", StepOf(html, "B", "MR"))
        Assert.Contains("data-billno='BN9' data-billmode='R' data-billslno='7' data-delay='5'", StepOf(html, "B", "DBG"))
        Assert.Contains("data-delay='5'  title='Receipt not required'", StepOf(html, "B", "RG"))
        Assert.Contains("data-delay=", StepOf(html, "A", "MRR"))

        ' Each total counts the rows that have that step done: both rows are requests, and only B
        ' has a return request, a bill and a receipt.
        Dim totals As New Dictionary(Of String, Integer) From {
            {"Discharge Requests", 2}, {"Medicine Return Requests", 1}, {"Medicine Return", 0}, {"Advice on Discharge", 0},
            {"Advice on Discharge Billed", 0}, {"Discharge Summary", 0}, {"Billing Initiated", 0}, {"Bill Generated", 1},
            {"Receipt Generated", 1}, {"Cleaning Request", 0}, {"Room Cleaned", 0}}
        For Each t In totals
            Assert.Equal(t.Value, Total(html, t.Key))
        Next

        ' A hospital with no rows for the day gets the empty message.
        Assert.Contains("No discharge request found!", GetPage(SignIn(NewHospital(), "U1")))
    End Sub

    <Fact>
    Public Sub AnotherDayByVdateHasNoPendingDelays()
        Dim h As String = NewHospital()
        Dim day As Date = Date.Today.AddDays(-3).AddHours(9)
        AddRequest(h, "D", day, "MedicineReturnRequest", day.AddMinutes(20))
        AddRequest(h, "N", Date.Today.AddMinutes(1))
        Dim client As HttpClient = SignIn(h, "U1")

        Dim html As String = GetPage(client, "?vdate=" & DayOf(day))
        Assert.DoesNotContain("data-ptno='N'", html)
        ' On a past day the completed step keeps its 20-minute delay, while the pending step gets
        ' no delay at all.
        Assert.Contains("data-delay='20'", StepOf(html, "D", "MRR"))
        Assert.DoesNotContain("data-delay", StepOf(html, "D", "MR"))

        ' 31 February does not parse, and the page must not fall back to today's rows.
        html = GetPage(client, "?vdate=31/02/2026")
        Assert.Contains("No discharge request found!", html)
        Assert.DoesNotContain("data-ptno='N'", html)
    End Sub

    <Fact>
    Public Sub ReloadPostBackRebuildsTheHeldDay()
        Dim h As String = NewHospital()
        Dim day As Date = Date.Today.AddDays(-2).AddHours(8)
        AddRequest(h, "R1", day)
        Dim client As HttpClient = SignIn(h, "U1")
        Dim html As String = GetPage(client, "?vdate=" & DayOf(day))
        ' The refresh button clicks the load button, whose async postback the test makes below.
        Assert.Contains("$('#btnRefresh').click(function () { $('#ctl00_ContentPlaceHolder1_btnLoadRequest').click(); });", html)
        AddRequest(h, "R2", day.AddHours(1))
        AddRequest(h, "TODAY", Date.Today.AddMinutes(1))

        ' The form as the browser posts it, through UpdatePanel1, for the Load Requests button.
        Dim fields As New Dictionary(Of String, String)
        ' Copies every hidden field, view state included, so the server accepts the postback.
        For Each input As Match In Regex.Matches(html, "<input[^>]*type=""hidden""[^>]*>")
            fields(Regex.Match(input.Value, "name=""([^""]*)""").Groups(1).Value) = Regex.Match(input.Value, "value=""([^""]*)""").Groups(1).Value
        Next
        ' ScriptManager's value names the panel and then the control that caused the postback,
        ' joined by a pipe.
        fields("ctl00$ScriptManager1") = "ctl00$ContentPlaceHolder1$UpdatePanel1|ctl00$ContentPlaceHolder1$btnLoadRequest"
        fields("ctl00$ContentPlaceHolder1$btnLoadRequest") = "Load Requests"
        fields("__ASYNCPOST") = "true"
        Dim request As New HttpRequestMessage(HttpMethod.Post, PagePath & "?vdate=" & DayOf(day)) With {.Content = New FormUrlEncodedContent(fields)}
        ' This header together with __ASYNCPOST asks for a partial delta response instead of a
        ' full page.
        request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Dim delta As String = client.SendAsync(request).Result.Content.ReadAsStringAsync().Result

        Assert.Contains("|updatePanel|ctl00_ContentPlaceHolder1_UpdatePanel1|", delta)
        Assert.Contains("data-ptno='R1'", delta)
        Assert.Contains("data-ptno='R2'", delta)
        ' R2, added after the first load, shows up and TODAY does not, so the reload rebuilds the
        ' day given by vdate.
        Assert.DoesNotContain("data-ptno='TODAY'", delta)
    End Sub

    <Fact>
    Public Sub EntryRightMarksRowsOnlyForItsHolder()
        Dim h As String = NewHospital()
        AddRequest(h, "E", Date.Today.AddMinutes(1))
        Dim insert As String = "INSERT INTO user_menu (ho_code, user_code, module_code, menu_type, cmenu_uniqueid) VALUES (@p0, @p1, @p2, @p3, 'DISCHARGENTRY_FROM_DISCHARGEREQ')"
        Execute(insert, h, "WITH", "NS", "S")
        ' Entries of another menu type or another hospital don't give the right.
        Execute(insert, h, "WITHOUT", "NS", "M")
        Execute(insert, NewHospital(), "WITHOUT", "NS", "S")

        Assert.Contains("<tr class='ClassReqRow' data-ptno='E'", GetPage(SignIn(h, "WITH")))
        Assert.Contains("<tr data-ptno='E'", GetPage(SignIn(h, "WITHOUT")))
    End Sub

    <Fact>
    Public Sub FailureIsLoggedAndShownToTheUser()
        Dim client As HttpClient = SignIn(NewHospital(), "U1")
        ' The log's earlier length, so that only text appended during this test is checked.
        Dim logged As Long = If(IO.File.Exists(LogFile), New IO.FileInfo(LogFile).Length, 0)
        Dim html As String
        ' Without the table the page's query fails; Finally renames it back even when GetPage
        ' throws.
        Execute("ALTER TABLE discharge_request RENAME TO discharge_request_away")
        Try
            html = GetPage(client)
        Finally
            Execute("ALTER TABLE discharge_request_away RENAME TO discharge_request")
        End Try

        Assert.Matches("<script type=""text/javascript"">//<!\[CDATA\[\s*ShowError\('Error','Failed to load discharge requests'\);", html)
        Assert.Contains("GetDischargeRequests", IO.File.ReadAllText(LogFile).Substring(CInt(logged)))
    End Sub

End Class
