// The dashboard's panel loaders. Each calls its page method through PageMethods and fills
// #div<DBC_UNIQUEID>: chart XML through the chart renderer, the expiry and non-recoverable answers as
// the HTML tables they carry.

function LoadPanel(method, panel, params) {
    var args = params ? [params] : [];
    args.push(function (answer) {
        $('#div' + panel).empty();
        if (typeof answer === 'string') {
            if (answer) RenderChart(answer, '#div' + panel);
        } else {
            $('#div' + panel).html(answer.Table);
        }
    }, function (error) {
        ShowError('jsfunction', method, error.get_message());
    });
    PageMethods[method].apply(PageMethods, args);
}

// The main view's range: the master's dates.
function MainDates(more) {
    return $.extend({ fromDate: $('#txtfrm').val(), toDate: $('#txtTDate').val() }, more);
}

function Checked(name) {
    return $("input[name='" + name + "']:checked").val();
}

// A server control by the end of its client id, which differs by host.
function Control(id) {
    return $("[id$='_" + id + "']");
}

// The rejection view's parameters: what the filter copied into the hidden fields before Search.
function RejectionParams(rejtype) {
    return {
        fromDate: Control('hdnfrm').val(), toDate: Control('hdnto').val(), type: Control('hdnbasedon').val(), rejtype: rejtype,
        module: Control('hdnmodules').val(), clinic: Control('hdnmhcodes').val(), customer: Control('hdncustcode').val(),
        denial: Control('hdndenialcode').val(), amounttype: Control('hdnamounttype').val()
    };
}

function LoadProcedureDetailsChart() { LoadPanel('LoadProcedureChart', 'InsProcedureStatus', MainDates()); }
function LoadSurgeryDetailsChart() { LoadPanel('LoadSurgeryChart', 'InsSurgeryStatus', MainDates()); }
function LoadPreapprovalDetailsChart() { LoadPanel('LoadPreapprovalChart', 'InsPreApprovalStatus', MainDates()); }
function LoadFilesDetailsChart() { LoadPanel('LoadFilesChart', 'InsUploadedFilesStatus', MainDates()); }
function LoadSubmissionRsbmissionDetailsChart() {
    LoadPanel('LoadSubmissionRsbmissionChart', 'InsHoldedClaimBillStatus', MainDates({ Company: $('.TXTINSUR').val(), TpaCode: $('.TPA').val() }));
}
function LoadRejectedDetailsChart() { LoadPanel('LoadRejectedChart', 'InsSubmittedClaimBIlls', MainDates()); }
function LoadReSubmissionRAFilesDetailsChart() { LoadPanel('LoadReSubmissionBillsChart', 'InsEclaimSubBillsDetails', MainDates()); }
function LoadFilesResubDetailsChart() { LoadPanel('LoadResubFilesChart', 'InsResubFilesStatus', MainDates()); }
function LoadReimbursment() { LoadPanel('LoadReimbursment', 'InsReimbursmentStatus', MainDates()); }
function LoadEMRRejectionDetailsChart() { LoadPanel('LoadEMRRejectionDetailsChart', 'EMRRejectionDetails', MainDates({ type: Checked('type') })); }
function LoadEMRRejectionSummaryChart() { LoadPanel('LoadEMRRejectionSummaryChart', 'EMRRejectionSummary', MainDates({ type: Checked('Stype') })); }
function LoadSpecialityRejectionChart() { LoadPanel('LoadSpecialityBasedRejectionChart', 'SpecialityRejection', MainDates({ type: Checked('Sptype') })); }
function LoadDoctorExpiry() { LoadPanel('LoadExpiryDoctor', 'ExpDoctorDetails'); }
function LoadHospitalExpiry() { LoadPanel('LoadExpiryHospital', 'ExpHospitalDetails'); }
function LoadInitialRejectionDetailsChart() { LoadPanel('LoadRejectionDetailsChart', 'InitialRejectionDetails', RejectionParams('Initial')); }
function LoadFinalRejectionDetailsChart() { LoadPanel('LoadRejectionDetailsChart', 'FinalRejectionDetails', RejectionParams('Final')); }
function LoadInitialRejectionTrendAnalysisChart() { LoadPanel('LoadRejectionTrendDetailsChart', 'InitialRejectionTrendAnalysis', RejectionParams('Initial')); }
function LoadFinalRejectionTrendAnalysisChart() { LoadPanel('LoadRejectionTrendDetailsChart', 'FinalRejectionTrendAnalysis', RejectionParams('Final')); }
function LoadNonRecoverableClaimSummery() { LoadPanel('LoadNonRecoverableClaimSummery', 'NonRecoverableClaimSummery', RejectionParams('Final')); }

