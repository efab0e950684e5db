<%@ Page Language="C#" Inherits="Insurance_InsDashBoard" %>
<!DOCTYPE html>
<html>
<head>
    <title>Insurance dashboard</title>
    <style>
        .widget { display: inline-block; vertical-align: top; width: 30em; margin: 0.5em; padding: 0.5em; border: 1px solid #ccc; }
        .bar .label { display: inline-block; width: 11em; }
        .bar .fill { display: inline-block; height: 0.8em; background: #008ee4; }
        .bar .value { margin-left: 0.3em; }
        #errors { color: #b00; }
    </style>
    <script src="chart-stub.js"></script>
    <script>
        // Widget id: the page method that fills it.
        var widgetMethods = {
            InsProcedureStatus: 'LoadProcedureChart', InsSurgeryStatus: 'LoadSurgeryChart',
            InsPreApprovalStatus: 'LoadPreapprovalChart', InsUploadedFilesStatus: 'LoadFilesChart',
            InsHoldedClaimBillStatus: 'LoadSubmissionRsbmissionChart', InsSubmittedClaimBIlls: 'LoadReSubmissionBillsChart',
            InsEclaimSubBillsDetails: 'LoadRejectedChart', InsResubFilesStatus: 'LoadResubFilesChart',
            InsReimbursmentStatus: 'LoadReimbursment', EMRRejectionDetails: 'LoadEMRRejectionDetailsChart',
            EMRRejectionSummary: 'LoadRejectionTrendDetailsChart', SpecialityRejection: 'LoadNonRecoverableClaimSummery',
            ExpDoctorDetails: 'LoadExpiryDoctor', ExpHospitalDetails: 'LoadExpiryHospital'
        };
        var dashWidgets = null;

        // Called by the script that btnNext and btnPrev register with one page of widgets.
        function showDashboard(list) { dashWidgets = list; }

        function ShowError(title, message) {
            document.getElementById('errors').textContent = title + ': ' + message;
        }

        function callPage(method, data) {
            return fetch('InsDashBoard.aspx/' + method, {
                method: 'POST', credentials: 'same-origin',
                headers: { 'Content-Type': 'application/json; charset=utf-8' }, body: JSON.stringify(data)
            }).then(function (response) {
                return response.json().then(function (json) {
                    if (!response.ok) { throw new Error(json.Message || response.statusText); }
                    return json.d;
                });
            });
        }

        function paramData() {
            return { paramData: {
                fromDate: document.getElementById('fromDate').value, toDate: document.getElementById('toDate').value,
                Company: '', TpaCode: '', type: document.getElementById('type').value,
                rejtype: document.getElementById('rejtype').value, module: '', customer: '', denial: '', clinic: '', amounttype: ''
            } };
        }

        function loadWidgets(list) {
            Object.keys(widgetMethods).forEach(function (id) {
                document.getElementById(id).style.display = 'none';
            });
            list.split(',').filter(function (id) { return widgetMethods[id]; }).forEach(function (id) {
                var div = document.getElementById(id), body = div.querySelector('.body');
                div.style.display = '';
                var method = widgetMethods[id];
                callPage(method, method.indexOf('LoadExpiry') === 0 ? {} : paramData()).then(function (result) {
                    if (typeof result === 'string') { renderChart(body, result); } else { body.innerHTML = result.Table; }
                }).catch(function (error) { ShowError(id, error.message); });
            });
        }

        function refresh() {
            if (dashWidgets !== null) { loadWidgets(dashWidgets); return; }
            callPage('DrawDashboardNew', paramData()).then(loadWidgets).catch(function (error) { ShowError('Dashboard', error.message); });
        }

        document.addEventListener('DOMContentLoaded', refresh);
    </script>
</head>
<body>
    <form runat="server">
        <asp:ScriptManager runat="server" EnablePageMethods="true" />
        <input type="hidden" id="hidCurpage" runat="server" value="1" />
        <label>From <input id="fromDate" placeholder="dd/MM/yyyy" /></label>
        <label>To <input id="toDate" placeholder="dd/MM/yyyy" /></label>
        <select id="type"><option>Remittance</option><option>Billing</option></select>
        <select id="rejtype"><option>Initial</option><option>Final</option></select>
        <button type="button" onclick="refresh()">Show</button>
        <button id="btnPrev" runat="server" onserverclick="btnPrev_ServerClick">Prev</button>
        <button id="btnNext" runat="server" onserverclick="btnNext_ServerClick">Next</button>
        <div id="errors"></div>
        <div class="widget" id="InsProcedureStatus"><h3>Procedures</h3><div class="body"></div></div>
        <div class="widget" id="InsSurgeryStatus"><h3>Surgeries</h3><div class="body"></div></div>
        <div class="widget" id="InsPreApprovalStatus"><h3>Pre-approvals</h3><div class="body"></div></div>
        <div class="widget" id="InsUploadedFilesStatus"><h3>Uploaded files</h3><div class="body"></div></div>
        <div class="widget" id="InsHoldedClaimBillStatus"><h3>Held claims</h3><div class="body"></div></div>
        <div class="widget" id="InsSubmittedClaimBIlls"><h3>Submitted bills</h3><div class="body"></div></div>
        <div class="widget" id="InsEclaimSubBillsDetails"><h3>Bill status</h3><div class="body"></div></div>
        <div class="widget" id="InsResubFilesStatus"><h3>Resubmitted files</h3><div class="body"></div></div>
        <div class="widget" id="InsReimbursmentStatus"><h3>Reimbursements</h3><div class="body"></div></div>
        <div class="widget" id="EMRRejectionDetails"><h3>Rejections by denial code</h3><div class="body"></div></div>
        <div class="widget" id="EMRRejectionSummary"><h3>Rejection trend</h3><div class="body"></div></div>
        <div class="widget" id="SpecialityRejection"><h3>Non-recoverable claims</h3><div class="body"></div></div>
        <div class="widget" id="ExpDoctorDetails"><h3>Doctor licences expiring</h3><div class="body"></div></div>
        <div class="widget" id="ExpHospitalDetails"><h3>Hospital licences expiring</h3><div class="body"></div></div>
    </form>
</body>
</html>
