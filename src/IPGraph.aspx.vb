' Backs the IP graph page. Page_Load only checks the session, and the chart data comes from shared
' web methods. Each web method reads "HoCode" from the current session, fetches a DataTable
' through IPDashboardBLL, and concatenates chart markup into an XML string. The single-gauge
' method reads the first row of a period query chosen by the "opdate" parameter, whose codes W, M
' and Y match the dropdown values. The other methods emit one entry per date row and return an
' empty string when the table is Nothing or has no rows.
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Public Class IP_IPGraph
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set by the page's control builder, and its option values W, M and Y are the same codes
    ''' Bedoccupancychart accepts in "opdate".
    ''' </summary>
    Protected WithEvents cmbBOR As System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' An instance field, so only Page_Load can use it, and the shared web methods cannot.
    ''' </summary>
    Dim objGenFun As New GenFunction

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, before any page logic.
        objGenFun.CheckSession()
        If Not IsPostBack Then

        End If
    End Sub

    <System.Web.Services.WebMethod()> _
    Public Shared Function Patientcount(ByVal paramData As Dictionary(Of String, String)) As String
        Dim Admission As New DataTable
        Dim strBuildersXML As New StringBuilder
        Dim AdmissionSB, AdmittedSB, DischargedSB As StringBuilder
        Dim strXMLAdmission As String

        AdmissionSB = New StringBuilder
        AdmittedSB = New StringBuilder
        DischargedSB = New StringBuilder

        Admission = New IPDashboardBLL().GetALOS(Current.Session("HoCode"))
        ' On a Nothing or empty table, no markup is appended and the function returns an empty
        ' string.
        If Not IsNothing(Admission) AndAlso Admission.Rows.Count > 0 Then
            For Each drRow As DataRow In Admission.Rows
                AdmissionSB.AppendLine("<category label='" & drRow("adate").ToString.Trim & "' />")
                AdmittedSB.AppendLine("<set value='" & drRow("admittedcount").ToString.Trim & "' />")
                DischargedSB.AppendLine("<set value='" & drRow("dischargecount").ToString.Trim & "' />")
            Next
            strBuildersXML.Append("<graph  labelDisplay='Wrap' maxLabelWidthPercent='100' slantLabels='1' rotatevalues='1' placevaluesinside='0' ")
            strBuildersXML.Append("xAxisName='Year' yAxisName='Count'")
            'Chart Output metrics like size and font colors can be specified here.
            strBuildersXML.Append(" decimals='2' useEllipsesWhenOverflow='0' legendshadow='0' legendborderalpha='0' legendbgcolor='FFFFFF'  pieSliceDepth='40'>")
            'Categories
            strBuildersXML.Append("<categories>")
            strBuildersXML.Append(AdmissionSB.ToString)
            strBuildersXML.Append("</categories>")

            'Dataset
            strBuildersXML.Append("<dataset seriesname='Admitted'  color='91C728' showvalues='1'>")
            strBuildersXML.Append(AdmittedSB.ToString)
            strBuildersXML.Append("</dataset>")
            strBuildersXML.Append("<dataset seriesname='Discharged' color='AFD8F8' showvalues='1'>")
            strBuildersXML.Append(DischargedSB.ToString)
            strBuildersXML.Append(" </dataset>")
            strBuildersXML.Append("</graph>")
        End If
        strXMLAdmission = strBuildersXML.ToString

        Return strXMLAdmission
    End Function


    <System.Web.Services.WebMethod()> _
    Public Shared Function Bedoccupancychart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objIPDashboardBLL As New IPDashboardBLL
        Dim dBBOR As New DataTable
        Dim strBuildersXML As New StringBuilder
        Dim strXMLBOR As String
        Dim ALOS As Decimal
        Dim LOS As Decimal
        Dim bedDays As Decimal
        Dim ward As String = ""
        Dim opdate As DateTime
        Dim fromdate As Date
        Dim dischargeCount As Decimal
        Dim todate As Date
        Dim patientDays As Decimal

        ' paramData must contain "opdate" or the indexer throws, and the window is 365, 30 or 7
        ' days back for Y, M or W.
        If paramData("opdate") <> "" Then

            If paramData("opdate") = "Y" Then
                opdate = DateTime.Today
                fromdate = opdate.AddDays(-365)
            ElseIf paramData("opdate") = "M" Then
                opdate = DateTime.Today
                fromdate = opdate.AddDays(-30)
            ElseIf paramData("opdate") = "W" Then
                opdate = DateTime.Today
                fromdate = opdate.AddDays(-7)
            End If

        End If


        ' ward is never reassigned, so todate is always today.
        If ward = "" Then

            todate = DateTime.Today

        End If


        ' Only the first row is read, so the table must hold at least one row.
        dBBOR = objIPDashboardBLL.GetBOR(Current.Session("HoCode"), fromdate, todate)

        If (dBBOR.Rows(0)("LOS").ToString) = "" Then
            LOS = 0
        Else
            LOS = CDec(Convert.ToDouble(dBBOR.Rows(0)("LOS").ToString))
        End If

        ' An empty discharge count is treated as 1 so the ALOS division has a divisor, e.g. LOS
        ' 150 over 50 discharges gives ALOS 3.00.
        If dBBOR.Rows(0)("DISCHARGECOUNT").ToString = "" Then
            dischargeCount = 1
        Else
            dischargeCount = CDec(Convert.ToDouble(dBBOR.Rows(0)("DISCHARGECOUNT").ToString))
        End If

        ALOS = Math.Round(LOS / dischargeCount, 2)

        ' For example, 50 admissions at 3 days gives 150 patient-days.
        patientDays = Math.Round(Convert.ToInt32(IIf(dBBOR.Rows(0)("ADMITTEDCOUNT").ToString = "", 0, dBBOR.Rows(0)("ADMITTEDCOUNT").ToString)) * ALOS, 2)

        ' Bed-days cover the days of the chosen period, e.g. 10 beds over a 30-day month give 300.
        bedDays = Math.Round(CDec(Convert.ToInt32(IIf(dBBOR.Rows(0)("TOTBED").ToString = "", 0, dBBOR.Rows(0)("TOTBED").ToString)) * (todate - fromdate).TotalDays), 2)


        ' Percent equals patient-days over bed-days times 100, with 0 bed-days replaced by 1, e.g.
        ' 150 over 300 gives 50.00. CInt and Convert.ToInt32 round both operands to whole numbers
        ' first.
        Dim PER As Decimal = Math.Round(CInt(patientDays) / Convert.ToInt32(IIf(bedDays = 0, 1, bedDays)) * 100, 2)

        strBuildersXML.Append("<chart caption='Average Length of Stay : " + ALOS.ToString() + ",    Bed Occupancy Rate-" + PER.ToString() + "%'  lowerlimit='0' showValue='1' upperlimit='100' valuebelowpivot='1' lowerlimitdisplay='Low' upperlimitdisplay='High' numbersuffix='%' theme='fint'>")
        strBuildersXML.Append("<colorrange>")
        ' The three color bands split 0 to 100 at 30 and 70, so a rate of 50 lands in the middle
        ' band.
        strBuildersXML.Append("<color minvalue='0' maxvalue='30' code='6baa01' />")
        strBuildersXML.Append("<color minvalue='30' maxvalue='70' code='f8bd19'/>")
        strBuildersXML.Append("<color minvalue='70' maxvalue='100' code='e44a00' />")
        strBuildersXML.Append("</colorrange>")
        strBuildersXML.Append("<dials>")
        ' The dial shows the same PER value as the caption.
        strBuildersXML.Append("<dial value='" + PER.ToString() + "'   rearExtension='15' basewidth='8'/>")
        strBuildersXML.Append("</dials>")
        strBuildersXML.Append("</chart>")

        strXMLBOR = strBuildersXML.ToString

        Return strXMLBOR
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadALOS(ByVal Type As String, ByVal CostCnt As String) As String
        Dim dt As New DataTable
        Dim strBuildersXML As New StringBuilder
        Dim strXMLALOS As String
        Dim ALOS As Decimal

        dt = New IPDashboardBLL().GetALOS(Current.Session("HoCode"))

        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then

            strBuildersXML.Append("<graph xAxisName='Year' yAxisName='Average Length of Stay (Days)' thousandSeparatorPosition='4' pieSliceDepth='30' formatNumber='0' formatNumberScale='0'  sFormatNumber='0'  sFormatNumberScale='0' >")
            For Each drRow As DataRow In dt.Rows
                ' Rows with zero discharges are skipped, so those dates have no point on the chart
                ' rather than a division by zero.
                If Convert.ToInt32(drRow("DISCHARGECOUNT").ToString) <> 0 Then
                    ' VB's / on two integers yields a Double, so the result keeps its fraction,
                    ' e.g. LOS 45 over 10 discharges gives 4.5.
                    ALOS = CDec(Math.Round(Convert.ToInt32(drRow("LOS").ToString.Trim) / Convert.ToInt32(drRow("DISCHARGECOUNT").ToString.Trim), 2))
                    ' The trimmed date serves as both the name and the tooltip, and showName='0'
                    ' keeps it off the axis.
                    strBuildersXML.Append("<set name='" + drRow("adate").ToString().Trim() + "'  value='" & ALOS & "' toolText='" & drRow("adate").ToString().Trim() & "' showName='0' />")
                End If
            Next
            strBuildersXML.Append("</graph>")
        End If
        strXMLALOS = strBuildersXML.ToString

        Return strXMLALOS
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadBTR(ByVal Type As String, ByVal CostCnt As String) As String
        Dim dt As New DataTable
        Dim dtBeds As New DataTable
        Dim strBuildersXML As New StringBuilder
        Dim strXMLBTR As String
        Dim BTR As Decimal
        dt = New IPDashboardBLL().GetALOS(Current.Session("HoCode"))
        ' The bed total comes from a separate query, and its first row is used for every date.
        dtBeds = New IPDashboardBLL().totbed(Current.Session("HoCode"))

        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
            strBuildersXML.Append("<graph xAxisName='Year' yAxisName='Bed TurnOver Ratio' thousandSeparatorPosition='4' pieSliceDepth='30' formatNumber='0' formatNumberScale='0'  sFormatNumber='0'  sFormatNumberScale='0' >")
            For Each drRow As DataRow In dt.Rows
                ' Turnover equals admissions divided by total beds, rounded to 2 places, e.g. 120
                ' admissions over 40 beds gives 3.
                BTR = CDec(Math.Round(Convert.ToInt32(drRow("admittedcount").ToString.Trim) / Convert.ToInt32(dtBeds.Rows(0)("totbed")), 2))
                strBuildersXML.Append("<set name='" + drRow("adate").ToString().Trim() + "'  value='" & BTR & "' toolText='" & drRow("adate").ToString().Trim() & "' showName='0' />")
            Next
            strBuildersXML.Append("</graph>")
        End If
        strXMLBTR = strBuildersXML.ToString

        Return strXMLBTR
    End Function
End Class
