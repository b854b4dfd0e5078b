Imports CommonLibrary
Imports System.Web.Services
Imports System.EventArgs
Imports Telerik.Web.UI
Imports Telerik.Web
Imports System.Drawing
Imports Cylaza
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Net.Mail
Imports Microsoft.ReportingServices.RdlExpressions.ExpressionHostObjectModel

Partial Public Class Theatre_TheatreSurgeryRequest
    Inherits System.Web.UI.Page
#Region " Enabling Room Registration "
    Public EnablePatientReg As String
    Public AnaesthesiologistReq As String
    Public DiagnosisReq As String
    Public ShowPaymentType As String
    Public NonConfirmParam As String
    Public AdmissionTypeReq As String
    Public SurgeryOtherDet As String
#End Region
    Private _genFun As New GenFunction
    ''' <summary>
    ''' Order matters here. BindDataTableColumns must run before FillRepeater(Nothing), which reads
    ''' ViewState("SurgeryTable"). The first-load reset in LoadPatientInfo and CleanLabels runs
    ''' before the Pt_no block. With "?Pt_no=X" on first load, hdnID and lblPtno are first cleared
    ''' to "" and then set to X.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            _genFun.CheckSession()
            BindDataTableColumns()
            Dim theatreBLL As New TheaterBLL
            ' If Session("HoCode") is missing, calling ToString on Nothing throws. The Catch block
            ' then logs the error and shows the generic message.
            Dim thersurgreqParmList As DataTable = theatreBLL.GetsurgreqparmList(Session("HoCode").ToString.Trim)
            ' With no parameter row, every switch stays Nothing and never equals "Y". The
            ' non-confirm checkbox and new-patient section are then hidden, and the surgery date
            ' becomes mandatory.
            If Not (IsNothing(thersurgreqParmList)) AndAlso thersurgreqParmList.Rows.Count > 0 Then
                ' Each Item returns an Object that is converted to String on assignment. A DBNull
                ' in any of these columns fails that conversion and goes to the Catch block.
                EnablePatientReg = thersurgreqParmList.Rows(0).Item("MHC_THEATENABLEPATIENTREG")

                AnaesthesiologistReq = thersurgreqParmList.Rows(0).Item("MHC_THEATANAESTREQ")
                DiagnosisReq = thersurgreqParmList.Rows(0).Item("MHC_THEATDIAGREQ")
                ShowPaymentType = thersurgreqParmList.Rows(0).Item("MHC_THEATPAYTYPE")
                NonConfirmParam = thersurgreqParmList.Rows(0).Item("MHC_THALLOWNONCONFIRMSURGREQ")
                AdmissionTypeReq = thersurgreqParmList.Rows(0).Item("MHC_THSREQADMNTYPE")
                SurgeryOtherDet = thersurgreqParmList.Rows(0).Item("MHC_THSREQOTHERDETAILS")
            End If
            ' Only "Y" offers the non-confirmed option. Any other value, including Nothing, forces
            ' a surgery date on the client.
            If NonConfirmParam = "Y" Then
                lblnonconfirm.Visible = True
                chkNonConfirmed.Visible = True
            Else
                lblnonconfirm.Visible = False
                chkNonConfirmed.Visible = False
                _genFun.RunScript(Me, "$( '#txtSurDate' ).addClass( 'Mandatory' );", True)
            End If
            If EnablePatientReg = "Y" Then
                divNewPatient.Visible = True
            Else
                divNewPatient.Visible = False
            End If
            ' On first load the repeater is bound to the empty two-column table held in view
            ' state. The patient number label and both id fields are cleared.
            If Not IsPostBack Then
                FillRepeater(Nothing)
                CleanLabels()
                LoadPatientInfo(Nothing, "", "", "")
            Else
                ' This setup script runs again on every postback so the sortable lists and date
                ' picker work after the page re-renders.
                _genFun.RunScript(Me, "SurSort();Anessortable();SetScroll();DrawPicker();", False)
            End If
            ' Only a missing Pt_no key returns Nothing. "?Pt_no=" with an empty value takes the
            ' Else branch, leaves the label empty and calls ConfirmSurgeryRequest('').
            If IsNothing(Request.QueryString("Pt_no")) Then
                txtpatientId.Visible = True
                imgsearch.Visible = True
                ' A non-empty PB value hides the close button. With no PB value, the button keeps
                ' its markup visibility.
                If Not IsNothing(Request("PB")) AndAlso Request("PB").Trim.Length > 0 Then
                    CloseButton.Visible = False
                End If
            Else
                txtpatientId.Visible = False
                ' The label shows hdnID, which takes the Pt_no query value.
                hdnID.Value = Request.QueryString("Pt_no")
                lblPtno.InnerText = hdnID.Value
                _genFun.RunScript(Me, "$('#lblPtno').css( 'display','block' );", True)
                imgsearch.Visible = False
                If Not IsPostBack Then
                    ' The id is encoded so quotes or backslashes in it cannot break the script
                    ' string. ConfirmSurgeryRequest runs only on the first load, while later
                    ' postbacks only hide the panels.
                    _genFun.RunScript(Me, "$('#DivRightCloseButton').hide();$('#divNewPatient').hide();ConfirmSurgeryRequest('" + HttpUtility.JavaScriptStringEncode(hdnID.Value) + "');", True)
                    ' The value is an id selector for the accommodation list. It is set only on
                    ' the first load with a Pt_no.
                    hidFocus.Value = "#cmbAccomodationType"
                Else
                    _genFun.RunScript(Me, "$('#DivRightCloseButton').hide();$('#divNewPatient').hide();", True)
                End If
            End If
            If AnaesthesiologistReq = "Y" Then
                ' The class is appended so any existing classes stay.
                TxtAnaesthesiologist.Attributes("class") += " Mandatory"
                TxtAnaesthesiaType.Attributes("class") += " Mandatory"
            End If
            ' On postback the text box carries the posted value. Once any id is present, the
            ' search image is hidden even without a Pt_no.
            If txtpatientId.Value.Length > 0 Then
                imgsearch.Visible = False
            End If
            If IsPostBack Then
                _genFun.RunScript(Me, "", True)
            End If
            ' "Apply all" is offered only when at least one surgery row exists.
            If RptAddSurgery.Items.Count > 0 Then
                _genFun.RunScript(Me, "$('#imgApplyAll').show();", True)
            Else
                _genFun.RunScript(Me, "$('#imgApplyAll').hide();", True)
            End If
            ' This script is registered on every request, after all the branch-specific scripts
            ' above.
            _genFun.RunScript(Me, "AnticoagulantCheck();", True)
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw URL. The
            ' exception object is passed along as well.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The user sees only a generic message. Details stay in the log.
            _genFun.RunScript(Me, "ShowError('Error','Something went wrong');", False)
        End Try
    End Sub
#Region "Declarations"
#Region "WebControls"
    ''' <summary>
    ''' These fields are filled by the page framework from server controls whose IDs match the field
    ''' names. Renaming one without its markup ID leaves the field Nothing.
    ''' </summary>
    Protected WithEvents txtpatientId As HtmlInputText
    Protected WithEvents lblPtno As HtmlGenericControl
    Protected WithEvents hdnID As HtmlInputHidden
    Protected WithEvents imgsearch As HtmlImage
    Protected WithEvents divNewPatient As HtmlGenericControl
    Protected WithEvents lblnonconfirm As HtmlGenericControl
    Protected WithEvents chkNonConfirmed As HtmlInputCheckBox
    Protected WithEvents txtSurDate As HtmlInputText
    Protected WithEvents cmbAccomodationType As DropDownList
    Protected WithEvents TxtAnaesthesiaType As HtmlInputText
    Protected WithEvents TxtAnaesthesiologist As HtmlInputText
    Protected WithEvents hdnanasthCode As HtmlInputHidden
    Protected WithEvents txtPreOperative As HtmlTextArea
    Protected WithEvents optYesHead As RadioButton
    Protected WithEvents optNoHead As RadioButton
    Protected WithEvents txtMedicineNameHead As HtmlTextArea
    Protected WithEvents txtNoofdaysHead As HtmlInputText
    Protected WithEvents RptAddSurgery As Repeater
    Protected WithEvents RptItemDetails As Repeater
    Protected WithEvents divPrevious As HtmlGenericControl
    Protected WithEvents hiddocode As HtmlInputHidden
    Protected WithEvents hdnCancelItemSlno As HtmlInputHidden
    Protected WithEvents hidCancelReqNo As HtmlInputHidden
    Protected WithEvents hidCancelRemoved As HtmlInputHidden
    Protected WithEvents hidCancelSurgeryDate As HtmlInputHidden
    Protected WithEvents btnCancel As HtmlInputButton
    Protected WithEvents btnsearch As Button
    Protected WithEvents btnView As Button
    Protected WithEvents btnTempSave As Button
    Protected WithEvents CloseButton As HtmlInputButton
    Protected WithEvents btSave As Button
    Protected WithEvents hidFocus As HtmlInputHidden
    Protected WithEvents btnApplyAll As HtmlInputButton
    Protected WithEvents UpdatePanel1 As UpdatePanel
    Protected WithEvents form1 As HtmlForm
#End Region
#End Region
    ''' <summary>
    ''' The table is created only when view state has none. On later postbacks the stored table,
    ''' with its string-typed SurgeryCode and SurgeryName columns, is reused as is.
    ''' </summary>
    Private Sub BindDataTableColumns()
        If ViewState("SurgeryTable") Is Nothing Then
            Dim dt As New DataTable
            dt.Columns.Add("SurgeryCode")
            dt.Columns.Add("SurgeryName")
            ViewState("SurgeryTable") = dt
        End If
    End Sub
    ''' <summary>
    ''' Passing Nothing binds the table kept in view state. A table passed in is bound but not
    ''' written back to view state, so a later FillRepeater(Nothing) shows the stored table again.
    ''' </summary>
    Private Sub FillRepeater(ByVal dt As DataTable)
        If IsNothing(dt) Then
            dt = ViewState("SurgeryTable")
        End If
        RptAddSurgery.DataSource = dt
        RptAddSurgery.DataBind()
    End Sub
    ''' <summary>
    ''' Only the patient number label is reset. Page_Load refills it afterwards when a Pt_no is
    ''' supplied.
    ''' </summary>
    Private Sub CleanLabels()
        lblPtno.InnerText = ""
    End Sub
    ''' <summary>
    ''' When the table has at least one row, the PtNo column of its first row replaces the ptNo
    ''' argument. The result goes to both the visible box and the hidden field so they stay equal.
    ''' LoadPatientInfo(Nothing, "", "", "") clears both.
    ''' </summary>
    Private Sub LoadPatientInfo(ByVal dtPatient As DataTable, ByVal ptNo As String, ByVal ptName As String, ByVal ptAge As String)
        If Not IsNothing(dtPatient) AndAlso dtPatient.Rows.Count > 0 Then
            ptNo = dtPatient.Rows(0).Item("PtNo").ToString
        End If
        txtpatientId.Value = ptNo
        hdnID.Value = ptNo
    End Sub

End Class
