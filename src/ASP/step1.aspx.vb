' Builds and renders the server control tree of the first upgrade step page, on top of the base
' page class it inherits, whose fields receive each control. FrameworkInitialize calls
' __BuildControlTree, which calls one builder per control; each builder creates the control,
' stores it in its base-class field, sets its properties and appends its children, so the order of
' the AddParsedSubObject calls is the order of the HTML sent. Fixed text sits in LiteralControl
' instances and in a shared UTF-8 string resource that the RadCodeBlock1 render delegate copies
' out around the client id of UpgradeValid. Nine AJAX settings make StartUpgradeButton and the
' eight hidden action buttons refresh StatusLabel and UpgradeValid. Render tracing goes through
' reflection and does nothing when its helper type cannot be loaded.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
''' <summary>
''' The page class the framework instantiates for each request; the fields assigned by the builders
''' below, such as litHead, StatusLabel and UpgradeValid, are declared on the base class, which is
''' where server-side logic reads and changes them. Implementing IRequiresSessionState gives
''' requests to this page read and write access to session state, which also means the framework
''' serializes concurrent requests that share one session.
''' </summary>
Public Class upgrades_step1_aspx
    Inherits Global.upgrades_step1
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared, so it is set once per application domain by the first instance; every later instance
    ''' skips the resource read and the dependency list and reuses the two shared fields below.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Handle to the page's string resource, read once in the constructor and shared by all
    ''' instances; FrameworkInitialize points each new page at it, and __RenderRadCodeBlock1 copies
    ''' byte ranges out of it while rendering.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped list of the markup and code-behind paths, built once and attached to every instance
    ''' in FrameworkInitialize through AddWrappedFileDependencies.
    ''' </summary>
    Private Shared __fileDependencies As Object
    ''' <summary>
    ''' These three shared MethodInfo fields are filled when the class is first used, each by a
    ''' separate lookup through __PageInspector_LoadHelper; any of them can stay Nothing, and the
    ''' three wrapper methods below check for that before invoking.
    ''' </summary>
    Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")
    Private Shared __PageInspector_BeginRenderTracingMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("BeginRenderTracing")
    Private Shared __PageInspector_EndRenderTracingMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("EndRenderTracing")

    <DebuggerNonUserCode()>
    Public Sub New()
        ' The app-relative path is set before the first-instance block because ReadStringResource
        ' and the dependency list belong to this page path, and the framework uses the same value
        ' to resolve "~" URLs for the controls built later.
        Me.AppRelativeVirtualPath = "~/upgrades/step1.aspx"
        ' The check and the assignment at the end of the block are separate steps on a shared
        ' field, so two first requests arriving together can both run the block; it only reads and
        ' assigns, so doing it twice gives the same result.
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            ' VB array bounds are inclusive, so dependencies(1) declares two elements, indexes 0
            ' and 1, one for the markup path and one for the code-behind path.
            Dim dependencies(1) As String
            dependencies(0) = "~/upgrades/step1.aspx"
            dependencies(1) = "~/upgrades/step1.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' Server.ScriptTimeout is in seconds. 30,000,000 s is about 347 days (30,000,000 /
        ' 86,400). The framework applies this value only when compilation debug mode is off. It
        ' is set in the constructor, so it covers every request this page serves, including each
        ' partial-page postback, until Page_Load lowers it to 3600 s, one hour.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False switches off automatic binding of handlers by name, so a method called
    ''' Page_Load is not run just because of its name; page events reach the base class only through
    ''' explicit Handles clauses or AddHandler.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Type.GetType is called with throwOnError False, so a missing assembly or type yields Nothing
    ''' instead of an exception and every trace call becomes a no-op; ignoreCase False demands an
    ''' exact type name. GetMethod looks up a public method by name and returns Nothing when none
    ''' exists.
    ''' </summary>
    Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo
        Dim helperType As System.Type = System.Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
        If helperType IsNot Nothing Then
            Return helperType.GetMethod(helperName)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Invokes the static trace method with no target object; the parameters array is passed
    ''' unchanged, so its length and element types must match the helper's signature or Invoke
    ''' throws at run time. Each builder calls this after configuring its control so the helper sees
    ''' the finished control.
    ''' </summary>
    Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
        If __PageInspector_SetTraceDataMethod IsNot Nothing Then
            __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
        End If
    End Sub

    ''' <summary>
    ''' Opens a traced range on the writer before a chunk of output; __RenderRadCodeBlock1 pairs
    ''' every call with __PageInspector_EndRenderTracing so the begin and end calls nest correctly
    ''' around each written piece.
    ''' </summary>
    Private Sub __PageInspector_BeginRenderTracing(ByVal parameters As Object())
        If __PageInspector_BeginRenderTracingMethod IsNot Nothing Then
            __PageInspector_BeginRenderTracingMethod.Invoke(Nothing, parameters)
        End If
    End Sub

    ''' <summary>
    ''' Closes the range opened by the matching begin call; it receives only the writer, so begin
    ''' and end must stay strictly paired in the render delegate.
    ''' </summary>
    Private Sub __PageInspector_EndRenderTracing(ByVal parameters As Object())
        If __PageInspector_EndRenderTracingMethod IsNot Nothing Then
            __PageInspector_EndRenderTracingMethod.Invoke(Nothing, parameters)
        End If
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As LiteralControl
        ' Opens the html element; the matching closing tag is written by
        ' __BuildControl__control85, the last child added in __BuildControlTree, so both literals
        ' must keep their first and last positions.
        Dim ctrl As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 212, 68, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlLink
        Dim ctrl As New HtmlLink()
        ' An HtmlLink resolves an app-relative "~/" Href to a client URL when it renders, so the
        ' stylesheet is found whatever virtual directory the application runs under.
        ctrl.Href = "~/App_Themes/stylesheet-8000.css"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 316, 81, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As LiteralControl
        ' Literal text is written verbatim and never URL-resolved, so these script paths start at
        ' the site root and not at the application root; the browser runs the scripts in the order
        ' listed, the jQuery file first.
        Dim ctrl As New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-3.4.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8806.min.js""></script>" & vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 397, 171, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlTitle
        ' Created without text; an HtmlTitle inside a server-side head renders a title element,
        ' and any text set on Page.Title or on this control during the request appears there.
        Dim ctrl As New HtmlTitle()
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 568, 15, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllitHead() As Literal
        Dim ctrl As New Literal()
        ' The base-class field is assigned before the ID so that server code can reach the control
        ' directly; its Text starts empty, so it writes nothing into the head unless code sets it
        ' during the request.
        litHead = ctrl
        ctrl.ID = "litHead"
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 585, 43, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As LiteralControl
        ' Page-level CSS placed after litHead, so rules here come later in the head than anything
        ' litHead injects and the stylesheet linked above; the overflow rule for html, body and
        ' form works together with the absolute position given to the outer table in
        ' __BuildControl__control49.
        Dim ctrl As New LiteralControl(vbCrLf &
            "    <style type=""text/css"">" & vbCrLf &
            "        .style2" & vbCrLf &
            "        {" & vbCrLf &
            "            width: 120px;" & vbCrLf &
            "            height: 25px;" & vbCrLf &
            "        }" & vbCrLf &
            "        .style3" & vbCrLf &
            "        {" & vbCrLf &
            "            width: 10px;" & vbCrLf &
            "        }" & vbCrLf &
            "        .style5" & vbCrLf &
            "        {" & vbCrLf &
            "            width: 39px;" & vbCrLf &
            "        }" & vbCrLf &
            "        .style6" & vbCrLf &
            "        {" & vbCrLf &
            "            width: 350px;" & vbCrLf &
            "            vertical-align: top;" & vbCrLf &
            "        }" & vbCrLf &
            "        html,body,form " & vbCrLf &
            "        { " & vbCrLf &
            "        " & vbTab & "/* We need to change the autoflow here compare to stylesheet-7000.css as we are using a table to wrap all content so the Password Strength image will scroll with the page. " & vbCrLf &
            "               To ensure the image scrolls we need 'position: absolute' on the wrapping table */" & vbCrLf &
            vbTab & "        overflow: auto; " & vbCrLf &
            "        }" & vbCrLf &
            "        td {" & vbCrLf &
            "            vertical-align: top;" & vbCrLf &
            "            line-height: 25px;" & vbCrLf &
            "        }" & vbCrLf &
            "    </style>" & vbCrLf)
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 628, 815, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlHead1() As HtmlHead
        ' The head is a server control, which is required for Header and Title access from code;
        ' its five children render inside it in the order added: stylesheet link, script tags,
        ' title, litHead, then the style block.
        Dim ctrl As New HtmlHead("head")
        Head1 = ctrl
        ctrl.ID = "Head1"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control3())
        parser.AddParsedSubObject(__BuildControl__control4())
        parser.AddParsedSubObject(__BuildControl__control5())
        parser.AddParsedSubObject(__BuildControllitHead())
        parser.AddParsedSubObject(__BuildControl__control6())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 280, 1170, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As LiteralControl
        ' Opens the body element; the closing body tag is written in __BuildControl__control85
        ' after the form.
        Dim ctrl As New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1450, 14, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "     ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1496, 7, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadScriptManager1() As Telerik.Web.UI.RadScriptManager
        ' The script manager is added as the first control inside the form, ahead of the code
        ' block, the AJAX manager and the AJAX panel, which all depend on a script manager being
        ' present on the page.
        Dim ctrl As New Telerik.Web.UI.RadScriptManager()
        RadScriptManager1 = ctrl
        ctrl.ID = "RadScriptManager1"
        ' The value is in seconds: 3600 s is one hour, the same span as the page AsyncTimeout of
        ' "01:00:00" set in __BuildControlTree, so a partial postback may run for up to an hour
        ' before the client gives up on it.
        ctrl.AsyncPostBackTimeout = 3600
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1503, 119, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control9() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "     ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1622, 7, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
        ' The code block holds no child controls; its whole output comes from the render delegate
        ' assigned below, so changing the script it emits means changing the string resource and
        ' the offsets in __RenderRadCodeBlock1 together.
        Dim ctrl As New Telerik.Web.UI.RadCodeBlock()
        RadCodeBlock1 = ctrl
        ctrl.ID = "RadCodeBlock1"
        ' SetRenderMethodDelegate replaces child rendering with __RenderRadCodeBlock1, which the
        ' framework calls with the writer and the code block itself as parameterContainer.
        ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderRadCodeBlock1))
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1629, 4789, False})
        Return ctrl
    End Function

    ''' <summary>
    ''' Writes three pieces in a row: resource bytes from offset 0 for 4182 bytes, then the client
    ''' id of UpgradeValid, then 502 bytes starting at offset 4182. The second range starts where
    ''' the first ends, 0 + 4182 = 4182, so together they cover bytes 0 to 4683 of the resource,
    ''' 4684 bytes, with the id inserted at the seam.
    ''' </summary>
    Private Sub __RenderRadCodeBlock1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        Me.__PageInspector_BeginRenderTracing(New Object() {__w, "/Passwordstate8/upgrades/step1.aspx", 1685, 4182, True})
        ' Reads from the resource registered by SetStringResourcePointer in FrameworkInitialize,
        ' which must run before rendering; the final True argument is the flag that marks the
        ' range as ASCII-only.
        Me.WriteUTF8ResourceString(__w, 0, 4182, True)
        Me.__PageInspector_EndRenderTracing(New Object() {__w})
        Me.__PageInspector_BeginRenderTracing(New Object() {__w, "/Passwordstate8/upgrades/step1.aspx", 5867, 26, False})
        ' ClientID is computed at render time from the control's ID and its naming containers, so
        ' the id written into the client script follows any rename of UpgradeValid without
        ' touching the resource text.
        __w.Write(UpgradeValid.ClientID)
        Me.__PageInspector_EndRenderTracing(New Object() {__w})
        Me.__PageInspector_BeginRenderTracing(New Object() {__w, "/Passwordstate8/upgrades/step1.aspx", 5893, 502, True})
        ' Must use exactly the end offset of the first range; a different offset or size would cut
        ' or duplicate bytes of the client script around the inserted id.
        Me.WriteUTF8ResourceString(__w, 4182, 502, True)
        Me.__PageInspector_EndRenderTracing(New Object() {__w})
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control10() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "     ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 6418, 7, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control14() As Telerik.Web.UI.AjaxUpdatedControl
        ' Names the control to refresh by its server ID string, which the AJAX manager resolves at
        ' run time; renaming StatusLabel requires changing every one of these strings too.
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control15() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control13(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        ' Fills the updated-controls collection of one setting; every setting gets its own fresh
        ' AjaxUpdatedControl objects instead of sharing instances across settings.
        __ctrl.Add(__BuildControl__control14())
        __ctrl.Add(__BuildControl__control15())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control12() As Telerik.Web.UI.AjaxSetting
        ' A postback raised by StartUpgradeButton is turned into a partial update that refreshes
        ' StatusLabel and UpgradeValid; the same two targets repeat in each of the nine settings
        ' below.
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ctrl.AjaxControlID = "StartUpgradeButton"
        __BuildControl__control13(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control18() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control19() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control17(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control18())
        __ctrl.Add(__BuildControl__control19())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control16() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' StopWindowsServiceButton is hidden with display: none, so its postback has to be raised
        ' from client code; this setting still routes that postback through the AJAX manager so
        ' only the two targets are redrawn.
        ctrl.AjaxControlID = "StopWindowsServiceButton"
        __BuildControl__control17(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control22() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control23() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control21(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control22())
        __ctrl.Add(__BuildControl__control23())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control20() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' Same pair of targets for DownloadButton; because UpgradeValid is refreshed after every
        ' step, the client script whose text includes its client id can read the value the server
        ' left in it.
        ctrl.AjaxControlID = "DownloadButton"
        __BuildControl__control21(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control26() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control27() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control25(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control26())
        __ctrl.Add(__BuildControl__control27())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control24() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' The setting for ExtractBuildButton mirrors the others; adding another hidden step button
        ' would need its own AjaxSetting with the same two updated controls to behave the same
        ' way.
        ctrl.AjaxControlID = "ExtractBuildButton"
        __BuildControl__control25(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control30() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control31() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control29(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control30())
        __ctrl.Add(__BuildControl__control31())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control28() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' Setting for DeleteOldBuildButton; AjaxControlID is matched against the server ID, not
        ' the client id, so it must equal the ID assigned in __BuildControlDeleteOldBuildButton.
        ctrl.AjaxControlID = "DeleteOldBuildButton"
        __BuildControl__control29(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control34() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control35() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control33(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control34())
        __ctrl.Add(__BuildControl__control35())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control32() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' Setting for CopyNewBuildButton, refreshing the same status label and hidden result box.
        ctrl.AjaxControlID = "CopyNewBuildButton"
        __BuildControl__control33(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control38() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control39() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control37(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control38())
        __ctrl.Add(__BuildControl__control39())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control36() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' Setting for BackupWebButton; its ID string must match the one assigned in
        ' __BuildControlBackupWebButton.
        ctrl.AjaxControlID = "BackupWebButton"
        __BuildControl__control37(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control42() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control43() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control41(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control42())
        __ctrl.Add(__BuildControl__control43())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control40() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' Setting for BackupDBButton; without it, a postback from that button would not be turned
        ' into a partial update of these two controls.
        ctrl.AjaxControlID = "BackupDBButton"
        __BuildControl__control41(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control46() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "StatusLabel"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control47() As Telerik.Web.UI.AjaxUpdatedControl
        Dim ctrl As New Telerik.Web.UI.AjaxUpdatedControl()
        ctrl.ControlID = "UpgradeValid"
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control45(ByVal __ctrl As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        __ctrl.Add(__BuildControl__control46())
        __ctrl.Add(__BuildControl__control47())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control44() As Telerik.Web.UI.AjaxSetting
        Dim ctrl As New Telerik.Web.UI.AjaxSetting()
        ' Setting for RemoveOldFilesButton, the last of the nine settings added in
        ' __BuildControl__control11.
        ctrl.AjaxControlID = "RemoveOldFilesButton"
        __BuildControl__control45(ctrl.UpdatedControls)
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control11(ByVal __ctrl As Telerik.Web.UI.AjaxSettingsCollection)
        ' Adds all nine settings in one pass; each one pairs a button ID with StatusLabel and
        ' UpgradeValid, and the order of the settings does not change which controls a given
        ' button refreshes.
        __ctrl.Add(__BuildControl__control12())
        __ctrl.Add(__BuildControl__control16())
        __ctrl.Add(__BuildControl__control20())
        __ctrl.Add(__BuildControl__control24())
        __ctrl.Add(__BuildControl__control28())
        __ctrl.Add(__BuildControl__control32())
        __ctrl.Add(__BuildControl__control36())
        __ctrl.Add(__BuildControl__control40())
        __ctrl.Add(__BuildControl__control44())
    End Sub

    ''' <summary>
    ''' Receives the client-event collection but sets nothing on it, so the AJAX manager keeps its
    ''' default client-side event handling.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control48(ByVal __ctrl As Telerik.Web.UI.AjaxClientEvents)
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
        Dim ctrl As New Telerik.Web.UI.RadAjaxManager()
        RadAjaxManager1 = ctrl
        ' Applying the stylesheet skin before any other property means the values set below take
        ' precedence over skin values, since later assignments overwrite them; the same order is
        ' kept in every builder that calls ApplyStyleSheetSkin.
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "RadAjaxManager1"
        ' Set through IAttributeAccessor rather than a typed property, so "3600" is stored as a
        ' plain string in the control's attribute collection; the one-hour limits that are applied
        ' as typed values are on RadScriptManager1 and on the page's AsyncTimeout.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
        __BuildControl__control11(ctrl.AjaxSettings)
        __BuildControl__control48(ctrl.ClientEvents)
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 6425, 3159, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control49() As LiteralControl
        ' Opens a table, row, cell and the outerPageContainer div that stay open across the AJAX
        ' panel and are closed in __BuildControl__control69; the absolute position on this table
        ' is what the overflow rule in the head style block depends on.
        Dim ctrl As New LiteralControl(vbCrLf & "    <table cellpadding=""0"" cellspacing=""0"" border=""0"" style=""width: 1200px; position: absolute;"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td valign=""top"">" & vbCrLf & vbCrLf & "          <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "          ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 9584, 218, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control50() As LiteralControl
        ' Opens innerPageContainer, paddingContainer and the title div; the title div is closed by
        ' the text in __BuildControl__control51, with Image2 between the two, so these three
        ' controls must stay adjacent and in this order.
        Dim ctrl As New LiteralControl(vbCrLf & "            <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "                <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "             <div class=""title"">")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 9902, 201, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlImage2() As Image
        Dim ctrl As New Image()
        Image2 = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "Image2"
        ' The "~/" image URL is resolved against the application root when the Image control
        ' renders, unlike the literal script paths in the head.
        ctrl.ImageUrl = "~/images/black-upgrade-16.png"
        ctrl.ImageAlign = ImageAlign.Baseline
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10103, 103, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control51() As LiteralControl
        ' Starts with the text that closes the title div opened in __BuildControl__control50;
        ' &nbsp; keeps the gap after the icon, which ordinary spaces at the start of the text
        ' would lose to HTML whitespace collapsing.
        Dim ctrl As New LiteralControl("&nbsp;Step 1 - Upgrade the Web Files</div>" & vbCrLf & "        <div class=""line"" style=""width: 280px;""></div>  " & vbCrLf & vbCrLf & "            To begin an upgrade of Passwordstate, please click on the Start Upgrade button below." & vbCrLf & "            <br />" & vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10206, 235, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control52() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "                ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10507, 18, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlImage1() As Image
        Dim ctrl As New Image()
        Image1 = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "Image1"
        ctrl.ImageUrl = "~/images/red-info-16.png"
        ctrl.ImageAlign = ImageAlign.AbsBottom
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10525, 99, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control53() As LiteralControl
        ' The message text begins after Image1 inside HAInstanceDiv; both sit in the div, so
        ' hiding the div hides the icon and the text together.
        Dim ctrl As New LiteralControl(vbCrLf & "                &nbsp;As this is either the High Availability Instance of Passwordstate, or the secondary 'Active' node, no backups of web files or database will occur - the Primary Instance upgrade will take care of this." & vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10624, 238, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlHAInstanceDiv() As HtmlGenericControl
        ' A server-side div, so code can show or hide the whole notice through the HAInstanceDiv
        ' field; the style attribute passes straight through to the rendered element.
        Dim ctrl As New HtmlGenericControl("div")
        HAInstanceDiv = ctrl
        ctrl.ID = "HAInstanceDiv"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "padding-top: 10px;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control52())
        parser.AddParsedSubObject(__BuildControlImage1())
        parser.AddParsedSubObject(__BuildControl__control53())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10441, 427, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control54() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10868, 14, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlImage3() As Image
        Dim ctrl As New Image()
        Image3 = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "Image3"
        ctrl.ImageUrl = "~/images/red-info-16.png"
        ctrl.ImageAlign = ImageAlign.AbsMiddle
        ' The reminder icon is aligned to the middle of the line, while Image1 in the notice above
        ' uses bottom alignment.
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10882, 99, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control55() As LiteralControl
        ' The trailing double break separates the reminder from the tab strip added next in
        ' MainPanel.
        Dim ctrl As New LiteralControl("&nbsp;Reminder: Once processing has completed, you will be automatically logged out of Passwordstate, in which time you simply log back in." & vbCrLf & "            <br /><br />" & vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 10981, 179, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control57() As Telerik.Web.UI.RadTab
        Dim ctrl As New Telerik.Web.UI.RadTab()
        ' The single tab is created without an ID and added through __BuildControl__control56, so
        ' code reaches it only through RadTabStrip1.Tabs.
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.Text = "Step 1 - Upgrade the Web Files"
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11386, 71, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control56(ByVal __ctrl As Telerik.Web.UI.RadTabCollection)
        __ctrl.Add(__BuildControl__control57())
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadTabStrip1() As Telerik.Web.UI.RadTabStrip
        Dim ctrl As New Telerik.Web.UI.RadTabStrip()
        RadTabStrip1 = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "RadTabStrip1"
        ctrl.Orientation = Telerik.Web.UI.TabStripOrientation.HorizontalTop
        ' The tab strip is linked to its multipage by the string "RadMultiPage1", resolved by ID
        ' at run time; renaming the multipage's ID means changing this value as well.
        ctrl.SelectedIndex = 1
        ctrl.MultiPageID = "RadMultiPage1"
        ctrl.Skin = "Metro"
        ctrl.CausesValidation = False
        ' 822 pixels, two more than the 820-pixel width of RadMultiPage1 and one less than the
        ' 823-pixel status table below, so these three widths line up closely and should be
        ' changed together.
        ctrl.Width = New Unit(822.0R, UnitType.Pixel)
        __BuildControl__control56(ctrl.Tabs)
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11160, 358, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control58() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "             <!-- no spaces between the tabstrip and multipage, in order to remove unnecessary whitespace -->" & vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11518, 125, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control59() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "               " & vbCrLf & "                <!-- Beginning of Backup Now Tab -->" & vbCrLf & "                ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11767, 89, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control60() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "                    <div style=""padding: 10px;"">" & vbCrLf & vbCrLf & "                        Progress of the upgrade will be logged below.<br />" & vbCrLf & vbCrLf & "                        <strong>Upgrade Progress</strong><br />" & vbCrLf & "                        ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11965, 222, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlUpgradeProgress() As TextBox
        ' The progress log is a multi-line text box, rendered as a textarea, so its content is
        ' posted back with the form.
        Dim ctrl As New TextBox()
        UpgradeProgress = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "UpgradeProgress"
        ctrl.Width = New Unit(760.0R, UnitType.Pixel)
        ' Fixed pixel size: 14 rows at the 20-pixel line height set below give 14 × 20 = 280
        ' pixels of text, which fits inside the 290-pixel height with 10 pixels to spare.
        ctrl.Height = New Unit(290.0R, UnitType.Pixel)
        ctrl.TextMode = TextBoxMode.MultiLine
        ctrl.Rows = 14
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "line-height: 20px;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12187, 181, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control61() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & vbCrLf & "                </div>" & vbCrLf & "                ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12368, 44, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlUpgradePage() As Telerik.Web.UI.RadPageView
        ' The only page view of the multipage, marked Selected and matching SelectedIndex 0 on
        ' RadMultiPage1; its three children are the heading text, the progress box and the closing
        ' div.
        Dim ctrl As New Telerik.Web.UI.RadPageView()
        UpgradePage = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "UpgradePage"
        ctrl.Selected = True
        ctrl.BackColor = System.Drawing.Color.White
        ' The z-index is passed as an inline style attribute, alongside the white background set
        ' through BackColor above.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "z-index: 100;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control60())
        parser.AddParsedSubObject(__BuildControlUpgradeProgress())
        parser.AddParsedSubObject(__BuildControl__control61())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11856, 578, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control62() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "                <!-- End of Backup Now Tab -->" & vbCrLf & vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12434, 64, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlRadMultiPage1() As Telerik.Web.UI.RadMultiPage
        ' Holds one page view wrapped by two literals; the literal children add only whitespace
        ' and HTML comments and take no part in page selection.
        Dim ctrl As New Telerik.Web.UI.RadMultiPage()
        RadMultiPage1 = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "RadMultiPage1"
        ctrl.SelectedIndex = 0
        ctrl.Width = New Unit(820.0R, UnitType.Pixel)
        ctrl.Height = New Unit(380.0R, UnitType.Pixel)
        ctrl.CssClass = "multiPage"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control59())
        parser.AddParsedSubObject(__BuildControlUpgradePage())
        parser.AddParsedSubObject(__BuildControl__control62())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 11643, 878, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control63() As LiteralControl
        ' Opens a table for the status row and the first cell, which holds StatusLabel and
        ' loadingImage1; the table is closed in __BuildControl__control68.
        Dim ctrl As New LiteralControl(vbCrLf & "                      " & vbCrLf & "        " & vbCrLf & "            <table cellpadding=""0"" cellspacing=""0"" border=""0"" style=""width: 823px; padding-top: 5px;"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td>" & vbCrLf & "                        ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12521, 212, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlStatusLabel() As Label
        Dim ctrl As New Label()
        StatusLabel = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "StatusLabel"
        ' ChrW(160) is a non-breaking space, so the gap after "Status:" survives HTML whitespace
        ' collapsing; StatusLabel is one of the two targets of every AJAX setting, so partial
        ' updates redraw this text.
        ctrl.Text = "Status:" & ChrW(160)
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "float: left;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12733, 97, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlloadingImage1() As Image
        Dim ctrl As New Image()
        loadingImage1 = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "loadingImage1"
        ctrl.ImageUrl = "~/images/loading.gif"
        ctrl.CssClass = ""
        ' Hidden with display: none at first, so it shows only if client script changes its style;
        ' the empty CssClass means no class attribute is written.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none; padding-left: 10px; padding-top: 4px;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12830, 152, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control64() As LiteralControl
        ' Closes the status cell and opens a right-aligned cell for the two action links.
        Dim ctrl As New LiteralControl(vbCrLf & "                    </td>" & vbCrLf & "                    <td align=""right"">" & vbCrLf & "                    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 12982, 89, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control65() As LiteralControl
        Dim ctrl As New LiteralControl("Cancel")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13164, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlCancelButton() As LinkButton
        ' CausesValidation False means a click posts back without running any page validators.
        Dim ctrl As New LinkButton()
        CancelButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "CancelButton"
        ctrl.CssClass = "stLink2"
        ctrl.CausesValidation = False
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control65())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13071, 116, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control66() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "                    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13187, 22, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control67() As LiteralControl
        Dim ctrl As New LiteralControl("Start Upgrade")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13335, 13, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlStartUpgradeButton() As LinkButton
        Dim ctrl As New LinkButton()
        StartUpgradeButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "StartUpgradeButton"
        ctrl.CssClass = "stLink2"
        ' Returning false from the client click handler cancels the link's own postback, so a
        ' click runs stopWindowsService in the browser and the server click event of this button
        ' is not raised by it.
        ctrl.OnClientClick = "stopWindowsService(); return false;"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control67())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13209, 156, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control68() As LiteralControl
        ' Closes the status table, then paddingContainer and innerPageContainer opened in
        ' __BuildControl__control50, so every tag opened inside MainPanel is also closed inside
        ' it.
        Dim ctrl As New LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "            </div>" & vbCrLf & "                </div>" & vbCrLf & "            ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13365, 108, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlMainPanel() As Telerik.Web.UI.RadAjaxPanel
        ' The AJAX panel wraps all visible content from the title to the action links; 100 percent
        ' width and height make it fill its containing element.
        Dim ctrl As New Telerik.Web.UI.RadAjaxPanel()
        MainPanel = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "MainPanel"
        ctrl.Width = New Unit(100.0R, UnitType.Percentage)
        ctrl.Height = New Unit(100.0R, UnitType.Percentage)
        ctrl.CssClass = "mainPanel"
        Dim parser As IParserAccessor = ctrl
        ' The children are appended in render order; literals such as __BuildControl__control50
        ' and __BuildControl__control68 open and close HTML tags across several controls, so
        ' adding or moving a child must keep the tags balanced.
        parser.AddParsedSubObject(__BuildControl__control50())
        parser.AddParsedSubObject(__BuildControlImage2())
        parser.AddParsedSubObject(__BuildControl__control51())
        parser.AddParsedSubObject(__BuildControlHAInstanceDiv())
        parser.AddParsedSubObject(__BuildControl__control54())
        parser.AddParsedSubObject(__BuildControlImage3())
        parser.AddParsedSubObject(__BuildControl__control55())
        parser.AddParsedSubObject(__BuildControlRadTabStrip1())
        parser.AddParsedSubObject(__BuildControl__control58())
        parser.AddParsedSubObject(__BuildControlRadMultiPage1())
        parser.AddParsedSubObject(__BuildControl__control63())
        parser.AddParsedSubObject(__BuildControlStatusLabel())
        parser.AddParsedSubObject(__BuildControlloadingImage1())
        parser.AddParsedSubObject(__BuildControl__control64())
        parser.AddParsedSubObject(__BuildControlCancelButton())
        parser.AddParsedSubObject(__BuildControl__control66())
        parser.AddParsedSubObject(__BuildControlStartUpgradeButton())
        parser.AddParsedSubObject(__BuildControl__control68())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 9802, 3694, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control69() As LiteralControl
        ' Closes outerPageContainer and the table, row and cell opened in
        ' __BuildControl__control49, after MainPanel has rendered.
        Dim ctrl As New LiteralControl(vbCrLf & "            </div>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    </table>" & vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13496, 66, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBackupFilePath() As TextBox
        Dim ctrl As New TextBox()
        BackupFilePath = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "BackupFilePath"
        ' Hidden only by CSS, not by Visible = False, so the input is still rendered and its value
        ' is posted with the form; the other hidden text boxes below follow the same rule.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13562, 85, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control70() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13647, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBackupsToKeep() As TextBox
        Dim ctrl As New TextBox()
        BackupsToKeep = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "BackupsToKeep"
        ' Another CSS-hidden text box, rendered and posted like BackupFilePath so both server and
        ' client code can read its value.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13653, 84, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control71() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13737, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBackupUserName() As TextBox
        Dim ctrl As New TextBox()
        BackupUserName = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "BackupUserName"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13743, 85, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control72() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13828, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBackupFileName() As TextBox
        Dim ctrl As New TextBox()
        BackupFileName = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "BackupFileName"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13834, 85, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control73() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13919, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlExcludeDBBackup() As TextBox
        Dim ctrl As New TextBox()
        ExcludeDBBackup = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "ExcludeDBBackup"
        ' Rendered as an ordinary input with display: none, so its value travels with every
        ' postback, partial ones included.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 13925, 86, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control74() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14011, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlPerformBackupBeforeUpgrade() As TextBox
        Dim ctrl As New TextBox()
        PerformBackupBeforeUpgrade = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "PerformBackupBeforeUpgrade"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14017, 97, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control75() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14114, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlDownloadButton() As LinkButton
        Dim ctrl As New LinkButton()
        DownloadButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "DownloadButton"
        ' The hidden step buttons are rendered with display: none, so a user cannot click them;
        ' their postbacks have to come from client code, and each has an AJAX setting in
        ' __BuildControl__control11.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14120, 91, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control76() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14211, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlExtractBuildButton() As LinkButton
        Dim ctrl As New LinkButton()
        ExtractBuildButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "ExtractBuildButton"
        ' Same pattern as DownloadButton: hidden by style, still rendered, and listed in the AJAX
        ' settings under its ID.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14217, 95, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control77() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14312, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBackupWebButton() As LinkButton
        Dim ctrl As New LinkButton()
        BackupWebButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "BackupWebButton"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14318, 92, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control78() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14410, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlBackupDBButton() As LinkButton
        Dim ctrl As New LinkButton()
        BackupDBButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "BackupDBButton"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14416, 91, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control79() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14507, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlRemoveOldFilesButton() As LinkButton
        Dim ctrl As New LinkButton()
        RemoveOldFilesButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "RemoveOldFilesButton"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14513, 97, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control80() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14610, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlDeleteOldBuildButton() As LinkButton
        Dim ctrl As New LinkButton()
        DeleteOldBuildButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "DeleteOldBuildButton"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14616, 97, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control81() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14713, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlCopyNewBuildButton() As LinkButton
        Dim ctrl As New LinkButton()
        CopyNewBuildButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "CopyNewBuildButton"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14719, 95, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control82() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14814, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlStopWindowsServiceButton() As LinkButton
        Dim ctrl As New LinkButton()
        StopWindowsServiceButton = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "StopWindowsServiceButton"
        ' The StopWindowsServiceButton ID appears both here and in __BuildControl__control16; the
        ' two strings must match for its postback to be handled as a partial update.
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14820, 101, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control83() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14921, 6, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlUpgradeValid() As TextBox
        Dim ctrl As New TextBox()
        UpgradeValid = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "UpgradeValid"
        ' Starts with the text "OK" on every full page load; it is refreshed by every AJAX
        ' setting, and its client id is written into the code block script.
        ctrl.Text = "OK"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 14927, 93, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control84() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "    " & vbCrLf & "    ")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 15020, 12, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlform1() As HtmlForm
        ' The form holds the script manager, the code block, the AJAX manager, the visible panel
        ' and then all hidden inputs and buttons; keeping the hidden controls inside the form is
        ' what makes their values post back.
        Dim ctrl As New HtmlForm()
        form1 = ctrl
        ctrl.ID = "form1"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(__BuildControl__control8())
        parser.AddParsedSubObject(__BuildControlRadScriptManager1())
        parser.AddParsedSubObject(__BuildControl__control9())
        parser.AddParsedSubObject(__BuildControlRadCodeBlock1())
        parser.AddParsedSubObject(__BuildControl__control10())
        parser.AddParsedSubObject(__BuildControlRadAjaxManager1())
        parser.AddParsedSubObject(__BuildControl__control49())
        parser.AddParsedSubObject(__BuildControlMainPanel())
        parser.AddParsedSubObject(__BuildControl__control69())
        parser.AddParsedSubObject(__BuildControlBackupFilePath())
        parser.AddParsedSubObject(__BuildControl__control70())
        parser.AddParsedSubObject(__BuildControlBackupsToKeep())
        parser.AddParsedSubObject(__BuildControl__control71())
        parser.AddParsedSubObject(__BuildControlBackupUserName())
        parser.AddParsedSubObject(__BuildControl__control72())
        parser.AddParsedSubObject(__BuildControlBackupFileName())
        parser.AddParsedSubObject(__BuildControl__control73())
        parser.AddParsedSubObject(__BuildControlExcludeDBBackup())
        parser.AddParsedSubObject(__BuildControl__control74())
        parser.AddParsedSubObject(__BuildControlPerformBackupBeforeUpgrade())
        parser.AddParsedSubObject(__BuildControl__control75())
        parser.AddParsedSubObject(__BuildControlDownloadButton())
        parser.AddParsedSubObject(__BuildControl__control76())
        parser.AddParsedSubObject(__BuildControlExtractBuildButton())
        parser.AddParsedSubObject(__BuildControl__control77())
        parser.AddParsedSubObject(__BuildControlBackupWebButton())
        parser.AddParsedSubObject(__BuildControl__control78())
        parser.AddParsedSubObject(__BuildControlBackupDBButton())
        parser.AddParsedSubObject(__BuildControl__control79())
        parser.AddParsedSubObject(__BuildControlRemoveOldFilesButton())
        parser.AddParsedSubObject(__BuildControl__control80())
        parser.AddParsedSubObject(__BuildControlDeleteOldBuildButton())
        parser.AddParsedSubObject(__BuildControl__control81())
        parser.AddParsedSubObject(__BuildControlCopyNewBuildButton())
        parser.AddParsedSubObject(__BuildControl__control82())
        parser.AddParsedSubObject(__BuildControlStopWindowsServiceButton())
        parser.AddParsedSubObject(__BuildControl__control83())
        parser.AddParsedSubObject(__BuildControlUpgradeValid())
        parser.AddParsedSubObject(__BuildControl__control84())
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1464, 13575, False})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control85() As LiteralControl
        Dim ctrl As New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>")
        Me.__PageInspector_SetTraceData(New Object() {ctrl, Nothing, 15039, 18, True})
        Return ctrl
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As upgrades_step1_aspx)
        ' One hour, parsed from hours:minutes:seconds, the time the page allows for asynchronous
        ' tasks, matching the 3600-second AJAX timeout on RadScriptManager1.
        __ctrl.AsyncTimeout = TimeSpan.Parse("01:00:00")
        ' Always encrypts view state for every request, whether or not any control asks for
        ' encryption.
        __ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
        ' Culture is set before any child control is built, so culture-dependent formatting during
        ' construction and rendering uses it.
        Me.InitializeCulture()
        Dim parser As IParserAccessor = __ctrl
        ' Five top-level children in order: the doctype and html opening, the head, the body
        ' opening, the form, and the closing body and html tags.
        parser.AddParsedSubObject(__BuildControl__control2())
        parser.AddParsedSubObject(__BuildControlHead1())
        parser.AddParsedSubObject(__BuildControl__control7())
        parser.AddParsedSubObject(__BuildControlform1())
        parser.AddParsedSubObject(__BuildControl__control85())
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        ' The base initialization runs first, then the string resource pointer, then the control
        ' tree, so every control exists before the dependencies are attached and before any later
        ' page event.
        MyBase.FrameworkInitialize()
        ' Must be set before rendering, because WriteUTF8ResourceString in __RenderRadCodeBlock1
        ' reads byte ranges from the resource registered here, starting at offset 0.
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        ' Attaches the two paths gathered in the constructor to this instance as file
        ' dependencies, so cached responses for this page are tied to both the markup and the
        ' code-behind.
        Me.AddWrappedFileDependencies(__fileDependencies)
        ' Request validation is switched on for this page. It is lazy: it runs when a request
        ' collection is first read, and any posted field that looks like markup then throws. The
        ' progress log is posted back with the form too, so its text must not look like markup.
        Me.Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        ' A fixed value the framework takes into account when protecting this page type's view
        ' state, so view state posted back must have come from a page reporting the same hash.
        Return 1628233860
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Delegates request handling to the base page unchanged; the override adds no behavior of
        ' its own.
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