var Loaders = {
    InsProcedureStatus: LoadProcedureDetailsChart, InsSurgeryStatus: LoadSurgeryDetailsChart, InsPreApprovalStatus: LoadPreapprovalDetailsChart,
    InsUploadedFilesStatus: LoadFilesDetailsChart, InsHoldedClaimBillStatus: LoadSubmissionRsbmissionDetailsChart,
    InsSubmittedClaimBIlls: LoadRejectedDetailsChart, InsEclaimSubBillsDetails: LoadReSubmissionRAFilesDetailsChart,
    InsResubFilesStatus: LoadFilesResubDetailsChart, InsReimbursmentStatus: LoadReimbursment,
    EMRRejectionDetails: LoadEMRRejectionDetailsChart, EMRRejectionSummary: LoadEMRRejectionSummaryChart,
    SpecialityRejection: LoadSpecialityRejectionChart, ExpDoctorDetails: LoadDoctorExpiry, ExpHospitalDetails: LoadHospitalExpiry,
    InitialRejectionDetails: LoadInitialRejectionDetailsChart, FinalRejectionDetails: LoadFinalRejectionDetailsChart,
    InitialRejectionTrendAnalysis: LoadInitialRejectionTrendAnalysisChart, FinalRejectionTrendAnalysis: LoadFinalRejectionTrendAnalysisChart,
    NonRecoverableClaimSummery: LoadNonRecoverableClaimSummery
};
var RejectionPanels = '#divInitialRejectionDetails, #divFinalRejectionDetails, #divInitialRejectionTrendAnalysis, #divFinalRejectionTrendAnalysis, #divNonRecoverableClaimSummery';

// A panel's radio or inputs reload that panel.
$(document).on('change', '.LabDashBoard h1 input', function () {
    Loaders[$(this).closest('.LabDashBoard').find('.DashBoardDiv').attr('id').substring(3)]();
});

// The master's dates reload the panels of the view that is drawn.
$(document).on('change', '#txtfrm, #txtTDate', function () {
    PageMethods[$(RejectionPanels).length ? 'DrawDashboardIF' : 'DrawDashboardNew']({}, function (list) {
        $.each(list.split(','), function (i, panel) {
            if (Loaders[panel] && $('#div' + panel).length) Loaders[panel]();
        });
    });
});

$(document).on('click', '#btnRefresh', function () {
    Control('btnreload').click();
});

// btnIF switches to the rejection view: the filter while no rejection panel is drawn, the drawn
// panels once they are.
$(document).on('click', "input[id$='_btnIF']", function () {
    var drawn = $(RejectionPanels).length > 0;
    $('#dialog').toggle(!drawn);
    Control('divDashBoard').toggle(drawn);
});

// The filter's date-range choice fills From and To.
function DateText(date) {
    return ('0' + date.getDate()).slice(-2) + '/' + ('0' + (date.getMonth() + 1)).slice(-2) + '/' + date.getFullYear();
}

$(document).on('change', "select[id$='_ddldaterange'], select[id$='_ddlMonth'], select[id$='_ddlQuarter']", function () {
    var range = Control('ddldaterange').val(), year = new Date().getFullYear(), month = Control('ddlMonth'), from = null, to = null;
    Control('tdmonth').toggle(range === 'Monthly');
    Control('tdQuarter').toggle(range === 'Quarterly');
    if (range === 'Monthly') {
        if (!month.children().length) {
            for (var m = 0; m < 12; m++) month.append($('<option></option>').val(m).text(DateText(new Date(year, m, 1)).substring(3)));
        }
        from = new Date(year, +month.val(), 1);
        to = new Date(year, +month.val() + 1, 0);
    } else if (range === 'Quarterly') {
        var quarter = Control('ddlQuarter')[0].selectedIndex;
        from = new Date(year, 3 * quarter, 1);
        to = new Date(year, 3 * quarter + 3, 0);
    } else if (range === 'Yearly') {
        from = new Date(year, 0, 1);
        to = new Date(year, 11, 31);
    }
    if (from) {
        Control('txtfrm').val(DateText(from));
        Control('txtto').val(DateText(to));
    }
});

// A check-all box checks its list.
$(document).on('change', "input[id$='_ChkMarkall']", function () {
    $(this).closest('table').find('input:checkbox').prop('checked', this.checked);
});

// The codes checked in a list, comma separated; "" when its check-all box is checked.
function CheckedCodes(grid, code) {
    if (Control(grid).find("input[id$='_ChkMarkall']").prop('checked')) return '';
    return Control(grid).find('tr').filter(function () { return $(this).find('input:checkbox:checked').length > 0; })
        .find("input[id$='_" + code + "']").map(function () { return this.value; }).get().join(',');
}

// Search posts back from its own onclick, so the filter is copied into the hidden fields before
// that runs: in the capture phase of the click.
document.addEventListener('click', function (e) {
    if (!/_btnIFRejShow$/.test(e.target.id)) return;
    Control('hdnrange').val(Control('ddldaterange').val());
    Control('hdnfrm').val(Control('txtfrm').val());
    Control('hdnto').val(Control('txtto').val());
    Control('hdnmodules').val(Control('ddlType').val());
    Control('hdnbasedon').val(Control('ddlbasedon').val());
    Control('hdnamounttype').val(Control('ddlbasedonamount').val());
    Control('hdnmhcodes').val(CheckedCodes('grdClinic', 'hdnmhcode'));
    Control('hdncustcode').val(CheckedCodes('grdcustomer', 'hdncucode'));
    Control('hdndenialcode').val(CheckedCodes('grdrejcategory', 'hdncategory'));
}, true);
