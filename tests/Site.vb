Imports Npgsql

' Tests share one database and one log file, and one of them takes the discharge table away for a moment.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The site as ./serve runs it (SITE_URL, 127.0.0.1:8080 by default) and its database.
''' </summary>
Public Module Site
    Public ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Public Const PagePath As String = "/NS/NS_DischargeRequisition.aspx"
    Public Const ConnectionString As String = "Host=127.0.0.1;Database=nursing;Username=nursing;Password=nursing"
    Public ReadOnly LogFile As String = IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "src", "App_Data", "ErrorLog.txt")

    ''' <summary>A hospital code of its own for each test, so that no test sees another's rows.</summary>
    Public Function NewHospital() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>A browser session signed in through the sign-in stand-in.</summary>
    Public Function SignIn(hoCode As String, userCode As String) As HttpClient
        Dim client As New HttpClient() With {.BaseAddress = New Uri(BaseUrl)}
        Dim form As New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"hocode", hoCode}, {"usercode", userCode}, {"username", "Nurse " & userCode}})
        client.PostAsync("/Login.aspx?ReturnUrl=" & Uri.EscapeDataString(PagePath), form).Result.EnsureSuccessStatusCode()
        Return client
    End Function

    Public Function GetPage(client As HttpClient, Optional query As String = "") As String
        Return client.GetStringAsync(PagePath & query).Result
    End Function

    Public Sub Execute(sql As String, ParamArray values() As Object)
        Using con As New NpgsqlConnection(ConnectionString)
            con.Open()
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Adds a request; steps holds step column names and their times, or other columns and values.</summary>
    Public Sub AddRequest(hoCode As String, ptNo As String, reqDate As Date, ParamArray steps() As Object)
        Dim columns As String = "ho_code, pt_no, ip_no, ptc_ptname, doc_name, bed_no, nsc_desc, ReasonCode, disch_reason, PlanningDate, req_date"
        Dim values As New List(Of Object) From {hoCode, ptNo, "IP" & ptNo, "Name " & ptNo, "Doc", "B1", "Ward", "RC", "Cured", reqDate.Date, reqDate}
        For i As Integer = 0 To steps.Length - 1 Step 2
            columns &= ", " & CStr(steps(i))
            values.Add(steps(i + 1))
        Next
        Execute("INSERT INTO discharge_request (" & columns & ") VALUES (" & String.Join(", ", Enumerable.Range(0, values.Count).Select(Function(i) "@p" & i)) & ")", values.ToArray())
    End Sub

    ''' <summary>The status step div of one step of the row of patient ptNo.</summary>
    Public Function StepOf(html As String, ptNo As String, stepName As String) As String
        Dim row As String = Regex.Match(html, "<tr[^>]*data-ptno='" & ptNo & "'.*?</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(row, "<div class='StatusItem " & stepName & " [^>]*>").Value
    End Function

    ''' <summary>The total shown above the summary note label.</summary>
    Public Function Total(html As String, label As String) As Integer
        Return CInt(Regex.Match(html, "<span>(\d+)</span></div><div class='SummaryNote'>" & label & "</div>").Groups(1).Value)
    End Function
End Module
