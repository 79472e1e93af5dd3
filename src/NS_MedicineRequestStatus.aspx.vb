' Searches medicine requests and lists them in the RptMedDetails repeater. On the first request a
' PT_NO query value fills the patient box, locks it in the browser and searches at once; without
' it the date boxes default to a three-day range ending today. LoadData checks the dd/MM/yyyy
' dates, fetches rows from NSMedicineAcceptBLL.GetResults, drops consecutive repeats of the same
' item, patient and bill serial, and binds the repeater. When the query has From=RPT, a search
' also runs LoadPendingList, which repeats the search with a fixed status of 1 and rebinds the
' same repeater, so its rows replace LoadData's. Failures are logged through GenFunction and shown
' in the browser by ShowError scripts queued with RunScript.
Imports System.Web
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain

Public Class NS_MedicineRequestStatus
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hdnBillSerial As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMedCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents lblFortxtPatientID As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtPatientID As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPatientName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents lblNursingStation As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtNursingStation As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnNursingStation As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblUser As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtUser As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnUser As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents rdoSearchType As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtDateFrom As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDateTo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbStatus As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents DdlNursingStation As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DdlUser As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents AppSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivNoData As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents RptMedDetails As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents divItemSelection As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents hdnPageCallFrom As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents grdResults As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents divPendingItemList As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents updPanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim sClinicalUser As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oGenFunction As New GenFunction
        ' The session check and the default values run only on the first request; on postbacks the
        ' boxes keep the values the browser posted back.
        If Not IsPostBack Then
            oGenFunction.CheckSession()

            ' Len of a missing value is 0, so a request without PT_NO takes the Else branch and
            ' gets the default dates.
            If Len(Request("PT_NO")) > 0 Then
                txtPatientID.Value = Request("PT_NO")
                RunScript("$('#DivRightCloseButton').hide();$('#txtPatientID').attr('disabled','disabled');", True)
                ' The date boxes are still empty here, so both dates reach GetResults as
                ' Date.MinValue.
                LoadData()
            Else
                ' The quoted slash is written literally instead of as the culture's date
                ' separator, so the text matches the "dd/MM/yyyy" format that ConvertToDate is
                ' given. Example: today 10/05/2024 gives From 08/05/2024 and To 10/05/2024.
                txtDateFrom.Value = Date.Today.AddDays(-2).ToString("dd'/'MM'/'yyyy")
                txtDateTo.Value = Date.Today.ToString("dd'/'MM'/'yyyy")
            End If


        End If
    End Sub
    ''' <summary>
    ''' Queues a script for the browser. With addScriptTag True it is wrapped in a document-ready
    ''' handler rather than in script tags, because the last argument of RegisterClientScriptBlock
    ''' already adds those.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' Each block needs its own key, because a second registration with the same type and key
        ' is ignored. The timestamp changes each second, and the Rnd value (the next number in
        ' VB's random sequence) separates calls made within the same second.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub

    ''' <summary>
    ''' Older form of the search that binds grdResults. Here an invalid date throws and is reported
    ''' by the Catch block as a general load failure. Returns True only when the grid was bound.
    ''' </summary>
    Private Function LoadDataOld() As Boolean
        Dim oProcBLL As New NSProcedureBLL
        Dim meds As New NSMedicineAcceptBLL
        Dim dt As New DataTable
        Dim dtShow As New DataTable
        Dim ItCode As String = ""
        Dim dr As DataRow
        Dim oGenFunction As New GenFunction
        Dim alldata As Boolean
        Dim dtFrom As Date
        Dim dtTo As Date
        Try
            If Me.txtDateFrom.Value <> "" Then
                If Not oGenFunction.ConvertToDate(Me.txtDateFrom.Value.Trim, dtFrom, "dd/MM/yyyy") Then
                    Throw New Exception("Invalid From Date")
                End If
            End If
            If Me.txtDateTo.Value <> "" Then
                If Not oGenFunction.ConvertToDate(Me.txtDateTo.Value.Trim, dtTo, "dd/MM/yyyy") Then
                    Throw New Exception("Invalid To Date")
                End If
            End If

            dt = meds.GetResults(txtPatientID.Value.Trim, txtPatientName.Value.Trim, Me.rdoSearchType.SelectedValue, dtFrom, dtTo, _
                                 Me.hdnNursingStation.Value.Trim, hdnUser.Value.Trim, Me.cmbStatus.Value)
            ' The Status column is added before Clone so that dtShow's schema has it as well.
            dt.Columns.Add("Status")
            dtShow = dt.Clone
            For Each dr In dt.Rows
                ' Marks a row as "Sub" when its IT_CODE equals the previous row's. Example: codes
                ' A, A, B give blank, Sub, blank.
                If (ItCode = dr("IT_CODE")) Then

                    dr("Status") = "Sub"
                End If
                ItCode = dr("IT_CODE")
                dtShow.ImportRow(dr)
            Next
            grdResults.DataSource = dtShow
            grdResults.DataBind()
            RunScript("hideData();", True)
            alldata = True

        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & _
                 " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Results');")
            alldata = False

        End Try
        Return alldata
    End Function

    Private Function LoadData() As Boolean
        Dim oProcBLL As New NSProcedureBLL
        Dim meds As New NSMedicineAcceptBLL
        Dim dt As New DataTable
        Dim oGenFunction As New GenFunction
        Dim newis As Boolean = True
        Dim res As Boolean = True
        Dim dr As DataRow
        Dim OpdCount = 0
        Dim IpCount = 0
        Dim ItCode As String = ""
        Dim GrpIT As String = ""
        Dim sCriteria As New System.Text.StringBuilder

        Dim ItCodeBl As String = ""


        Dim dtShow As New DataTable


        Dim dtFrom As Date
        Dim dtTo As Date
        Try

            If Me.txtPatientID.Value.Trim.Length > 0 Then
                Dim objPat As New Cylaza.Mediware.CAS.Domain.PatientBLL
                ' The patient number is converted on the server and then written back into the
                ' browser box. JavaScriptStringEncode keeps a quote in the number from ending the
                ' script string.
                Me.txtPatientID.Value = objPat.PatientNumberConvert(Me.txtPatientID.Value.Trim)
                RunScript("$('#txtPatientID').val('" & HttpUtility.JavaScriptStringEncode(Me.txtPatientID.Value) & "');", False)

            End If

            ' Each apostrophe is doubled before the name reaches GetResults, so O'Neil is passed
            ' as O''Neil.
            Dim sPatientName As String = Me.txtPatientName.Value.Replace("'", "''")
            If Me.txtDateFrom.Value <> "" Then
                If Not oGenFunction.ConvertToDate(Me.txtDateFrom.Value.Trim, dtFrom, "dd/MM/yyyy") Then
                    RunScript("ShowError('Error','Invalid From Date');", False)
                    LoadData = False
                    ' Exit Try leaves the search, but the Finally block still runs, so the patient
                    ' detail panel is hidden even when validation fails.
                    Exit Try
                End If
            End If
            If Me.txtDateTo.Value <> "" Then
                If Not oGenFunction.ConvertToDate(Me.txtDateTo.Value.Trim, dtTo, "dd/MM/yyyy") Then
                    RunScript("ShowError('Error','Invalid To Date');", False)
                    LoadData = False
                    Exit Try
                End If
            End If
            ' An empty date box leaves its variable at Date.MinValue, which GetResults takes as no
            ' bound, so the order is checked only when the To date is given.
            If dtTo <> Date.MinValue AndAlso DateTime.Compare(dtFrom, dtTo) > 0 Then
                RunScript("ShowError('Error','From Date should be less than or equal to To Date');", False)
                LoadData = False
                Exit Try
            End If

            ' The status comes from the cmbStatus selection; LoadPendingList passes a fixed 1
            ' instead.
            dt = meds.GetResults(txtPatientID.Value.Trim, sPatientName.Trim, Me.rdoSearchType.SelectedValue, dtFrom, dtTo, _
                                Me.hdnNursingStation.Value.Trim, hdnUser.Value.Trim, Me.cmbStatus.Value)

            ' Clone copies only the columns, so dtShow starts empty and receives the rows kept
            ' below.
            dtShow = dt.Clone
            If dt.Rows.Count > 0 Then
                For Each dr In dt.Rows
                    ' Only a row whose key matches the row just before it is dropped. ItCodeBl
                    ' starts empty and the key always contains two pipes, so the first row is
                    ' always kept. Example: keys A|1|5, A|1|5, B|1|5, A|1|5 keep three rows,
                    ' because the last A is not next to the first two.
                    If ItCodeBl <> dr("IT_CODE") & "|" & dr("pt_no") & "|" & dr("bmc_slno").ToString Then
                        dtShow.ImportRow(dr)
                        ItCodeBl = dr("IT_CODE") & "|" & dr("pt_no") & "|" & dr("bmc_slno").ToString
                    End If
                Next

                RptMedDetails.DataSource = dtShow
                RptMedDetails.DataBind()
            Else
                ' With no rows, the message div is shown and Nothing is bound, which clears rows
                ' left from an earlier search.
                DivNoData.InnerHtml = "No Results Found..."
                RunScript("$('#DivNoData').css('display','block');", True)
                RptMedDetails.DataSource = Nothing
                RptMedDetails.DataBind()
            End If

        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & _
                                      " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Results');", False)
            LoadData = False
        Finally
            ' Runs after success, after a validation exit and after an exception alike.
            RunScript("$('#divPatientDet').hide();", True)
        End Try

    End Function


    ''' <summary>
    ''' Asks OpConsultBLL.IsEditable using the VisitNo, pt_no and DoCode query values. When that
    ''' returns False, every input, select and textarea is disabled in the browser. Errors are only
    ''' logged.
    ''' </summary>
    Private Sub DisableControls()
        Try
            Dim objOpConsult As New OpConsultBLL
            If objOpConsult.IsEditable(Request("VisitNo"), Request("pt_no"), Request("DoCode")) = False Then
                ' The script already carries its own document-ready wrapper, so RunScript is
                ' called without addScriptTag.
                RunScript("$(document).ready(function() {    $('input, select,  textarea').attr('disabled','disabled'); });")
            End If


        Catch ex As Exception
            Dim oGenFunction As New GenFunction
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & _
                                      " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Protected Sub btnSearch_ServerClick(sender As Object, e As System.EventArgs) Handles btnSearch.ServerClick
        ' LoadData binds first, then LoadPendingList rebinds the same repeater, so for From=RPT
        ' the pending rows are what the page shows.
        LoadData()
        If Request("From") = "RPT" Then
            LoadPendingList()
        End If
    End Sub

    Protected Sub btnClear_ServerClick(sender As Object, e As System.EventArgs) Handles btnClear.ServerClick
        Me.txtNursingStation.Value = ""
        Me.txtPatientID.Value = ""
        Me.txtPatientName.Value = ""
        Me.txtUser.Value = ""
        Me.hdnNursingStation.Value = ""
        ' The Integer 2 is turned into the string "2", which selects the option with that value.
        Me.cmbStatus.Value = 2
        Me.rdoSearchType.SelectedValue = "Billed"
        Me.hdnUser.Value = ""
        ' These defaults match those Page_Load sets when no patient is given.
        Me.txtDateFrom.Value = Date.Today.AddDays(-2).ToString("dd'/'MM'/'yyyy")
        Me.txtDateTo.Value = Date.Today.ToString("dd'/'MM'/'yyyy")
        ' The search runs again, for that patient, only when the page was opened for one patient;
        ' otherwise the results stay until the next search.
        If Len(Request("PT_NO")) > 0 Then
            Me.txtPatientID.Value = Request("PT_NO")
            LoadData()
        End If
    End Sub

    Protected Sub grdResults_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdResults.PageIndexChanging
        ' Only the new page index is stored here; the grid shows that page when it is next bound.
        Me.grdResults.PageIndex = e.NewPageIndex
    End Sub

    ''' <summary>
    ''' This runs the same search for pending items only and binds the repeater. Errors are shown
    ''' with ShowError, and after an exception the repeater is emptied.
    ''' </summary>
    Public Sub LoadPendingList()
        Dim oProcBLL As New NSProcedureBLL
        Dim meds As New NSMedicineAcceptBLL
        Dim dt As New DataTable
        Dim oGenFunction As New GenFunction
        Dim newis As Boolean = False
        Dim res As Boolean = False
        Dim dr As DataRow
        Dim OpdCount = 0
        Dim IpCount = 0
        Dim ItCode As String = ""
        Dim GrpIT As String = ""
        Dim sCriteria As New System.Text.StringBuilder
        Dim onlypending As Boolean = True
        Dim newType As Boolean = True
        Dim ToalBillAmount As Boolean = True
        Dim ItCodeBl As String = ""
        Dim dtFrom As Date
        Dim dtTo As Date

        Dim dtShow As New DataTable
        Try

            If Me.txtPatientID.Value.Trim.Length > 0 Then
                Dim objPat As New Cylaza.Mediware.CAS.Domain.PatientBLL
                ' Same conversion and write-back to the browser as in LoadData.
                Me.txtPatientID.Value = objPat.PatientNumberConvert(Me.txtPatientID.Value.Trim)
                RunScript("$('#txtPatientID').val('" & HttpUtility.JavaScriptStringEncode(Me.txtPatientID.Value) & "');", False)
            End If
            ' Apostrophes are doubled as in LoadData.
            Dim sPatientName As String = Me.txtPatientName.Value.Replace("'", "''")

            If Me.txtDateFrom.Value <> "" Then
                If Not oGenFunction.ConvertToDate(Me.txtDateFrom.Value.Trim, dtFrom, "dd/MM/yyyy") Then
                    RunScript("ShowError('Error','Invalid From Date');", False)
                    ' This method has no Finally block, so an early exit leaves the patient detail
                    ' panel as it was.
                    Exit Sub
                End If
            End If
            If Me.txtDateTo.Value <> "" Then
                If Not oGenFunction.ConvertToDate(Me.txtDateTo.Value.Trim, dtTo, "dd/MM/yyyy") Then
                    RunScript("ShowError('Error','Invalid To Date');", False)
                    Exit Sub
                End If
            End If
            ' As in LoadData, the order of the dates is checked only when a To date is given.
            If dtTo <> Date.MinValue AndAlso DateTime.Compare(dtFrom, dtTo) > 0 Then
                RunScript("ShowError('Error','From Date should be less than or equal to To Date');", False)
                Exit Sub
            End If
            dt = meds.GetResults(txtPatientID.Value.Trim, sPatientName.Trim, Me.rdoSearchType.SelectedValue, dtFrom, dtTo, _
                                 Me.hdnNursingStation.Value.Trim, hdnUser.Value.Trim, 1)
            dtShow = dt.Clone
            If dt.Rows.Count > 0 Then
                For Each dr In dt.Rows
                    ' Consecutive rows with the same item, patient and bill serial are collapsed
                    ' as in LoadData.
                    If ItCodeBl <> dr("IT_CODE") & "|" & dr("pt_no") & "|" & dr("bmc_slno").ToString Then
                        dtShow.ImportRow(dr)
                        ItCodeBl = dr("IT_CODE") & "|" & dr("pt_no") & "|" & dr("bmc_slno").ToString
                    End If

                Next

                RptMedDetails.DataSource = dtShow
                RptMedDetails.DataBind()
            Else
                ' An empty result shows the message div and clears the repeater.
                DivNoData.InnerHtml = "No Results Found..."
                RunScript("$('#DivNoData').css('display','block');", True)
                RptMedDetails.DataSource = Nothing
                RptMedDetails.DataBind()
            End If

        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & _
                               " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Results');", False)
            RptMedDetails.DataSource = Nothing
            RptMedDetails.DataBind()
        End Try
    End Sub
End Class
