' Builds the control tree for the IP graph page on top of IP_IPGraph. The constructor does
' one-time setup shared by every instance: it reads the string resource and wraps the list of
' files the page depends on. FrameworkInitialize then points the page at that resource, builds the
' tree and registers those dependencies, in that order. The tree fills two master-page
' placeholders, and the second holds static markup around a period dropdown offering Weekly,
' Monthly and Yearly, with Yearly preselected.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()> _
    Public Class ip_ipgraph_aspx
        Inherits Global.IP_IPGraph

        ''' <summary>
        ''' Shared across all instances, so the resource read and the dependency wrapping run only
        ''' for the first page constructed in the application domain.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped once in the constructor, then handed to AddWrappedFileDependencies on every
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/IP/IPGraph.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' Dim with bound 7 gives eight slots, indexes 0 to 7, one for each listed file.
                Dim dependencies(7) As String
                dependencies(0) = "~/IP/IPGraph.aspx"
                dependencies(1) = "~/IP/IPHome.master"
                dependencies(2) = "~/IP/IPHome.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/IP/IPGraph.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, not only the first, and ScriptTimeout is measured in
            ' seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' With auto events off, Page_Load in the base class is hooked only through its Handles
        ''' Me.Load clause, not by method-name matching.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            ' Resource literals are offset/length slices of the shared string resource and
            ' continue one another: this one covers 0 to 273302, and the next starts at 273302.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 273302, True))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Function __BuildControl__control2() As ListItem
            Dim item As New ListItem()
            item.Value = "W"
            item.Text = "Weekly"
            Return item
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Function __BuildControl__control3() As ListItem
            Dim item As New ListItem()
            item.Value = "M"
            item.Text = "Monthly"
            Return item
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Function __BuildControl__control4() As ListItem
            Dim item As New ListItem()
            item.Value = "Y"
            item.Selected = True
            item.Text = "Yearly"
            Return item
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Function __BuildControlcmbBOR() As HtmlSelect
            Dim ctrl As New HtmlSelect()
            ' Assigning the base-class field lets the code-behind reach the dropdown as cmbBOR.
            Me.cmbBOR = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "cmbBOR"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "margin-left:10%; background-color:rgb(116, 195, 239); border:1px solid #FFFFFF")
            ' Items are added as weekly, monthly, yearly, so the dropdown shows them in that
            ' order.
            Dim weeklyItem As ListItem = Me.__BuildControl__control2()
            Dim monthlyItem, yearlyItem As ListItem
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(weeklyItem)
            monthlyItem = Me.__BuildControl__control3()
            parser.AddParsedSubObject(monthlyItem)
            yearlyItem = Me.__BuildControl__control4()
            parser.AddParsedSubObject(yearlyItem)
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Sub __BuildControlContent2(ByVal __ctrl As Control)
            Dim selectCtrl As HtmlSelect
            Dim parser As IParserAccessor = __ctrl
            ' The slices are contiguous: 273302 + 575 = 273877, where the literal after the
            ' dropdown begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(273302, 575, True))
            selectCtrl = Me.__BuildControlcmbBOR()
            parser.AddParsedSubObject(selectCtrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(273877, 800, True))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Private Sub __BuildControlTree(ByVal __ctrl As ip_ipgraph_aspx)
            __ctrl.Title = ""
            ' The placeholder names passed to AddContentTemplate must match ContentPlaceHolder IDs
            ' in the master set here, or ASP.NET rejects the content.
            __ctrl.MasterPageFile = "~/IP/IPHome.master"
            Me.InitializeCulture()
            Me.AddContentTemplate("Masterhead", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Me.AddContentTemplate("DoctorContentPlaceHolder", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent2)))
            Dim parser As IParserAccessor = __ctrl
            ' Whitespace literals sit directly on the page, outside the two content templates.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must come before __BuildControlTree, because the resource-based literals it creates
            ' read from this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so form, query string and cookie values are checked
            ' when they are read.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Overrides Function GetTypeHashCode() As Integer
            Return -2024077920
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class

End Namespace
