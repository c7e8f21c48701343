''' <summary>
''' Drives the site that start.sh serves on 127.0.0.1:8080 as the page's own script does: each test
''' makes hospitals of its own in PostgreSQL, signs in through Login.aspx and reads the chart XML
''' that the page methods answer.
''' </summary>
Public Class IPGraphTests
    Private Const Site As String = "http://127.0.0.1:8080"
    Private Const NoData As String = "{""paramData"":{}}"
    Private Const Yearly As String = "{""paramData"":{""opdate"":""Y""}}"
    Private Const NoParams As String = "{""Type"":"""",""CostCnt"":""""}"
    Private Shared ReadOnly Today As Date = Date.Today

    ''' <summary>
    ''' Makes a hospital with its beds and stays (admission date, and discharge date or Nothing
    ''' while the patient is in) and returns its code.
    ''' </summary>
    Private Shared Function NewHospital(ByVal beds As Integer, ByVal ParamArray stays() As (Date, Date?)) As String
        Dim hoCode As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Using con As New NpgsqlConnection("Host=127.0.0.1;Database=ipdashboard;Username=ipdashboard;Password=ipdashboard")
            con.Open()
            Dim cmd As New NpgsqlCommand("INSERT INTO hospital (hocode, totbed) VALUES (@hocode, @beds)", con)
            cmd.Parameters.AddWithValue("hocode", hoCode)
            cmd.Parameters.AddWithValue("beds", beds)
            cmd.ExecuteNonQuery()
            For Each stay In stays
                cmd = New NpgsqlCommand("INSERT INTO admission (hocode, admitdate, dischargedate) VALUES (@hocode, @admitted, @discharged)", con)
                cmd.Parameters.AddWithValue("hocode", hoCode)
                cmd.Parameters.AddWithValue("admitted", NpgsqlTypes.NpgsqlDbType.Date, stay.Item1)
                cmd.Parameters.AddWithValue("discharged", NpgsqlTypes.NpgsqlDbType.Date, If(stay.Item2, CObj(DBNull.Value)))
                cmd.ExecuteNonQuery()
            Next
        End Using
        Return hoCode
    End Function

    ''' <summary>
    ''' A client signed in as the hospital through the sign-in stand-in, keeping the session cookie.
    ''' </summary>
    Private Shared Function SignIn(ByVal hoCode As String) As HttpClient
        Dim client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(Site)}
        Assert.Equal(HttpStatusCode.Redirect, client.GetAsync("/Login.aspx?HoCode=" & hoCode).Result.StatusCode)
        Return client
    End Function

    ''' <summary>
    ''' Posts to a page method and returns the chart XML it answers, without its line breaks.
    ''' </summary>
    Private Shared Function Chart(ByVal client As HttpClient, ByVal method As String, ByVal json As String) As String
        Dim answer = client.PostAsync("/IP/IPGraph.aspx/" & method, New StringContent(json, Encoding.UTF8, "application/json")).Result
        Assert.Equal(HttpStatusCode.OK, answer.StatusCode)
        Return JsonDocument.Parse(answer.Content.ReadAsStringAsync().Result).RootElement.GetProperty("d").GetString().Replace(vbLf, "")
    End Function

    <Fact>
    Public Sub Page_SendsToLoginWithoutSession_ShowsPeriodSelectAndChartsScriptSignedIn()
        Dim anonymous = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}).GetAsync(Site & "/IP/IPGraph.aspx").Result
        Assert.Equal(HttpStatusCode.Redirect, anonymous.StatusCode)
        Assert.Equal("/Login.aspx", anonymous.Headers.Location.OriginalString)

        Dim page = SignIn(NewHospital(10)).GetAsync("/IP/IPGraph.aspx").Result
        Dim html = page.Content.ReadAsStringAsync().Result
        Assert.Equal(HttpStatusCode.OK, page.StatusCode)
        Assert.Contains("<option value=""W"">Weekly</option>", html)
        Assert.Contains("<option value=""M"">Monthly</option>", html)
        Assert.Contains("<option selected=""selected"" value=""Y"">Yearly</option>", html)
        Assert.Contains("fusioncharts.js", html)
        Assert.Contains("drawChart('Patientcount'", html)
    End Sub

    <Fact>
    Public Sub Patientcount_GivesAdmittedAndDischargedPerYear_NothingWithoutAdmissions()
        Dim client = SignIn(NewHospital(10, (#3/1/2023#, #3/4/2023#), (#12/30/2023#, #1/2/2024#), (#5/1/2024#, Nothing)))
        Assert.Contains("<categories><category label='2023' /><category label='2024' /></categories>" &
            "<dataset seriesname='Admitted'  color='91C728' showvalues='1'><set value='2' /><set value='1' /></dataset>" &
            "<dataset seriesname='Discharged' color='AFD8F8' showvalues='1'><set value='1' /><set value='1' /> </dataset>", Chart(client, "Patientcount", NoData))

        Assert.Equal("", Chart(SignIn(NewHospital(10)), "Patientcount", NoData))
    End Sub

    <Fact>
    Public Sub Bedoccupancychart_GivesAverageStayAndOccupancyForThePeriod()
        Dim client = SignIn(NewHospital(10, (Today.AddDays(-20), Today.AddDays(-10)), (Today.AddDays(-5), Today.AddDays(-2)), (Today.AddDays(-400), Today.AddDays(-390))))
        ' Year: 13 days over 2 discharges; 2 admissions at 6.5 days over 10 beds at 365 days.
        Dim xml = Chart(client, "Bedoccupancychart", Yearly)
        Assert.Contains("<chart caption='Average Length of Stay : 6.5,    Bed Occupancy Rate-0.36%'", xml)
        Assert.Contains("<dial value='0.36' ", xml)
        ' Week: the discharge 10 days ago is left out; 1 admission at 3 days over 10 beds at 7 days.
        Assert.Contains("caption='Average Length of Stay : 3,    Bed Occupancy Rate-4.29%'", Chart(client, "Bedoccupancychart", "{""paramData"":{""opdate"":""W""}}"))
    End Sub

    <Fact>
    Public Sub LoadALOS_AveragesStayPerYear_SkipsYearWithoutDischarges()
        Dim client = SignIn(NewHospital(10, (#3/1/2023#, #3/4/2023#), (#5/1/2023#, #5/5/2023#), (#6/1/2024#, Nothing)))
        Dim xml = Chart(client, "LoadALOS", NoParams)
        Assert.Contains("<set name='2023'  value='3.5' toolText='2023' showName='0' />", xml)
        Assert.DoesNotContain("'2024'", xml)
    End Sub

    <Fact>
    Public Sub LoadBTR_DividesAdmissionsPerYearByBeds()
        Dim client = SignIn(NewHospital(30, Enumerable.Repeat(Of (Date, Date?))((#1/10/2024#, Nothing), 45).ToArray()))
        Assert.Contains("<set name='2024'  value='1.5' toolText='2024' showName='0' />", Chart(client, "LoadBTR", NoParams))
    End Sub

    <Fact>
    Public Sub Rules_HospitalsKeptApart_NoDischargesAverageZero_EmptyPeriodFromEarliest()
        Dim busy = SignIn(NewHospital(10, (Today.AddDays(-3), Today.AddDays(-1)), (#1/1/2001#, #1/11/2001#)))
        Dim quiet = SignIn(NewHospital(10, (Today.AddDays(-2), Nothing)))

        ' The busy hospital's discharges count neither in the quiet one's years nor in its period,
        ' where no discharges give an average of 0.
        Assert.Contains("<dataset seriesname='Discharged' color='AFD8F8' showvalues='1'><set value='0' /> </dataset>", Chart(quiet, "Patientcount", NoData))
        Assert.Contains("caption='Average Length of Stay : 0,    Bed Occupancy Rate-0%'", Chart(quiet, "Bedoccupancychart", Yearly))

        ' An empty period counts from the earliest date: 12 days over 2 discharges, 2 admissions,
        ' and bed-days over all the days since then.
        Assert.Contains("caption='Average Length of Stay : 6,    Bed Occupancy Rate-0%'", Chart(busy, "Bedoccupancychart", "{""paramData"":{""opdate"":""""}}"))
    End Sub
End Class
