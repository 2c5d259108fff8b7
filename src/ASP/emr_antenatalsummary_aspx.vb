' Builds and renders the antenatal summary page mapped to ~/EMR/AntenatalSummary.aspx. The
' constructor loads a shared string resource and file dependency list once and keeps them in
' shared fields. FrameworkInitialize points the page at that resource and then builds a tree of
' four top-level controls: a top bar with date and doctor spans, a date-range panel with From/To
' inputs and hidden fields, an empty allergy div, and a hidden input. A custom render method
' writes resource text and request values into inline script, then renders those four controls by
' index, so their order in the tree must stay fixed.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    ''' <summary>
    ''' Page class whose fields such as spnDate, txtFrom and hidOpnKey are inherited from
    ''' EMR_AntenatalSummary and filled in by the builder methods below.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class emr_antenatalsummary_aspx
        Inherits Global.EMR_AntenatalSummary

        ''' <summary>
        ''' Set by the first constructed instance so the resource read and dependency wrapping run
        ''' once per application domain and not on every request.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the string resource that the literal and render slices are cut from by offset and
        ''' length.
        ''' </summary>
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' Every request creates a new instance, but only the first one fills the shared fields;
        ''' later instances skip the block and reuse them.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/EMR/AntenatalSummary.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' A bound of 1 declares a two-element array, one entry for the markup file and one
                ' for its code file.
                Dim dependencies(1) As String
                dependencies(0) = "~/EMR/AntenatalSummary.aspx"
                dependencies(1) = "~/EMR/AntenatalSummary.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' The timeout is in seconds and is set on each construction, so it applies to every
            ' request this page serves.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means handlers such as Page_Load are not wired up by name, so any page
        ''' events must be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each builder below creates one control, stores it in the matching page field so page
        ''' code can read or fill it, sets its ID and attributes, and returns it for the caller to
        ''' add as a child.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlspnDate() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("span")
            spnDate = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-left: 5px; color: white;")
            ctrl.ID = "spnDate"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlspnDocCaption() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("span")
            spnDocCaption = ctrl
            ctrl.ID = "spnDocCaption"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "color: #E0E0E0; font-weight: normal;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    Doctor :"))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlspnDoctor() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("span")
            spnDoctor = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-left: 5px; color: white;")
            ctrl.ID = "spnDoctor"
            Return ctrl
        End Function

        ''' <summary>
        ''' Starts hidden through display: none; the rendered script also hides it again with
        ''' jQuery.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivViewVisitDates() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            divViewVisitDates = ctrl
            ctrl.ID = "divViewVisitDates"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "LGShadow LGBorder")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "overflow-y: auto;" & vbCrLf & "                position: absolute; display: none;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            Return ctrl
        End Function

        ''' <summary>
        ''' Child order here sets the order in which the top bar's pieces appear: the date caption,
        ''' spnDate, the doctor caption and spnDoctor, a resource slice, the visit-dates list, and
        ''' finally the btDateWise div.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltopbar() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            topbar = ctrl
            ctrl.ID = "topbar"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "LeftRedBox")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "margin-top: -4px; position: relative;" & vbCrLf & "            background-color: rgb(88, 88, 88);")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div id=""divTopBarList"" style=""float: left; cursor: pointer; white-space: nowrap;"">" & vbCrLf & "                <span id=""capDate"" style=""color: #E0E0E0; font-weight: normal;"">Date :</span>"))
            parser.AddParsedSubObject(__BuildControlspnDate())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            parser.AddParsedSubObject(__BuildControlspnDocCaption())
            parser.AddParsedSubObject(__BuildControlspnDoctor())
            ' Takes the resource slice starting at offset 0 with length 936. The next slice in
            ' divPeriod starts at 936, so the literal slices run back to back through the
            ' resource.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 936, True))
            parser.AddParsedSubObject(__BuildControldivViewVisitDates())
            ' btDateWise is written as plain markup, not as a server control, so only client
            ' script can reach it.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div id=""btDateWise"" style=""float: left; cursor: pointer;"">" & vbCrLf & "            </div>" & vbCrLf & "        "))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblsummaryon() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("label")
            lblsummaryon = ctrl
            ctrl.ID = "lblsummaryon"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblFrom() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("label")
            lblFrom = ctrl
            ctrl.ID = "lblFrom"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: bold; color: rgb(23, 133, 230);")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblsummaryTo() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("label")
            lblsummaryTo = ctrl
            ctrl.ID = "lblsummaryTo"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblTo() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("label")
            lblTo = ctrl
            ctrl.ID = "lblTo"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: bold; color: rgb(23, 133, 230);")
            Return ctrl
        End Function

        ''' <summary>
        ''' txtFrom and txtTo are read in the rendered script with $("#txtFrom").val() and
        ''' $("#txtTo").val(). Their IDs must stay as they are, or the date search script stops
        ''' finding them.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltxtFrom() As HtmlInputText
            Dim ctrl As New HtmlInputText()
            txtFrom = ctrl
            ctrl.ID = "txtFrom"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 90px;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtTo() As HtmlInputText
            Dim ctrl As New HtmlInputText()
            txtTo = ctrl
            ctrl.ID = "txtTo"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 90px;")
            Return ctrl
        End Function

        ''' <summary>
        ''' The hidden inputs built from here on carry values between the page and client script.
        ''' hidOpnKey, for example, is read with $("#hidOpnKey").val() when a request URL is built.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhidTreatmentFDate() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidTreatmentFDate = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidTreatmentFDate"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidTreatmentTDate() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidTreatmentTDate = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidTreatmentTDate"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidOpnKey() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidOpnKey = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidOpnKey"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidmhcode() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidmhcode = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidmhcode"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnPrintRights() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hdnPrintRights = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnPrintRights"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidStatus() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidStatus = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidStatus"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivPeriod() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            divPeriod = ctrl
            ctrl.ID = "divPeriod"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "height: 30px; box-shadow: 1px 1px 1px 0px #d6d2d2;" & vbCrLf & "            padding: 7px; font-size: 15px; box-sizing: border-box;")
            Dim parser As IParserAccessor = ctrl
            ' The lblCapSearch caption is plain markup, while the four labels that follow are
            ' server controls whose text page code can set.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <label style=""vertical-align: super;"">" & vbCrLf & "                <label id=""lblCapSearch"">" & vbCrLf & "                    Datewise Search</label>"))
            parser.AddParsedSubObject(__BuildControllblsummaryon())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            parser.AddParsedSubObject(__BuildControllblFrom())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                &nbsp;"))
            parser.AddParsedSubObject(__BuildControllblsummaryTo())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            parser.AddParsedSubObject(__BuildControllblTo())
            ' The chained slices in this panel follow on from one another: 936+1056=1992,
            ' 1992+259=2251, and 2251+904=3155, which is where the render method's first slice
            ' begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(936, 1056, True))
            parser.AddParsedSubObject(__BuildControltxtFrom())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1992, 259, True))
            parser.AddParsedSubObject(__BuildControltxtTo())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2251, 904, True))
            parser.AddParsedSubObject(__BuildControlhidTreatmentFDate())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidTreatmentTDate())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidOpnKey())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidmhcode())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhdnPrintRights())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(__BuildControlhidStatus())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return ctrl
        End Function

        ''' <summary>
        ''' Renders as an empty div with only whitespace inside; any content has to be supplied at
        ''' run time.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivAllergy() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            divAllergy = ctrl
            ctrl.ID = "divAllergy"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnDocSelEnable() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hdnDocSelEnable = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnDocSelEnable"
            Return ctrl
        End Function

        ''' <summary>
        ''' InitializeCulture runs before any child is built. The four Add calls fix the Controls
        ''' indices 0 to 3 that __Render__control1 depends on, so adding, removing or reordering
        ''' children here shifts what each index renders.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_antenatalsummary_aspx)
            InitializeCulture()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(__BuildControltopbar())
            parser.AddParsedSubObject(__BuildControldivPeriod())
            parser.AddParsedSubObject(__BuildControldivAllergy())
            parser.AddParsedSubObject(__BuildControlhdnDocSelEnable())
            ' Replaces normal child rendering with __Render__control1, so the page's output comes
            ' only from that method.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control1))
        End Sub

        ''' <summary>
        ''' Writes the page as resource slices interleaved with request values. Each value sits
        ''' inside a single-quoted script string and goes through JavaScriptStringEncode, which
        ''' escapes quotes and backslashes so the value stays inside the literal. A missing
        ''' parameter becomes an empty string between the quotes.
        ''' </summary>
        Private Sub __Render__control1(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
            ' The render slices are contiguous too: 3155+7479=10634, which is the next offset, and
            ' the last one ends at 28460+373=28833.
            Me.WriteUTF8ResourceString(writer, 3155, 7479, True)
            ' Request(name) searches the query string, form, cookies and server variables in turn
            ' and returns the first match.
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 10634, 4873, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            writer.Write("';" & vbCrLf & "                    RequestUrl = ""../AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&ptno="" + '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            writer.Write("' + ""&DoCode="" + '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 15507, 1854, True)
            ' Pt_No, pt_no and PT_NO all give the same value, because Request lookups ignore case.
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("Pt_No")))
            writer.Write("';" & vbCrLf & "                var VisitNo = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            writer.Write("';" & vbCrLf & "                var docode = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 17361, 256, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("PT_NO")))
            ' The OPN_KEY part is read in the browser when the script runs, so it uses whatever
            ' hidOpnKey holds on the client, not a server value.
            writer.Write("' + '&OPN_KEY=' + $(""#hidOpnKey"").val() + ""&DoCode="" + '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 17617, 2866, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            ' The from and to dates are read from the inputs at run time in the browser, so the
            ' date-range request uses what the user has typed.
            writer.Write("';" & vbCrLf & "                var fromdate = $(""#txtFrom"").val();" & vbCrLf & "                var todate = $(""#txtTo"").val();" & vbCrLf & "                var docode = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 20483, 723, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            Me.WriteUTF8ResourceString(writer, 21206, 1210, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            writer.Write("';" & vbCrLf & "                $(""#divViewVisitDates"").hide();" & vbCrLf & "                $(""#divTools"").hide();" & vbCrLf & "                var docode = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 22416, 393, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            Me.WriteUTF8ResourceString(writer, 22809, 3342, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("Type")))
            writer.Write("';" & vbCrLf & "                RequestUrl = ""../AjaxRequest.aspx?ReqType=EMR_AntenatalSummary&PTNO="" + '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            writer.Write("' + ""&DoCode="" + '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            Me.WriteUTF8ResourceString(writer, 26151, 2309, True)
            ' Indices 0 to 3 are topbar, divPeriod, divAllergy and hdnDocSelEnable, in the order
            ' __BuildControlTree added them.
            parameterContainer.Controls(0).RenderControl(writer)
            writer.Write(vbCrLf & "        ")
            parameterContainer.Controls(1).RenderControl(writer)
            Me.WriteUTF8ResourceString(writer, 28460, 373, True)
            parameterContainer.Controls(2).RenderControl(writer)
            writer.Write(vbCrLf & "        ")
            parameterContainer.Controls(3).RenderControl(writer)
            ' Closes the form, body and html elements that were opened inside the earlier resource
            ' slices.
            writer.Write(vbCrLf & "        <!-- End Dashboard -->" & vbCrLf & "    </div>" & vbCrLf & "    </form>" & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
        End Sub

        ''' <summary>
        ''' The string resource pointer must be set before the tree is built, because
        ''' CreateResourceBasedLiteralControl reads from it. Moving that call after
        ''' __BuildControlTree would leave the literals with no source.
        ''' </summary>
        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation for the request collections. Later reads, including the
            ' Request calls in the render method, throw HttpRequestValidationException if a value
            ' looks like markup or script.
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed value, so every instance reports the same type hash to the page
        ''' framework.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1105488838
        End Function

        ''' <summary>
        ''' Adds nothing to the base handling; the request goes straight to Page.ProcessRequest.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
