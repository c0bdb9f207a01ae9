<%@ Page Language="C#" AutoEventWireup="false" Inherits="BlockAppointment" %>
<html>
<head><script src="/javascript/jquery/jquery.min.js"></script></head>
<body>
<div id="divMessage" runat="server" style="display:none"></div>
<form id="NewAppointment" runat="server">
<asp:ScriptManager ID="ScriptManager2" runat="server" />
<asp:UpdateProgress ID="divLoadMessage" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate><div id="AppContentDiv" runat="server">
Patient: <span id="lblPatient" runat="server"></span><br>
Address: <span id="lblAddress" runat="server"></span><br>
Mobile: <span id="lblMobile" runat="server"></span><br>
Notes: <span id="lblNotes" runat="server"></span><br>
Date: <span id="lblAppDate" runat="server"></span><br>
Start: <span id="lblAppStartTime" runat="server"></span><br>
End: <span id="lblAppEndTime" runat="server"></span><br>
Duration: <span id="lblAppDuration" runat="server"></span><br>
Equipment: <span id="lblAppDocName" runat="server"></span><br>
Procedure: <span id="lblAppDocSpeciality" runat="server"></span><br>
</div></ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="UpdatePanel3" runat="server"><ContentTemplate><div id="AppRightBlockDiv" runat="server">
Reason: <textarea id="txtCancelRemarks" runat="server"></textarea><br>
<input type="hidden" id="txtAE" runat="server" />
<input type="hidden" id="txtBK_SLNO" runat="server" />
<input type="hidden" id="txtLH_CODE" runat="server" />
<button id="btnSaveAppointment" runat="server">Cancel Appointment</button>
</div></ContentTemplate></asp:UpdatePanel>
</form>
</body>
</html>
