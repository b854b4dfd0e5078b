<%@ Page Inherits="Theatre_TheatreSurgeryRequest" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Surgery Request</title>
    <link rel="stylesheet" href="/javascript/jquery-ui/themes/base/jquery-ui.min.css" />
    <script src="/javascript/jquery/jquery.min.js"></script>
    <script src="/javascript/jquery-ui/jquery-ui.min.js"></script>
    <style>.Mandatory { background: #ffffe0; }</style>
    <script>
        function SurSort() { $('#tblSurgery tbody').sortable(); }
        function Anessortable() { $('#tblAnaesthesia tbody').sortable(); }
        function SetScroll() { var f = $('#hidFocus').val(); if (f) $(f).focus(); }
        function DrawPicker() { $('#txtSurDate').datepicker(); }
        function ConfirmSurgeryRequest(id) { $('#hTitle').text('Confirm Surgery Request ' + id); SetScroll(); }
        function AnticoagulantCheck() { $('#txtMedicineNameHead, #txtNoofdaysHead').prop('disabled', !$('#optYesHead').is(':checked')); }
        function ShowError(title, message) { $('<div>').text(message).dialog({ title: title, modal: true }); }
        $(function () { SurSort(); Anessortable(); SetScroll(); DrawPicker(); });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <h3 id="hTitle">Surgery Request</h3>
                Patient <input type="text" id="txtpatientId" runat="server" />
                <img id="imgsearch" runat="server" alt="Search" />
                <span id="lblPtno" runat="server" style="display:none"></span>
                <input type="hidden" id="hdnID" runat="server" />
                <div id="divNewPatient" runat="server">New patient</div>
                <span id="lblnonconfirm" runat="server">Non-confirmed</span>
                <input type="checkbox" id="chkNonConfirmed" runat="server" />
                Surgery date <input type="text" id="txtSurDate" runat="server" />
                Accommodation <asp:DropDownList ID="cmbAccomodationType" runat="server" />
                <table id="tblAnaesthesia">
                    <tr><td>Anaesthesia type <input type="text" id="TxtAnaesthesiaType" runat="server" /></td></tr>
                    <tr><td>Anaesthesiologist <input type="text" id="TxtAnaesthesiologist" runat="server" /></td></tr>
                </table>
                Anticoagulant
                <asp:RadioButton ID="optYesHead" runat="server" GroupName="Anticoagulant" Text="Yes" onclick="AnticoagulantCheck()" />
                <asp:RadioButton ID="optNoHead" runat="server" GroupName="Anticoagulant" Text="No" Checked="true" onclick="AnticoagulantCheck()" />
                Medicine <textarea id="txtMedicineNameHead" runat="server"></textarea>
                Days <input type="text" id="txtNoofdaysHead" runat="server" />
                <asp:Repeater ID="RptAddSurgery" runat="server">
                    <HeaderTemplate><table id="tblSurgery"></HeaderTemplate>
                    <ItemTemplate><tr><td><%# Eval("SurgeryName") %></td></tr></ItemTemplate>
                    <FooterTemplate></table></FooterTemplate>
                </asp:Repeater>
                <span id="imgApplyAll">Apply all</span>
                <div id="DivRightCloseButton"><input type="button" id="CloseButton" runat="server" value="Close" /></div>
                <input type="hidden" id="hidFocus" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
