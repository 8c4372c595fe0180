' Builds the insurance dashboard's panel markup from the dashboard settings table, injects it into
' divDashBoard, and registers a script of chart-loader calls that fill each panel in the browser.
' DrawDashboard renders the main, paged view and leaves out five rejection-analysis panels. If one
' of those falls in its range, it binds the clinic, customer and category lists and scripts a
' click on btnIF. DrawDashboardIFRejection renders only those five panels, with titles built from
' the hdnbasedon and hdnamounttype hidden fields. In both views a panel's inner container id is
' "div" followed by the row's DBC_UNIQUEID, and both methods refresh hdnpath from the hospital
' settings.
#Region " References "

Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports System.Globalization
Imports System.Linq
Imports System.Text

#End Region

Partial Public Class Insurance_InsDashBoard
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Renders one page of the main dashboard for the group and module. An nDashpgCount of 1 means
    ''' rows 0 to 5, and any other value means every row from index 6 on. Besides the panel HTML and
    ''' loader script, it sets the visibility of divButtons, btnPrev and btnNext, and ends with the
    ''' hospital licence expiry check.
    ''' </summary>
    Private Sub DrawDashboard(GrpCode As Object, ModuleName As String, ByVal nDashpgCount As Integer)
        Dim dtDashBoard As DataTable = New InsuranceBLL().GetDashboardSettings(GrpCode, ModuleName)
        Dim nTo As Integer, nFrom As Integer, tpano As Integer
        Dim sbDashBoard As StringBuilder = New StringBuilder()
        Dim sScript As String = ""

        ' nFrom is both the page size and the index where the second page starts; tpano is the row
        ' cursor and nTo the exclusive end row.
        nFrom = 6
        tpano = 0
        nTo = 0

        Dim nFlag As Integer = 0
        Dim objsettingsbll As New SettingsBLL
        Dim objHospitalSettingsDto As New HospitalSettingsDto
        objHospitalSettingsDto = objsettingsbll.GetHospitalSettings
        ' hdnpath is set before the table is inspected, so it is refreshed even when there are no
        ' dashboard rows.
        hdnpath.Value = objHospitalSettingsDto.HmsPath


        If Not IsNothing(dtDashBoard) Then

            If dtDashBoard.Rows.Count > 0 Then
                Dim TotCnt As Integer
                TotCnt = dtDashBoard.Rows.Count

                ' The paging buttons only appear when there are more than six panels, because six
                ' fit on one page. Mono's Style.Remove leaves the markup's display:none in the
                ' rendered style, so the buttons are shown by setting display instead.
                If TotCnt > 6 Then
                    divButtons.Style.Add("display", "block")
                Else
                    divButtons.Style.Add("display", "none")
                End If

                ' Only counts above 1 show btnPrev; a count of 0 or below hides it but is still
                ' treated below as a later page, because only exactly 1 selects the first page.
                If nDashpgCount > 1 Then
                    btnPrev.Visible = True
                Else
                    btnPrev.Visible = False
                End If

                ' With 10 rows, page 1 gives nTo 6 and tpano 0, so rows 0 to 5 are drawn and
                ' btnNext shows. Page 2 gives nTo 10 and tpano 6, so rows 6 to 9 are drawn and
                ' btnNext hides. Any page above 2 repeats page 2. With 4 rows, page 1 clamps nTo
                ' from 6 to 4 and hides btnNext. With 5 rows, page 2 starts at 6 and draws
                ' nothing.
                nTo = IIf(nDashpgCount = 1, nFrom, TotCnt)

                If nTo > TotCnt Then
                    nTo = TotCnt
                End If
                ' tpano is still 0 here, so a later page always starts at index 6; there is no
                ' offset beyond the second page.
                tpano = IIf(nDashpgCount = 1, 0, tpano + nFrom)
                If nTo = TotCnt Then
                    btnNext.Visible = False
                Else
                    btnNext.Visible = True
                End If
                While tpano < nTo
                    ' The five rejection-analysis panels are not drawn in this view and only raise
                    ' nFlag. Because the condition uses And rather than AndAlso, all five
                    ' late-bound comparisons run for every row.
                    If dtDashBoard.Rows(tpano)("DBC_UNIQUEID") <> "InitialRejectionDetails" And dtDashBoard.Rows(tpano)("DBC_UNIQUEID") <> "FinalRejectionDetails" And dtDashBoard.Rows(tpano)("DBC_UNIQUEID") <> "InitialRejectionTrendAnalysis" And dtDashBoard.Rows(tpano)("DBC_UNIQUEID") <> "FinalRejectionTrendAnalysis" And dtDashBoard.Rows(tpano)("DBC_UNIQUEID") <> "NonRecoverableClaimSummery" Then
                        ' The outer panel div takes DB_CODE as its id, and the settings values are
                        ' concatenated into the markup as they are.
                        sbDashBoard.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' id='" & dtDashBoard.Rows(tpano)("DB_CODE") & "'>")


                        If dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "InsHoldedClaimBillStatus" Then
                            ' The held-claims header adds a TPA text box and an insurance text
                            ' box, each paired with a hidden input.
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/><input id='txtTpa' runat='server' autocomplete='off' class='TPA' placeholder='Select Tpa' style='width: 24%;margin-left: 38%;' type='text' /> <input id='txttpacod' class='TPACOD' runat='server' type='hidden' /><input id='txtInsur' runat='server' autocomplete='off' class='TXTINSUR' placeholder='Select Insurance ' style='width: 25%'  type='text' /><input id='Hidden2' class='INSCOD' runat='server' type='hidden' /> </h1>")
                        ElseIf dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "InsSubmittedClaimBIlls" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/>  </h1>")
                        ElseIf dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "EMRRejectionDetails" Then
                            ' The three rejection panels use separate radio group names (type,
                            ' Stype, Sptype), so each panel's Remittance/Bill choice is
                            ' independent and starts on Remittance.
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/><input id='rdoRemiD' runat='server' style='width: 4%;margin-left: 35%;margin-top: 2%;' type='radio' checked='true' Name='type' value='Remittance' />Based On Remittance <input id='rdoBillD' runat='server' style='width: 5%;' type='radio'  name='type' value='Bill' />Based On Bill </h1>")
                        ElseIf dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "EMRRejectionSummary" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/><input id='rdoRemiS' runat='server' style='width: 4%;margin-left: 35%;margin-top: 2%;' type='radio' checked='true' Name='Stype' value='Remittance' />Based On Remittance <input id='rdoBillS' runat='server' style='width: 5%;' type='radio'  name='Stype' value='Bill' />Based On Bill </h1>")
                        ElseIf dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "SpecialityRejection" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/><input id='rdoRemi' runat='server' style='width: 4%;margin-left: 35%;margin-top: 2%;' type='radio' checked='true' Name='Sptype' value='Remittance' />Based On Remittance <input id='rdoBill' runat='server' style='width: 5%;' type='radio'  name='Sptype' value='Bill' />Based On Bill </h1>")
                        ElseIf dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "ExpDoctorDetails" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/>  </h1>")
                        ElseIf dtDashBoard.Rows(tpano)("DBC_UNIQUEID") = "ExpHospitalDetails" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "' style=''>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "<br/>  </h1>")
                        Else
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(tpano)("DBC_DASHBOARDNOTE") & "'>" & dtDashBoard.Rows(tpano)("DBC_DISPLAYNAME") & "  </h1>")
                        End If

                        ' The inner DashBoardDiv carries the row's graph dimension and graph type
                        ' in data-dim and data-type, next to the "div" plus DBC_UNIQUEID id.
                        sbDashBoard.AppendLine(" <div class='DashBoardDiv' style='margin-top:12px;' id='div" & dtDashBoard.Rows(tpano)("DBC_UNIQUEID") & "' data-dim='" & dtDashBoard.Rows(tpano)("GRAPHDIMENSION") & "' data-type='" & dtDashBoard.Rows(tpano)("GRAPHTYPE") & "'>")
                        sbDashBoard.AppendLine("</div>")
                        sbDashBoard.AppendLine("</div>")


                        ' Loader calls build up in row order into one script string. A row whose
                        ' DBC_UNIQUEID is not listed still gets its empty container, but no loader
                        ' call.
                        Select Case dtDashBoard.Rows(tpano)("DBC_UNIQUEID")
                            Case "InsProcedureStatus"
                                sScript = sScript & "LoadProcedureDetailsChart();"
                            Case "InsSurgeryStatus"
                                sScript = sScript & "LoadSurgeryDetailsChart();"
                            Case "InsPreApprovalStatus"
                                sScript = sScript & "LoadPreapprovalDetailsChart();"
                            Case "InsUploadedFilesStatus"
                                sScript = sScript & "LoadFilesDetailsChart();"
                            Case "InsHoldedClaimBillStatus"
                                sScript = sScript & "LoadSubmissionRsbmissionDetailsChart();"
                            Case "InsSubmittedClaimBIlls"
                                sScript = sScript & "LoadRejectedDetailsChart();"
                            Case "InsEclaimSubBillsDetails"
                                sScript = sScript & "LoadReSubmissionRAFilesDetailsChart();"
                            Case "InsResubFilesStatus"
                                sScript = sScript & "LoadFilesResubDetailsChart();"
                            Case "InsReimbursmentStatus"
                                sScript = sScript & "LoadReimbursment();"
                            Case "EMRRejectionDetails"
                                sScript = sScript & "LoadEMRRejectionDetailsChart();"
                            Case "EMRRejectionSummary"
                                sScript = sScript & "LoadEMRRejectionSummaryChart();"
                            Case "SpecialityRejection"
                                sScript = sScript & "LoadSpecialityRejectionChart();"
                            Case "ExpDoctorDetails"
                                sScript = sScript & "LoadDoctorExpiry();"
                            Case "ExpHospitalDetails"
                                sScript = sScript & "LoadHospitalExpiry();"
                        End Select
                    Else
                        ' nFlag is raised only when a rejection-analysis row lies inside the
                        ' current page's range (tpano to nTo), not anywhere in the table.
                        nFlag = 1

                    End If

                    tpano = tpano + 1
                End While

            End If


        End If
        ' The list binding and the scripted btnIF click depend on nFlag, so a page range with no
        ' rejection-analysis row skips both.
        If nFlag = 1 Then
            BindClinic()
            BindCustomer()
            BindCategory()
            RunScript("$('#" & btnIF.ClientID & "').click();", True)

        End If

        ' Assigning InnerHtml replaces the whole content of divDashBoard, so only the panels of
        ' this page remain. The loader script is registered after the markup is built.
        divDashBoard.InnerHtml = sbDashBoard.ToString()
        objGenFun.RunScript(Me, sScript, True)


        Dim sInsuranceBLL As InsuranceBLL = New InsuranceBLL()
        Dim GenFunction As GenFunction = New GenFunction()
        Dim dt As DataTable
        Dim currdate As DateTime
        Dim Dates As DateTime
        currdate = DateTime.Now
        ' AddDays(0) leaves the current date and time unchanged, so the expiry lookup uses the
        ' present moment, scoped to the location that GetHospitalHOC returns.
        Dates = currdate.AddDays(0)
        Dim ModuleLoc As String
        ModuleLoc = sInsuranceBLL.GetHospitalHOC
        dt = sInsuranceBLL.GetHospitalExpiryalert(Dates, ModuleLoc)


        ' Any returned row raises the licence prompt, whatever it contains, while a null or empty
        ' table raises nothing. The check runs on every draw, including later pages.
        If Not IsNothing(dt) Then
            If dt.Rows.Count > 0 Then
                objGenFun.RunScript(Me, "UserMsgBox('License of Hospital Expired, Do you want to Continue ?', 'License Notification')", True)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Renders the rejection-analysis view. It scans every row of the settings table without
    ''' paging, and only the five rejection panels get markup. Their titles depend on hdnbasedon and
    ''' hdnamounttype, and the date fields and filter lists are reset at the end.
    ''' </summary>
    Private Sub DrawDashboardIFRejection(GrpCode As Object, ModuleName As String, ByVal nDashpgCount As Integer)
        Dim dtDashBoard As DataTable = New InsuranceBLL().GetDashboardSettings(GrpCode, ModuleName)
        Dim nCouIn As Integer
        Dim sbDashBoard As StringBuilder = New StringBuilder()
        Dim sScript As String = ""


        Dim objsettingsbll As New SettingsBLL
        Dim objHospitalSettingsDto As New HospitalSettingsDto
        objHospitalSettingsDto = objsettingsbll.GetHospitalSettings
        hdnpath.Value = objHospitalSettingsDto.HmsPath


        If Not IsNothing(dtDashBoard) Then

            If dtDashBoard.Rows.Count > 0 Then
                ' The paging buttons are hidden because this view draws all of its panels at once.
                divButtons.Style.Add("display", "none")
                nCouIn = 0
                ' Each drawing branch falls through to the shared inner container and loader code
                ' below, so nCouIn must not change inside a branch.
                While nCouIn < dtDashBoard.Rows.Count

                    If dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID") = "InitialRejectionDetails" Then
                        sbDashBoard.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' style='margin-top:0px;height:215px;width:48%' id='" & dtDashBoard.Rows(nCouIn)("DB_CODE") & "'>")
                        ' hdnbasedon picks the title suffix: "Remittance" or "Bill". Any other
                        ' value, including an empty one, leaves the panel without an h1 while its
                        ' div is still drawn.
                        If hdnbasedon.Value = "Remittance" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Remittance </h1>")
                        ElseIf hdnbasedon.Value = "Bill" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Bill</h1>")
                        End If

                    ElseIf dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID") = "FinalRejectionDetails" Then
                        sbDashBoard.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' style='margin-top:0px;height:215px;width:48%' id='" & dtDashBoard.Rows(nCouIn)("DB_CODE") & "'>")
                        If hdnbasedon.Value = "Remittance" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Remittance</h1>")
                        ElseIf hdnbasedon.Value = "Bill" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Bill</h1>")
                        End If

                    ElseIf dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID") = "InitialRejectionTrendAnalysis" Then
                        ' The trend panels differ from the detail panels by a 4px top margin and
                        ' by an amount-type note in the title.
                        sbDashBoard.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' style='margin-top:4px;height:215px;width:48%' id='" & dtDashBoard.Rows(nCouIn)("DB_CODE") & "'>")
                        If hdnbasedon.Value = "Remittance" Then
                            ' The amount type comes from a hidden field and is HTML-encoded before
                            ' insertion, unlike the values from the settings table.
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Remittance ( % Based On " & Server.HtmlEncode(hdnamounttype.Value) & " )</h1>")
                        ElseIf hdnbasedon.Value = "Bill" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Bill ( % Based On " & Server.HtmlEncode(hdnamounttype.Value) & " )</h1>")
                        End If

                    ElseIf dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID") = "FinalRejectionTrendAnalysis" Then
                        sbDashBoard.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' style='margin-top:4px;height:215px;width:48%' id='" & dtDashBoard.Rows(nCouIn)("DB_CODE") & "'>")
                        If hdnbasedon.Value = "Remittance" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Remittance ( % Based On " & Server.HtmlEncode(hdnamounttype.Value) & " )</h1>")
                        ElseIf hdnbasedon.Value = "Bill" Then
                            sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:98.4%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & " Based On Bill ( % Based On " & Server.HtmlEncode(hdnamounttype.Value) & " )</h1>")
                        End If

                    ElseIf dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID") = "NonRecoverableClaimSummery" Then
                        ' The non-recoverable summary is a short strip, 77px high and 97.2% wide,
                        ' and its title ignores hdnbasedon.
                        sbDashBoard.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' style='margin-top:3px;height:77px;width:97.2%' id='" & dtDashBoard.Rows(nCouIn)("DB_CODE") & "'>")
                        sbDashBoard.AppendLine("<h1 title='" & dtDashBoard.Rows(nCouIn)("DBC_DASHBOARDNOTE") & "' style='width:99.2%'>" & dtDashBoard.Rows(nCouIn)("DBC_DISPLAYNAME") & "<br/>  </h1>")
                    Else
                        ' Panels of the main view get no container in this view.
                        nCouIn = nCouIn + 1
                        ' The index is advanced before Continue While; without that step the loop
                        ' would test the same row forever.
                        Continue While
                    End If
                    ' The inner container uses the same id pattern and data attributes as in the
                    ' main view.
                    sbDashBoard.AppendLine(" <div class='DashBoardDiv' style='margin-top:12px;' id='div" & dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID") & "' data-dim='" & dtDashBoard.Rows(nCouIn)("GRAPHDIMENSION") & "' data-type='" & dtDashBoard.Rows(nCouIn)("GRAPHTYPE") & "'>")
                    sbDashBoard.AppendLine("</div>")
                    sbDashBoard.AppendLine("</div>")


                    ' Only the five drawn IDs reach this point, so each drawn panel gets exactly
                    ' one loader call.
                    Select Case dtDashBoard.Rows(nCouIn)("DBC_UNIQUEID")

                        Case "InitialRejectionDetails"
                            sScript = sScript & "LoadInitialRejectionDetailsChart();"
                        Case "FinalRejectionDetails"
                            sScript = sScript & "LoadFinalRejectionDetailsChart();"
                        Case "InitialRejectionTrendAnalysis"
                            sScript = sScript & "LoadInitialRejectionTrendAnalysisChart();"
                        Case "FinalRejectionTrendAnalysis"
                            sScript = sScript & "LoadFinalRejectionTrendAnalysisChart();"
                        Case "NonRecoverableClaimSummery"
                            sScript = sScript & "LoadNonRecoverableClaimSummery();"
                    End Select


                    nCouIn = nCouIn + 1
                End While
            End If
        End If
        divDashBoard.InnerHtml = sbDashBoard.ToString()
        objGenFun.RunScript(Me, sScript, True)
        ' Both date fields are reset to today on every draw. "dd/MM/yyyy" pads day and month to
        ' two digits, and "/" is replaced by the date separator of the installed UI culture, so a
        ' culture that uses "." or "-" produces that separator.
        txtfrm.Value = DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InstalledUICulture)
        txtto.Value = DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InstalledUICulture)

        ' Unlike DrawDashboard, where binding depends on nFlag, this view always binds the clinic,
        ' customer and category lists, after the loader script is registered.
        BindClinic()
        BindCustomer()
        BindCategory()
    End Sub
End Class
