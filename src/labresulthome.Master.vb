' Code-behind for the lab result module's master page, which sets up session lab context and
' builds the shared page chrome on each request. Page_Load stores the lab outlet and its bill
' counter in session, then on first load only fills the date range, hospital header, side menu and
' top menu. The session values HoCode, UserCode and UserName feed every menu query, so they must
' be present before the page loads. The side menu and top menu are rendered as raw HTML strings
' into server-side divs. The two pending-list buttons are shown or hidden on every request,
' postbacks included, from the user's sub-menu rights.
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class LR_LabResultHomeMaster
    Inherits System.Web.UI.MasterPage

    Protected WithEvents Masterhead As System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents ScriptManager_Master1 As System.Web.UI.ScriptManager
    Protected WithEvents alert1 As ASP.uicomponents_alerts_ascx
    Protected WithEvents hidIndex As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblUserName As System.Web.UI.WebControls.Label
    Protected WithEvents txtPassword As System.Web.UI.HtmlControls.HtmlInputPassword
    Protected WithEvents btnContinue As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents hdnIdleTime As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblHospital As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHospitalAddress As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblModuleTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivTopMenu As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnIPSampleCollection As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnPendingRequisition As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivSampleColSelection As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtFdate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTdate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnshow As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents DivResultEntry As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Doctor code used to mark the active doctor in the doctor chooser; Page_Load fills it from
    ''' Session("DoCode") before FillHospitalInfo reads it.
    ''' </summary>
    Protected WithEvents hdnDocCode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divReportMenuSelector As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Set by Page_Load to "I" or "P" depending on which pending-list button the user has rights
    ''' to.
    ''' </summary>
    Protected WithEvents hdnType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Updatepanel_Master1 As System.Web.UI.UpdatePanel
    Protected WithEvents menuContainer As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ToolBar1 As ASP.uicomponents_toolbar_ascx
    Protected WithEvents DoctorContentPlaceHolder As System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Runs on every request; the outlet and counter lookup runs on postbacks too, while the
    ''' header, menus and dates are built only on first load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim objGen As New GenFunction
        ' Session("HoCode") is read with ToString right after this call, so a request without it
        ' throws a NullReferenceException.
        objGen.CheckSession()

        Dim objLabBLL As New LabResultBLL
        If IsNothing(objLabBLL.GetLabOutLet(Session("HoCode").ToString)) = False Then

            ' LbCode and OutletCode receive the same trimmed outlet code; LoadMenu later reads
            ' LbCode to fetch the lab parameters.
            Session("LbCode") = objLabBLL.GetLabOutLet(Session("HoCode").ToString.Trim).Trim
            Session("OutletCode") = objLabBLL.GetLabOutLet(Session("HoCode").ToString.Trim).Trim
            Dim strOutletCode As String = objLabBLL.GetLabOutLet(Session("HoCode").ToString.Trim).Trim

            Dim MCounters As DataTable = New LabResultBLL().GetBillCounters(Session("HoCode").ToString.Trim)

            If (IsNothing(MCounters) = False) Then
                If MCounters.Rows.Count > 0 Then
                    ' Picks the counter rows whose OU_CODE equals the default outlet; when several
                    ' match, only the first row's LBC_COUNTER is stored.
                    Dim dr() As DataRow = MCounters.Select("[OU_CODE]='" & strOutletCode.Trim & "'")
                    If (IsNothing(dr) = False) Then
                        If dr.Count > 0 Then
                            Session("CounterCode") = dr(0).Item("LBC_COUNTER").ToString
                        Else
                            ' Reached only when counters exist for the hospital but none belong to
                            ' the default outlet; the page still loads, with an error shown client
                            ' side.
                            objGen.RunScript(Me, "ShowError('Error','Failed to load counter against default lab outlet');", True)
                        End If
                    End If
                End If
            End If

        End If
        If Not Page.IsPostBack Then
            Dim Backdays As Integer = objLabBLL.GetLabBackdaysParameter(Session("HoCode"))
            ' The start date is today minus the configured back days, in dd/MM/yyyy with invariant
            ' culture; for example, a Backdays value of 7 gives a date seven days before today,
            ' and 0 gives today.
            txtFdate.Value = DateTime.Now.AddDays(-Backdays).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            txtTdate.Value = DateTime.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)

            ' Keeps a doctor code already posted in the field and falls back to the session doctor
            ' only when it is blank.
            If (hdnDocCode.Value.Trim.Length = 0) Then
                hdnDocCode.Value = Session("DoCode")
            End If

            ' Must run after hdnDocCode is set, because FillHospitalInfo marks the active doctor
            ' from that field.
            FillHospitalInfo()
            LoadMenu()

            LoadTopMenu()
            hidIndex.Value = 0
        End If
        objGen.CheckSession()

        ' Sub-menu rights for the LR module are fetched on every request, so button visibility
        ' follows current rights even on postback.
        Dim dtmenuReports As DataTable = New MenuBLL().GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "S", "")
        If IsNothing(dtmenuReports) = False AndAlso dtmenuReports.Rows.Count > 0 Then
            Dim check As Integer = dtmenuReports.Select("[CMENU_UNIQUEID]='IPCOLLECTION_PENDING_LIST'").Count
            If check > 0 Then
                hdnType.Value = "I"
                btnIPSampleCollection.Visible = True
            Else
                btnIPSampleCollection.Visible = False
            End If
            ' This check runs after the collection check, so a user with both rights ends with
            ' hdnType "P" while both buttons stay visible.
            Dim pChk As Integer = dtmenuReports.Select("[CMENU_UNIQUEID]='PENDING_REQUISITION_LIST'").Count
            If pChk > 0 Then
                hdnType.Value = "P"
                btnPendingRequisition.Visible = True
            Else
                btnPendingRequisition.Visible = False
            End If
        End If


    End Sub
    ''' <summary>
    ''' Fills the header with the hospital name and address, the module title and, for users marked
    ''' to more than one doctor, a doctor-chooser list.
    ''' </summary>
    Private Sub FillHospitalInfo()
        Dim objDocBll As New DoctorBLL
        Dim objDocDto As New DoctorDto
        Dim dt As DataTable

        Dim objHosBLL As New HospitalBLL
        Dim objHosDto As New HospitalDto
        Dim objMultiHosBLL As New MultiHospitalBLL

        Dim objSplcBLL As New SpecialityBLL
        Dim objSplcDto As New SpecialityDto
        Dim objCriteria As New Criteria
        'Get the Hospital Information
        objHosDto = objHosBLL.Retrieve(objCriteria)(0)
        ' The alerts control pings at the hospital's login validity interval.
        alert1.PingInterval = objHosDto.UserLoginValidityIntervel
        If objHosDto.CentralHospital = False Then
            lblHospital.InnerText = objHosDto.HospitalName

            ' Joins the four address lines with ", " and skips blank ones, so lines "A", "", "C",
            ' "" give "A, C".
            Dim str As String = ""
            If objHosDto.HospitalAddress1.Trim.Length > 0 Then
                str = objHosDto.HospitalAddress1.Trim
            End If
            If objHosDto.HospitalAddress2.Trim.Length > 0 Then
                If str.Length > 0 Then
                    str = str & ", " & objHosDto.HospitalAddress2.Trim
                Else
                    str = objHosDto.HospitalAddress2.Trim
                End If
            End If
            If objHosDto.HospitalAddress3.Trim.Length > 0 Then
                If str.Length > 0 Then
                    str = str & ", " & objHosDto.HospitalAddress3.Trim
                Else
                    str = objHosDto.HospitalAddress3.Trim
                End If
            End If
            If objHosDto.HospitalAddress4.Trim.Length > 0 Then
                If str.Length > 0 Then
                    str = str & ", " & objHosDto.HospitalAddress4.Trim
                Else
                    str = objHosDto.HospitalAddress4.Trim
                End If
            End If

            lblHospitalAddress.InnerText = str

            'Show Hospital Name and Address for MULTI HOSPITAL
        Else
            ' The criteria object is reused and cleared so the multi-hospital lookup filters only
            ' on the session hospital code.
            objCriteria.Clear()
            objCriteria.Add("MH_Code", "=", Session("HoCode").ToString, "")
            dt = objMultiHosBLL.RetrieveAsDt(objCriteria)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                lblHospital.InnerText = dt.Rows(0)("MultiHospitalName")
                Dim str As String = ""
                ' Only DBNull parts are skipped here, not empty strings, so the trailing comma is
                ' trimmed at the end; "A" followed by an empty second part gives "A, ", which
                ' becomes "A".
                If Not IsDBNull(dt.Rows(0)("MultiAddress1")) Then
                    str = dt.Rows(0)("MultiAddress1")
                End If
                If Not IsDBNull(dt.Rows(0)("MultiAddress2")) Then
                    If str.Length > 0 Then
                        str = str & ", " & dt.Rows(0)("MultiAddress2")
                    Else
                        str = dt.Rows(0)("MultiAddress2")
                    End If
                End If
                If Not IsDBNull(dt.Rows(0)("MultiAddress3")) Then
                    If str.Length > 0 Then
                        str = str & ", " & dt.Rows(0)("MultiAddress3")
                    Else
                        str = dt.Rows(0)("MultiAddress3")
                    End If
                End If
                If Not IsDBNull(dt.Rows(0)("MultiAddress4")) Then
                    If str.Length > 0 Then
                        str = str & ", " & dt.Rows(0)("MultiAddress4")
                    Else
                        str = dt.Rows(0)("MultiAddress4")
                    End If
                End If
                lblHospitalAddress.InnerText = str.Trim.TrimEnd(","c)

            End If
        End If

        'Get the Module Name
        Dim objMenuBLL As New MenuBLL
        dt = objMenuBLL.GetModuleName("LR")
        ' The title is set only when a module row exists with a non-null name; otherwise the label
        ' keeps its markup text.
        If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("MODL_NAME")) Then
            lblModuleTitle.InnerText = dt.Rows(0)("MODL_NAME")
        End If


        Dim docCode As String = hdnDocCode.Value
        Dim objSetBll As New SettingsBLL
        Dim docDiv As String = ""
        Dim activeLi As String = ""
        Dim marked As DataTable = objSetBll.GetMarkedDoctors(Session("UserCode"), "", "", "")
        ' The chooser is built only when the user is marked to two or more doctors.
        If marked.Rows.Count > 1 Then
            docDiv = "<ul><span class='DocSelTitle'>Change Doctor</span> <img id='imgDocClose' src='../Img/whiteclose.png' title='Close' class='BoxClose'>"

            ' Rows are sorted by DOC_NAME, and the doctor whose code matches hdnDocCode gets the
            ' Active class; names are trimmed and proper-cased, with a "Dr." prefix.
            For Each dr As DataRow In marked.Select("", "DOC_NAME")
                If dr("DO_CODE") = docCode Then
                    activeLi = " class='Active' "
                Else
                    activeLi = ""
                End If
                docDiv = docDiv & "<li data-docode=" & dr("DO_CODE") & "><a href='#' " & activeLi & " >Dr. " & StrConv(Trim(dr("DOC_NAME")), vbProperCase) & "</a></li>"
            Next
            docDiv = docDiv & "</ul>"
        End If
    End Sub
    ''' <summary>
    ''' Builds the accordion side menu and the toolbar button list from the user's main-menu rows,
    ''' and returns False after logging if any step throws.
    ''' </summary>
    Private Function LoadMenu() As Boolean
        Dim objMenuBLL As New MenuBLL
        Dim dt As New DataTable
        Dim currentgroup As Integer
        Dim strMenuHtml As New System.Text.StringBuilder
        Dim LbBLL As New LabResultBLL

        Dim Url As String = ""
        Dim _menuToolButtonList As New List(Of ToolBarButton)
        Dim IsSuccess As Boolean


        Try
            Dim toolbarButton As ToolBarButton
            ' Requests the "MM" menu rows for the LR module; groups are detected by comparing each
            ' row's MenuGroupId with the one before, so rows must arrive grouped.
            dt = objMenuBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "E", "MM")

            If dt.Rows.Count > 0 Then
                strMenuHtml.AppendLine("<div class='MenuToolDiv'>")
                strMenuHtml.AppendLine("<img src='../img/CommonMenuSeletorWhite.png' style='vertical-align: middle; height: 20px;padding: 5px;'> Menu")
                strMenuHtml.AppendLine("</div>")
            End If
            ' The column is made writable so the sample-receipt URL can be rewritten in place
            ' below.
            dt.Columns("MenuUrl").ReadOnly = False
            For Each row As DataRow In dt.Select()
                ' currentgroup starts at 0, so group ids are expected to be positive; the first
                ' group opens without closing a previous one, and each later change closes the
                ' open article and div first.
                If currentgroup <> row("MenuGroupId") Then
                    If currentgroup > 0 Then
                        strMenuHtml.AppendLine("</article>")
                        strMenuHtml.AppendLine("</div>")
                    End If
                    strMenuHtml.AppendLine("<div class='divMenuGroup'>")
                    strMenuHtml.AppendLine("<input id='ac-" & row("MenuGroupId") & "' name='accordion' type='radio' />")
                    strMenuHtml.AppendLine("<label class='GroupTitle' for='ac-" & row("MenuGroupId") & "'>" & row("MenuGroup") & "</label>")
                    strMenuHtml.AppendLine("<article class='ac-medium'>")
                End If
                If IsDBNull(row("MenuUrl")) Then
                    Url = ""
                Else
                    Url = row("MenuUrl")
                End If

                ' When the lab parameter GroupwiseView is "Y", the receipt/reject page is swapped
                ' for its group-wise page; the lookup uses Session("LbCode") set in Page_Load.
                If row("MenuUrl").ToString.IndexOf("SampleReceiptReject.aspx") > -1 Then
                    Dim labDto As New LABParameterSettingDTO
                    labDto = LbBLL.GetLabParameter(Session("HoCode"), Session("LbCode"))
                    If labDto.GroupwiseView = "Y" Then
                        row("MenuUrl") = row("MenuUrl").ToString.Replace("SampleReceiptReject.aspx", "SampleReceiptRejectGroupWise.aspx")
                    End If
                End If

                ' Chooses "&" or "?" so the added parameters join an existing query string
                ' correctly.
                If row("MenuUrl").ToString.IndexOf("?") > -1 Then
                    Url = row("MenuUrl") & "&"
                Else
                    Url = row("MenuUrl") & "?"
                End If
                ' For example, a URL "X.aspx?a=1" with MenuId 12, ReportCode 0, group 3 and module
                ' LR becomes "X.aspx?a=1&Nsubmenuid=12&Submenuid=3&Module=LR"; Code is added only
                ' when ReportCode is above 0.
                Url = Url & "Nsubmenuid=" & row("MenuId")
                If row("ReportCode") > 0 Then
                    Url = Url & "&Code=" & row("ReportCode")
                End If
                Url = Url & "&Submenuid=" & row("MenuGroupId")
                Url = Url & "&Module=" & row("Module")
                ' The ExtUrl class is added when "exturl" appears anywhere after the first
                ' character of the built URL, ignoring case.
                strMenuHtml.AppendLine("<div id='" & row("MenuId") & "' data-url='" & Url & "' class='SMenu " & IIf(Url.ToLower.IndexOf("exturl") > 0, "ExtUrl", "") & "'>" & row("MenuName") & "</div>")

                'Prepare a List of Tool Bar buttons
                If row("WMC_TOOLBUTTON") = "Y" Then
                    ' Rows flagged "Y" in WMC_TOOLBUTTON also become toolbar buttons with the same
                    ' URL, id and caption.
                    toolbarButton = New ToolBarButton
                    toolbarButton.ButtonCaption = row("MenuName")
                    toolbarButton.ButtonUrl = Url
                    toolbarButton.ButtonId = row("MenuId")
                    toolbarButton.ButtonTooltip = row("MenuName")
                    _menuToolButtonList.Add(toolbarButton)
                End If
                currentgroup = row("MenuGroupId")

            Next
            ' Closes the last open group; it is skipped when there were no rows, since
            ' currentgroup is still 0.
            If currentgroup > 0 Then
                strMenuHtml.AppendLine("</article>")
                strMenuHtml.AppendLine("</div>")
            End If
            If (dt.Rows.Count > 0) Then
                menuContainer.InnerHtml = strMenuHtml.ToString
            Else
                ' An empty result replaces the menu with a no-rights message instead of an empty
                ' container.
                menuContainer.InnerHtml = "<div style='margin-top:10px;padding-left:10px;font-size:12px;'>There is no menu available for you. You have no rights !</div>"
            End If


            ' The toolbar gets the list even when empty, so a user without toolbar rows sees no
            ' buttons.
            ToolBar1.ToolButtonList = _menuToolButtonList
            IsSuccess = True
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            IsSuccess = False
        End Try

        Return IsSuccess
    End Function
    ''' <summary>
    ''' With addScriptTag the script is wrapped to run on document ready; the key joins a
    ''' second-resolution timestamp with Rnd so calls within one request register separately.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
    ''' <summary>
    ''' Builds the top menu from the "TM" rows, always led by a fixed Dashboard link, and leaves
    ''' DivTopMenu unchanged when there are no rows.
    ''' </summary>
    Private Sub LoadTopMenu()
        Dim objMenuBLL As New MenuBLL
        Dim dt As New DataTable
        Dim strMenuHtml As New System.Text.StringBuilder
        Dim Url As String = ""
        Try
            dt = objMenuBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "E", "TM")
            If dt.Rows.Count > 0 Then
                strMenuHtml.AppendLine("<ul>")

                Dim IndexVal As Integer = 0
                strMenuHtml.AppendLine("<li><a href='../LabResult/LabDashBoard.aspx'  id='mnuDashboard'>Dashboard</a></li>")
                For Each row As DataRow In dt.Select()
                    ' MenuUrl is read without a DBNull check, so a null URL throws and the catch
                    ' leaves the top menu unbuilt.
                    Url = row("MenuUrl")

                    If row("MenuUrl").ToString.IndexOf("?") > -1 Then
                        Url = row("MenuUrl") & "&"
                    Else
                        Url = row("MenuUrl") & "?"
                    End If
                    Url = Url & "Module=" & row("Module")

                    ' data-index counts only the data rows from 0, so the Dashboard link has none;
                    ' captions are cut to their first 38 characters.
                    strMenuHtml.AppendLine("<li><a href='" & Url & "'  id='" & row("MenuId") & "' data-index='" & IndexVal & "'>" & Mid(row("MenuName").ToString, 1, 38) & "</a></li>")
                    IndexVal = IndexVal + 1
                Next
                strMenuHtml.AppendLine("</ul>")
                DivTopMenu.InnerHtml = strMenuHtml.ToString
            End If
        Catch ex As Exception
            ' Failures are only logged; the page still renders without a top menu.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
