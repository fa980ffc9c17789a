' Builds the consultation page's server control tree and renders it through a custom render
' delegate. The first instance loads the shared markup resource and the file dependency list, and
' later instances reuse them. FrameworkInitialize points the page at that resource, then
' __BuildControlTree assembles the form from the __BuildControl helpers and registers
' __Render__control1. Each helper stores its control in the page field of the same name. At render
' time the delegate writes static markup slices interleaved with JavaScript-encoded request and
' session values, then renders the form and closes the document.
Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class emr_opconsultation_aspx
        Inherits Global.EMR_OPConsultation

        ''' <summary>
        ''' Shared across all instances: the first constructor fills __stringResource and
        ''' __fileDependencies and sets this flag, so later pages skip the reload.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/EMR/OPConsultation.aspx"
            ' Only the first instance reads the resource and wraps the two source paths; every
            ' instance still applies the shared objects in FrameworkInitialize.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/EMR/OPConsultation.aspx"
                dependencies(1) = "~/EMR/OPConsultation.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Raises the execution time-out, in seconds, each time a page is constructed.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' False turns off binding of Page_ handler methods by name, so page events reach only
        ''' handlers attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnChanged() As System.Web.UI.HtmlControls.HtmlInputHidden
            Dim ctrl As System.Web.UI.HtmlControls.HtmlInputHidden = New System.Web.UI.HtmlControls.HtmlInputHidden()
            ' Assigning the page field before configuring the control lets page code reach it by
            ' name.
            Me.hdnChanged = ctrl
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnChanged"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivToolHead() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim ctrl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            Me.divToolHead = ctrl
            ctrl.ID = "divToolHead"
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("style", "height: 22px; margin-top: 8px; box-shadow: 1px 1px 1px 0px #d6d2d2;")
            Dim parser As System.Web.UI.IParserAccessor = ctrl
            ' Inner content is the first slice of the shared resource, starting at offset 0; the
            ' next slice, in __BuildControlform1, starts where this one ends (0 + 327 = 327).
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 327, True))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivSidePanel() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim ctrl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            Me.divSidePanel = ctrl
            ctrl.ID = "divSidePanel"
            ' The side panel starts hidden with display:none. The menucontent div below takes the
            ' full width.
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("style", "overflow: auto;margin-top:4px;float:left;width:4.6%;border-right: 1px solid #f3ecec;display:none;")
            Dim parser As System.Web.UI.IParserAccessor = ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl("        " & vbCrLf & "        " & vbCrLf & "            "))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlmenucontent() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim ctrl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            Me.menucontent = ctrl
            ctrl.ID = "menucontent"
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("style", "overflow: auto;margin-top:4px;float:left;width:100%;")
            Dim parser As System.Web.UI.IParserAccessor = ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl("        " & vbCrLf & "        " & vbCrLf & "            "))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtPassword() As System.Web.UI.HtmlControls.HtmlInputPassword
            Dim ctrl As System.Web.UI.HtmlControls.HtmlInputPassword = New System.Web.UI.HtmlControls.HtmlInputPassword()
            Me.txtPassword = ctrl
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("type", "password")
            ctrl.ID = "txtPassword"
            ctrl.Name = "password"
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("class", "Mandatory")
            CType(ctrl, System.Web.UI.IAttributeAccessor).SetAttribute("style", "width:90%;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As System.Web.UI.HtmlControls.HtmlForm
            Dim ctrl As System.Web.UI.HtmlControls.HtmlForm = New System.Web.UI.HtmlControls.HtmlForm()
            Me.form1 = ctrl
            ctrl.ID = "form1"
            Dim hiddenField As System.Web.UI.HtmlControls.HtmlInputHidden
            Dim toolHead, sidePanel, menuContentDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim passwordField As System.Web.UI.HtmlControls.HtmlInputPassword
            Dim parser As System.Web.UI.IParserAccessor = ctrl
            ' hdnSelectedID is emitted as literal text, so no page field refers to it, unlike the
            ' hdnChanged server control that follows.
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "        <div id=""SummaryDiv"" style=""border: none; width: 100%; box-sizing: border-box; padding: 0px;margin-top: 45px;"">" & vbCrLf & "            <input type=""hidden"" id=""hdnSelectedID"" />" & vbCrLf & "            "))
            ' Children are appended in document order; reordering these calls moves the elements
            ' in the output.
            hiddenField = Me.__BuildControlhdnChanged()
            parser.AddParsedSubObject(hiddenField)
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "            <div class=""TitleDisplay"" id=""divtitle"">Consultation</div>" & vbCrLf & "            "))
            toolHead = Me.__BuildControldivToolHead()
            parser.AddParsedSubObject(toolHead)
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "            "))
            sidePanel = Me.__BuildControldivSidePanel()
            parser.AddParsedSubObject(sidePanel)
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "            "))
            menuContentDiv = Me.__BuildControlmenucontent()
            parser.AddParsedSubObject(menuContentDiv)
            ' This resource slice continues at 327 for 2531 characters and ends at 2858, where the
            ' render delegate's first slice begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(327, 2531, True))
            passwordField = Me.__BuildControltxtPassword()
            parser.AddParsedSubObject(passwordField)
            ' Closes the table cell, row, table and wrapper div, so the password input sits inside
            ' that cell.
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                </td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    </div>" & vbCrLf & "    "))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_opconsultation_aspx)
            Me.InitializeCulture()
            Dim form As System.Web.UI.HtmlControls.HtmlForm = Me.__BuildControlform1()
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            ' The form is the only parsed child of the page, which is why the render delegate can
            ' render it as Controls(0).
            parser.AddParsedSubObject(form)
            ' Replaces default child rendering, so output comes from __Render__control1, which
            ' places the form itself.
            __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf Me.__Render__control1))
        End Sub

        ''' <summary>
        ''' Writes the whole response from resource slices that run back to back (2858+8470=11328,
        ''' 11328+3454=14782, 14782+5082=19864, 19864+624=20488, 20488+852=21340). Request and
        ''' session values are interleaved between the slices, followed by the form and the closing
        ''' body and html tags.
        ''' </summary>
        Private Sub __Render__control1(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
            Me.WriteUTF8ResourceString(__w, 2858, 8470, True)
            ' Each injected value passes through JavaScriptStringEncode, which escapes quotes,
            ' backslashes and control characters so the value stays within the quoted JavaScript
            ' string around it.
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("Pt_No")))
            Me.WriteUTF8ResourceString(__w, 11328, 3454, True)
            ' Session values go through Convert.ToString first, so a missing entry is written as
            ' an empty string.
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(System.Convert.ToString(Me.Session("HoCode"))))
            ' Each fixed fragment ends the previous literal with "'; and starts the next paramData
            ' assignment, so the order of writes decides which value lands in which field.
            __w.Write("';" & vbCrLf & "            paramData.UserCode = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(System.Convert.ToString(Me.Session("UserCode"))))
            __w.Write("';" & vbCrLf & "            paramData.UserName = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(System.Convert.ToString(Me.Session("UserName"))))
            __w.Write("';" & vbCrLf & "            paramData.VisitDate = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("VisitDate")))
            __w.Write("';" & vbCrLf & "            paramData.pt_no = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("pt_no")))
            __w.Write("';" & vbCrLf & "            paramData.DoCode = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("DoCode")))
            __w.Write("';" & vbCrLf & "            paramData.VisitNo = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("VisitNo")))
            __w.Write("';" & vbCrLf & "            paramData.CvSlNo = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("CvSlNo")))
            ' The same request and session values are written again below for a second paramData
            ' block, so changing a value in one block does not change it in the other.
            Me.WriteUTF8ResourceString(__w, 14782, 5082, True)
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("Pt_No")))
            Me.WriteUTF8ResourceString(__w, 19864, 624, True)
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 20488, 852, True)
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(System.Convert.ToString(Me.Session("HoCode"))))
            __w.Write("';" & vbCrLf & "          paramData.UserCode = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(System.Convert.ToString(Me.Session("UserCode"))))
            __w.Write("';" & vbCrLf & "          paramData.UserName = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(System.Convert.ToString(Me.Session("UserName"))))
            __w.Write("';" & vbCrLf & "          paramData.pt_no = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("pt_no")))
            __w.Write("';" & vbCrLf & "          paramData.DoCode = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("DoCode")))
            __w.Write("';" & vbCrLf & "          paramData.VisitNo = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("VisitNo")))
            __w.Write("';" & vbCrLf & "          paramData.CvSlNo = '")
            __w.Write(System.Web.HttpUtility.JavaScriptStringEncode(Me.Request("CvSlNo")))
            Me.WriteUTF8ResourceString(__w, 21340, 993, True)
            ' Controls(0) is the form added in __BuildControlTree; it is rendered only after all
            ' script text.
            parameterContainer.Controls(0).RenderControl(__w)
            __w.Write(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource pointer has to be set before __BuildControlTree, because the helpers
            ' read their literal slices from it.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation for form, query string and cookie values when they are
            ' next read, which includes the Request lookups made while rendering.
            Me.Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Fixed value the framework uses to identify this page type.
            Return -1789328235
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Hands the request to the base page pipeline, which runs FrameworkInitialize and
            ' rendering.
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
