Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Public Class BlockAppointment
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManager2 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents divMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblPatient As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAddress As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblMobile As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblNotes As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtCancelRemarks As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtAE As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtBK_SLNO As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtLH_CODE As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnSaveAppointment As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents AppContentDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents lblAppDate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAppStartTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAppEndTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAppDuration As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAppDocName As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAppDocSpeciality As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel3 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents AppRightBlockDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents NewAppointment As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Len of a missing session value is 0, so any request without a logged-in user code is
        ' redirected before postback handling runs.
        If Len(Session("UserCode")) <= 0 Then
            Response.Redirect("ErrorForm.aspx?Message=Session Expired.")
        End If
        If Not IsPostBack Then
            Dim oAppoinment As New CssdBLL
            Dim BlockTime As Long, strFromTime As String
            Dim sTimes() As String
            Dim ogenfn As New GenFunction
            Try
                If Not IsNothing(Request("AppSerial")) Then
                    ' Time is split on the hyphen, so "10:30-15" gives a start of "10:30" and a
                    ' block of 15 minutes. A value without a hyphen or with a non-numeric tail
                    ' throws, and the Catch below handles it.
                    sTimes = Request("Time").Trim.Split("-"c)
                    strFromTime = sTimes(0)
                    BlockTime = CLng(sTimes(1))
                    Dim oRadiologyDTO As RadiologyDTO
                    oRadiologyDTO = oAppoinment.GetAppoinmentDTO(Request("AppSerial").Trim)

                    ' The patient number and " - " are added only when the number is non-empty.
                    ' Salutation and name are joined by a dot, and ".." is collapsed so a
                    ' salutation already ending in a dot is not doubled. For example, "P01", "Mr."
                    ' and "Ann" give "P01 - Mr.Ann".
                    lblPatient.InnerText = IIf(oRadiologyDTO.PatientNo.Trim.Length = 0, "", oRadiologyDTO.PatientNo.Trim & " - ") & Replace(oRadiologyDTO.Salutation & "." & oRadiologyDTO.PatientName.Trim, "..", ".")
                    lblAddress.InnerText = IIf(oRadiologyDTO.Address1.Trim.Length = 0, "", oRadiologyDTO.Address1.Trim)
                    lblAppDocSpeciality.InnerText = oRadiologyDTO.ProName.Trim
                    lblAppDocName.InnerText = oRadiologyDTO.EquipmentName.Trim
                    lblMobile.InnerText = oRadiologyDTO.Mobile.Trim
                    lblAppDate.InnerHtml = oRadiologyDTO.BookDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    ' The start time shown comes from the request, while the end time below comes
                    ' from the stored booking.
                    lblAppStartTime.InnerText = strFromTime
                    lblAppEndTime.InnerText = oRadiologyDTO.ToTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture)

                    ' Adding BlockTime minutes and taking DateDiff back yields BlockTime itself. A
                    ' block of 15 displays "15 Minutes", regardless of the stored ToTime.
                    lblAppDuration.InnerHtml = DateDiff(DateInterval.Minute, oRadiologyDTO.FromTime, oRadiologyDTO.FromTime.AddMinutes(BlockTime)) & " Minutes"
                    ' The hidden field carries the booking serial across the postback, so the save
                    ' handler can reload the same record.
                    txtBK_SLNO.Value = oRadiologyDTO.BK_SlNo
                    txtCancelRemarks.Focus()
                End If
            Catch ex As Exception
                ' Failures are logged with the method name and raw URL, and the page only shows a
                ' generic text.
                ogenfn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                Response.Write("Failed to Fill Details.")
            End Try
        End If
    End Sub

    Protected Sub btnSaveAppointment_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAppointment.ServerClick
        Try
            Dim oAppoinment As New CssdBLL, bresults As Boolean
            Dim oRadiologyDTO As RadiologyDTO
            ' A blank or whitespace-only reason stops the cancellation before any data access.
            If txtCancelRemarks.Value.Trim.Length = 0 Then
                ShowMessage("Enter Reason for Cancellation", True)
                txtCancelRemarks.Focus()
                Exit Sub
            End If
            ' The booking is re-read from the business layer instead of being rebuilt from page
            ' fields, so only Cancelled, Remarks and UserCode are changed.
            oRadiologyDTO = oAppoinment.GetAppoinmentDTO(txtBK_SLNO.Value.Trim)
            oRadiologyDTO.Cancelled = True
            oRadiologyDTO.Remarks = txtCancelRemarks.Value.Trim
            oRadiologyDTO.UserCode = Session("UserCode")
            bresults = oAppoinment.CancelAppoinment(oRadiologyDTO)
            ' On success, the script closes the AppointmentDiv dialog in the parent window.
            ' Otherwise a message is shown in this page.
            If bresults Then RunScript("window.parent.$('#AppointmentDiv').dialog('close');") Else ShowMessage("Failed to Cancel Appointment.", True)
        Catch ex As Exception
            ShowMessage(ex.Message, True)
        End Try
    End Sub

    Private Sub RunScript(ByVal Script As String)
        ' The key is always "Message", so a second call in the same request with this type and key
        ' is not registered again.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "Message", Script, True)
    End Sub

    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim sScript As String
        ' The text is HTML-encoded and then JavaScript-string-encoded. This lets it sit inside the
        ' single-quoted literal and display as plain text.
        sScript = "$('#divMessage').html('" & HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(sMessage)) & "');"
        sScript += "$('#divMessage').show();"
        If bAutoHide Then
            ' Auto-hidden messages fade out six seconds after being shown.
            sScript &= "$('#divMessage').delay(6000).fadeOut('slow');"
        End If
        ' The key combines a timestamp with a random number, so several messages in one request
        ' are not dropped as duplicates.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(500), sScript, True)
    End Sub
End Class
