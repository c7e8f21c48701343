Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads one hospital's admissions, discharges and beds from the IPDashboard database
    ''' (schema in App_Data/schema.sql).
    ''' </summary>
    Public Class IPDashboardBLL

        ''' <summary>
        ''' One row per year with admissions, oldest first: adate, admittedcount, dischargecount
        ''' and LOS, the days stayed by the patients discharged in that year.
        ''' </summary>
        Public Function GetALOS(ByVal hoCode As String) As DataTable
            Return Query("SELECT a.adate, a.admittedcount, COALESCE(d.dischargecount, 0) AS dischargecount, COALESCE(d.los, 0) AS los" &
                " FROM (SELECT EXTRACT(YEAR FROM admitdate)::int AS adate, COUNT(*) AS admittedcount FROM admission WHERE hocode = @hocode GROUP BY 1) a" &
                " LEFT JOIN (SELECT EXTRACT(YEAR FROM dischargedate)::int AS adate, COUNT(*) AS dischargecount, SUM(dischargedate - admitdate) AS los" &
                " FROM admission WHERE hocode = @hocode AND dischargedate IS NOT NULL GROUP BY 1) d ON d.adate = a.adate ORDER BY a.adate", hoCode)
        End Function

        ''' <summary>
        ''' Always one row: LOS and DISCHARGECOUNT of the discharges from fromdate to todate (NULL
        ''' when there are none), ADMITTEDCOUNT of the admissions then, and TOTBED.
        ''' </summary>
        Public Function GetBOR(ByVal hoCode As String, ByVal fromdate As Date, ByVal todate As Date) As DataTable
            Return Query("SELECT SUM(dischargedate - admitdate) FILTER (WHERE dischargedate BETWEEN @fromdate AND @todate) AS los," &
                " NULLIF(COUNT(*) FILTER (WHERE dischargedate BETWEEN @fromdate AND @todate), 0) AS dischargecount," &
                " COUNT(*) FILTER (WHERE admitdate BETWEEN @fromdate AND @todate) AS admittedcount," &
                " (SELECT totbed FROM hospital WHERE hocode = @hocode) AS totbed FROM admission WHERE hocode = @hocode", hoCode, fromdate, todate)
        End Function

        Public Function totbed(ByVal hoCode As String) As DataTable
            Return Query("SELECT totbed FROM hospital WHERE hocode = @hocode", hoCode)
        End Function

        Private Function Query(ByVal sql As String, ByVal hoCode As String, Optional ByVal fromdate As Date = Nothing, Optional ByVal todate As Date = Nothing) As DataTable
            Dim dt As New DataTable
            Using con As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("IPDashboard").ConnectionString)
                Dim da As New Npgsql.NpgsqlDataAdapter(sql, con)
                da.SelectCommand.Parameters.AddWithValue("hocode", hoCode)
                da.SelectCommand.Parameters.AddWithValue("fromdate", fromdate)
                da.SelectCommand.Parameters.AddWithValue("todate", todate)
                da.Fill(dt)
            End Using
            Return dt
        End Function
    End Class

End Namespace
