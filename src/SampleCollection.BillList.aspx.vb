Imports System.Web.UI
Imports System.IO
Imports System.Data
Imports System.Web.Services
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class LabResult_SampleCollection
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filters the bills returned by GetCurrentDayBill and binds them to RptBillDetails, then fills
    ''' the category counters and allergy markers. Three filter strings are built: strSearch from
    ''' the main IP/OP radios, ConCatJoin from the patient code, procedure groups and summary
    ''' radios, and ConCatIPOP from the counts kept in ViewState. They are joined with AND into one
    ''' DataTable.Select expression that runs in memory. Any exception, including a bad filter
    ''' expression, is logged and reported with a generic warning rather than raised.
    ''' </summary>
    Public Sub LoadBillDetails(Optional PatientNo As String = "", Optional ptcode As String = "", Optional pgcode As String = "", Optional NS_CODE As String = "", Optional Bmno As String = "", Optional ipop As String = "")
        Try
            Dim strSearch As String = "", ConCatJoin As String = "", IPCount As Integer = 0, OPCount As Integer = 0
            ' A missing ViewState entry converts to 0, so with neither count stored the page takes
            ' the "all" branch below.
            IPCount = Me.ViewState("IPCount")
            OPCount = Me.ViewState("OPCount")
            Dim ConCatIPOP As String = ""
            ' When exactly one of IP or OP is present, that main radio is preselected and rows are
            ' limited to it. hidCuripop is set only when it is still empty, so a choice the user
            ' already made is kept. When both are present or both are absent, All is selected and
            ' no IP/OP restriction is added.
            If IPCount > 0 And OPCount <= 0 Then
                ConCatIPOP = " [OPIP] ='I'   "
                Me.radIPMain.Checked = True
                If hidCuripop.Value = "" Then
                    hidCuripop.Value = "I"
                End If
            ElseIf IPCount <= 0 And OPCount > 0 Then
                Me.RadOPMain.Checked = True
                ConCatIPOP = " [OPIP] ='O'   "
                If hidCuripop.Value = "" Then
                    hidCuripop.Value = "O"
                End If
            Else
                Me.RadMainAll.Checked = True
                If hidCuripop.Value = "" Then
                    hidCuripop.Value = "ALL"
                End If
                ConCatIPOP = " "
            End If
            ' strSearch always ends up non-empty. IP gives [OPIP]='I', OP gives [OPIP]='O', and
            ' anything else admits both values.
            strSearch = ""
            If Me.radIPMain.Checked = True Then
                If strSearch.Trim.Length > 0 Then
                    strSearch = strSearch & " AND [OPIP] ='I' "
                Else
                    strSearch = " [OPIP] ='I' "
                End If
            ElseIf Me.RadOPMain.Checked = True Then
                If strSearch.Trim.Length > 0 Then
                    strSearch = strSearch & " AND [OPIP] ='O' "
                Else
                    strSearch = " [OPIP] ='O' "
                End If
            Else
                strSearch = " [OPIP] IN ('O','I') "
            End If


            ' A patient code narrows the rows to that code. Single quotes are doubled so the value
            ' stays one literal inside the filter.
            If ptcode = "" Then

            Else
                If IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [OPIP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [OPIP] ='O' "
                End If
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [BMC_PTCODE]='" & ptcode.Replace("'", "''") & "'"
                Else
                    ConCatJoin = " [BMC_PTCODE]='" & ptcode.Replace("'", "''") & "'"
                End If
            End If

            ' Procedure groups are not filtered here. pgcode goes to GetCurrentDayBill with its
            ' trailing comma removed, and only the IP/OP restriction is added, and only when
            ' ConCatJoin is still empty.
            If pgcode = "" Then
            Else
                If ConCatJoin.Trim.Length > 0 Then
                ElseIf IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [OPIP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [OPIP] ='O' "
                End If
                pgcode = pgcode.TrimEnd(",")
            End If

            ' At most one summary radio applies, checked in this order, and each adds its own
            ' condition to ConCatJoin. The VIP branch restricts on BMC_IPOP where the others use
            ' OPIP.
            If RadIp.Checked = True Then
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [OPIP] ='I' "
                Else
                    ConCatJoin = " [OPIP] ='I' "
                End If
            ElseIf RadOP.Checked = True Then
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [OPIP] ='O' "
                Else
                    ConCatJoin = " [OPIP] ='O' "
                End If
            ElseIf radHPSum.Checked = True Then
                If ConCatJoin.Trim.Length > 0 Then
                ElseIf IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [OPIP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [OPIP] ='O' "
                End If
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [TSC_URGENT]='H' "
                Else
                    ConCatJoin = " [TSC_URGENT]='H' "
                End If
            ElseIf radVIPSum.Checked = True Then
                If ConCatJoin.Trim.Length > 0 Then
                ElseIf IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [BMC_IPOP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [BMC_IPOP] ='O' "
                End If
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [PTC_PTTYPE]='VI' "
                Else
                    ConCatJoin = " [PTC_PTTYPE]='VI' "
                End If
            ElseIf RadVVIPSum.Checked = True Then
                If ConCatJoin.Trim.Length > 0 Then
                ElseIf IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [OPIP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [OPIP] ='O' "
                End If
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [PTC_PTTYPE]='VV' "
                Else
                    ConCatJoin = " [PTC_PTTYPE]='VV' "
                End If
            ElseIf radEmerg.Checked = True Then
                If ConCatJoin.Trim.Length > 0 Then
                ElseIf IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [OPIP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [OPIP] ='O' "
                End If
                If ConCatJoin.Trim.Length > 0 Then
                    ConCatJoin = ConCatJoin & " AND [BMC_ER]='Y' "
                Else
                    ConCatJoin = " [BMC_ER]='Y' "
                End If
            Else
                ' With no summary radio chosen, only the IP/OP restriction is added, and only when
                ' ConCatJoin is still empty.
                If ConCatJoin.Trim.Length > 0 Then
                ElseIf IPCount > 0 And OPCount <= 0 Then
                    ConCatJoin = " [OPIP] ='I' "
                ElseIf IPCount <= 0 And OPCount > 0 Then
                    ConCatJoin = " [OPIP] ='O' "
                End If
            End If




            ' Dates are parsed with the same dd/MM/yyyy pattern that btnshow_ServerClick uses. The
            ' text values passed to the query have their single quotes doubled.
            Dim dtFrom As Date, dtTo As Date
            _genFn.ConvertToDate(txtFdate.Value, dtFrom, "dd/MM/yyyy")
            _genFn.ConvertToDate(txtTdate.Value, dtTo, "dd/MM/yyyy")
            DtBillDet = New SampleCollectionBLL().GetCurrentDayBill(PatientNo.Replace("'", "''"), Session("HoCode").ToString().Trim, "", NS_CODE.Trim, pgcode.Trim, dtFrom, dtTo, "Y", Bmno.Replace("'", "''"), txtPatName.Value.Replace("'", "''"), ipop, txtSeriveNo.Value.Trim.Replace("'", "''"), txtmobileno.Value.Trim.Replace("'", "''"), "", "")
            If DtBillDet.Rows.Count > 0 Then
                ' tdt keeps a copy of every fetched row for the counters below, apart from the
                ' rows bound to the repeater.
                Dim tdt As DataTable = DtBillDet.Copy
                Dim strFil As String = ""
                ' For example, with both counts zero, no patient code and no summary radio, strFil
                ' is just [OPIP] IN ('O','I'). ConCatIPOP is blank in that case, so nothing is
                ' appended.
                If strSearch.Trim.Length > 0 Then
                    If ConCatJoin.Trim.Length > 0 Then
                        strFil = strSearch + " AND " + ConCatJoin
                    Else
                        strFil = strSearch
                    End If
                Else
                    strFil = ConCatJoin
                End If
                If ConCatIPOP.Trim.Length > 0 Then
                    If strFil.Trim.Length > 0 Then
                        strFil = strFil + " and " + ConCatIPOP
                    End If
                End If

                ' CopyToDataTable throws when nothing matches, so the Select count is checked
                ' first. With no match, an empty table is bound and the grid shows no rows.
                Dim dtOut As New DataTable
                If DtBillDet.Select(strFil).Count > 0 Then
                    dtOut = DtBillDet.Select(strFil, "BILLDATE DESC").CopyToDataTable
                End If
                RptBillDetails.DataSource = dtOut
                RptBillDetails.DataBind()
                ' A single result is selected automatically: client script clicks its checkbox
                ' after the page loads.
                If dtOut.Rows.Count = 1 Then
                    _genFn.RunScript(Me, "$('#" & RptBillDetails.Items(0).FindControl("chkItems").ClientID & "').click();", True)
                End If

                Dim vvipCnt, vipCnt, ipCnt, opCnt, emrgCnt, hpCnt As Integer
                If strFil.Trim.Length > 0 Then
                    vvipCnt = tdt.Select(strFil & " and [PTC_PTTYPE]='VV'").Count
                    vipCnt = tdt.Select(strFil & " and [PTC_PTTYPE]='VI'").Count
                    ipCnt = tdt.Select(strFil & " and [OPIP] ='I'").Count
                    opCnt = tdt.Select(strFil & " and [OPIP] ='O'").Count
                    emrgCnt = tdt.Select(strFil & " and [BMC_ER] ='Y'").Count
                    hpCnt = tdt.Select(strFil & " and [TSC_URGENT] ='H'").Count
                    divtotReq.InnerText = tdt.Select(strFil).Count
                Else
                    vvipCnt = tdt.Select("[PTC_PTTYPE]='VV'").Count
                    hpCnt = tdt.Select("[TSC_URGENT]='H'").Count
                    ipCnt = tdt.Select("[OPIP] ='I'").Count
                    opCnt = tdt.Select("[OPIP] ='O'").Count
                    emrgCnt = tdt.Select("[BMC_ER] ='Y'").Count
                    vipCnt = tdt.Select(" [PTC_PTTYPE]='VI'").Count
                    divtotReq.InnerText = tdt.Select.Count
                End If
                ' The same counts are written to two sets of elements on the page.
                VIPCount.InnerText = vipCnt
                VVIPCount.InnerText = vvipCnt
                HPCount.InnerText = hpCnt
                DivIPCount.InnerText = ipCnt
                DivOpCount.InnerText = opCnt
                DivEmrgCount.InnerText = emrgCnt


                divVvipReq.InnerText = vvipCnt
                divVipreq.InnerText = vipCnt
                divHpReq.InnerText = hpCnt
                divIp.InnerText = ipCnt
                divOP.InnerText = opCnt
                divEmerg.InnerText = emrgCnt


                Dim ObjAllergy As New AllergiesBLL
                Dim dt As New DataTable
                Dim dtpart As DataTable
                ' Two allergy lookups, of kinds D and X, are made for every bound row, and the
                ' marker shows when either returns at least one row. AndAlso binds tighter than
                ' Or, so each null check guards its own table.
                For j As Integer = 0 To Me.RptBillDetails.Items.Count - 1
                    Dim objRep As Repeater = Me.RptBillDetails
                    Dim strPatientNo As String = CType(objRep.Items(j).FindControl("hidPatientNo"), HtmlControls.HtmlInputHidden).Value
                    dt = ObjAllergy.RetrieveAsDt(strPatientNo, 50, "D")
                    dtpart = ObjAllergy.RetrieveAsDt(strPatientNo, 50, "X")
                    If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Or (Not IsNothing(dtpart) AndAlso dtpart.Rows.Count > 0) Then
                        objRep.Items(j).FindControl("divAllergy").Visible = True
                    Else
                        objRep.Items(j).FindControl("divAllergy").Visible = False
                    End If
                Next
            Else
                ' When the query returns no rows, an empty table is bound so the repeater is
                ' cleared.
                RptBillDetails.DataSource = New DataTable()
                RptBillDetails.DataBind()
            End If
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Warning','Error on loading results ');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a database null to "" and returns any other value converted to String.
    ''' </summary>
    Protected Function NULLcheck(ByVal ObjData As Object) As String
        If IsDBNull(ObjData) = True Then
            Return ""
        Else
            Return ObjData
        End If

    End Function



    ''' <summary>
    ''' Builds the HTML of the procedure-group picker into divNurseStationSel. Groups come from
    ''' GetProcedureGroups for the request's Module value and the session user, sorted by PGC_DESC.
    ''' </summary>
    Public Sub FillProcedures()
        Dim dtGroups As DataTable
        Dim activeInActive, ckecked As String
        Dim sb As String = ""
        activeInActive = ""
        ckecked = ""
        Dim i As Integer = 0
        Dim objProc As New LabResultBLL

        dtGroups = objProc.GetProcedureGroups(Request("Module"), Session("UserCode"))

        ' The selection is read before the loop because the loop appends to hdnNSCode. Later rows
        ' must still be compared with the original selection.
        Dim selectedGroups As String = Me.hdnNSCode.Value
        If dtGroups.Rows.Count > 0 Then
            sb = "<ul style='padding:0px;margin-top:0px;min-width:230px !important'><span style=""line-height: 18px;margin-left:0px;width:100%;box-sizing:border-box;margin-top: 0px;"" class='DocSelTitle'><input type='checkbox' id='ChkAll' runat='server' style='float: left;margin-right: 19px;'/>Change Procedure Groups</span> <img id='imgNurseClose' src='../Img/whiteclose.png' title='Close' class='BoxClose' style='background: rgb(100, 93, 93);opacity: unset;width: 14px;background: rgb(211, 71, 27);top:6px; height: 14px;padding:3px;margin-right: 0px;margin-top:18px;'>"
            sb = sb & "<div style='width:100%;box-sizing:border-box;max-height:265px;margin-bottom:5px;overflow-y:auto'>"
            For Each rw In dtGroups.Select("", "PGC_DESC")
                ' With no selection, every group is shown checked. Otherwise a group is checked
                ' when its PG_CODE occurs anywhere in the stored text, which is a substring test
                ' rather than an exact match per code.
                If selectedGroups <> "" Then
                    If selectedGroups.Contains(rw("PG_CODE").ToString) Then
                        activeInActive = " class='Active' "
                        ckecked = " checked='checked' "
                    Else
                        activeInActive = ""
                        ckecked = ""
                    End If
                Else
                    activeInActive = " class='Active' "
                    ckecked = " checked='checked' "
                End If
                ' Checkbox ids are numbered from 1 in display order, giving chkProcedure1,
                ' chkProcedure2 and so on.
                i = i + 1
                sb = sb & "<li data-Nscode=" & rw("PG_CODE") & "><a style='width:100% !important;box-sizing:border-box;height:30px;' href='#' " & activeInActive & "><input type='checkbox' " & ckecked & " id=chkProcedure" & i.ToString & " style='float: left;margin-right: 19px;top: 3px;'/>" & Trim(StrConv(Trim(rw("PGC_DESC")), VbStrConv.ProperCase)) & "</a></li>"
                ' Every group is appended as a quoted code and a comma, checked or not, so after
                ' the call hdnNSCode holds all codes. For example, groups A and B on an empty
                ' value give "'A','B',".
                hdnNSCode.Value = hdnNSCode.Value.Trim & "'" & rw("PG_CODE") & "',"


            Next
            sb = sb & "</div>"
            sb = sb & "</ul>"
            sb = sb & "<div style='width:100%;box-sizing:border-box;text-align:center;background-color: #f1f1f1;'>"
            sb = sb & "<input type='button' class='NewButton' id='btnNurseOk' value='OK' runat='server' style='width: 55px;margin-top: 5px;margin-bottom: 5px;'/>"
            sb = sb & "<input type='button' class='NewButton' id='btnNurseClose' value='Cancel' runat='server' style='width: 55px;margin-left: 4px' />"
            sb = sb & "</div>"
            divNurseStationSel.InnerHtml = sb
        Else
            ' When there are no groups, the picker is emptied and hidden on the client.
            divNurseStationSel.InnerHtml = ""
            _genFn.RunScript(Me, "$('#divNurseStationSel').hide();", True)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the bill list from the hidden filter values. It skips the date check and the patient
    ''' and bill number normalisation that btnshow_ServerClick applies.
    ''' </summary>
    Protected Sub btndummy_ServerClick(sender As Object, e As EventArgs) Handles btndummy.ServerClick
        ' A blank patient-type box clears the patient code, so LoadBillDetails receives no patient
        ' code to filter on.
        If txtserpattype.Value = "" Then
            hidptype.Value = ""
        End If
        Dim ipop As String = ""
        Dim selctedipop As String = hidCuripop.Value
        ' Only I, O and ALL are passed on. Any other value of hidCuripop sends an empty ipop.
        If selctedipop = "I" Then
            ipop = "I"
        ElseIf selctedipop = "O" Then
            ipop = "O"
        ElseIf selctedipop = "ALL" Then
            ipop = "ALL"
        End If
        ' The trailing commas left by FillProcedures and FillNursingStation are trimmed before the
        ' lists go to the query.
        LoadBillDetails(txtID.Value.Trim, hidptype.Value, hdnNSCode.Value.Trim.TrimEnd(","), hidNurSations.Value.TrimEnd(","), txtBillID.Value.Trim, ipop)
        hidtrclicked.Value = "N"
        ' hidCuripop is read again after LoadBillDetails, which may have filled it from an empty
        ' value, so the highlighted button matches the default it chose. Any other value leaves
        ' the buttons unchanged.
        Select Case hidCuripop.Value
            Case "I"

                _genFn.RunScript(Me, "$('.ALL').removeClass('ActiveButton');$('.DPButtonMiddle').addClass('ActiveButton');", True)
            Case "O"

                _genFn.RunScript(Me, "$('.ALL').removeClass('ActiveButton');$('.OIButtonRight').addClass('ActiveButton');", True)
            Case "ALL"

                _genFn.RunScript(Me, "$('.ALL').removeClass('ActiveButton');$('.IOButtonLeft').addClass('ActiveButton');", True)
        End Select
    End Sub


    ''' <summary>
    ''' Builds the nursing-station picker into divNurstations the same way FillProcedures builds the
    ''' group picker. It uses the stations for the session's HoCode, sorted by NSC_DESC, and
    ''' collects every NS_CODE in hidNurSations.
    ''' </summary>
    Public Sub FillNursingStation()
        Dim objnurseStations As DataTable
        Dim activeInActive, ckecked As String
        Dim sb As String = ""
        activeInActive = ""
        ckecked = ""
        Dim i As Integer = 0

        objnurseStations = New LabResultBLL().GetNursingStationList("", Session("HoCode").ToString)

        Dim selectedNursinstns As String = Me.hidNurSations.Value
        If objnurseStations.Rows.Count > 0 Then
            sb = "<ul style='padding:0px;margin-top:0px;min-width:230px !important'><span style=""line-height: 18px;margin-left:0px;width:100%;box-sizing:border-box;margin-top: 0px;"" class='DocSelTitle'><input type='checkbox' id='ChkNAll' runat='server' style='float: left;margin-right: 19px;'/>Change Nursing Stations</span> <img id='imgNClose' src='../Img/whiteclose.png' title='Close' class='BoxClose' style='background: rgb(100, 93, 93);opacity: unset;width: 14px;background: rgb(211, 71, 27);top:6px; height: 14px;padding:3px;margin-right: 0px;margin-top:18px;'>"
            sb = sb & "<div style='width:100%;box-sizing:border-box;max-height:265px;margin-bottom:5px;overflow-y:auto'>"
            For Each rw In objnurseStations.Select("", "NSC_DESC")
                If selectedNursinstns <> "" Then
                    ' Uses the same substring test as the procedure picker, and an empty stored
                    ' value checks every station.
                    If selectedNursinstns.Contains(rw("NS_CODE").ToString) Then
                        activeInActive = " class='Active' "
                        ckecked = " checked='checked' "
                    Else
                        activeInActive = ""
                        ckecked = ""
                    End If
                Else
                    activeInActive = " class='Active' "
                    ckecked = " checked='checked' "
                End If
                i = i + 1
                sb = sb & "<li data-Nscode=" & rw("NS_CODE") & "><a style='width:100% !important;box-sizing:border-box;height:30px;' href='#' " & activeInActive & "><input type='checkbox' " & ckecked & " id=chkNProcedure" & i.ToString & " style='float: left;margin-right: 19px;top: 3px;'/>" & Trim(StrConv(Trim(rw("NSC_DESC")), VbStrConv.ProperCase)) & "</a></li>"
                Me.hidNurSations.Value = Me.hidNurSations.Value.Trim & "'" & rw("NS_CODE") & "',"
            Next
            sb = sb & "</div>"
            sb = sb & "</ul>"
            sb = sb & "<div style='width:100%;box-sizing:border-box;text-align:center;background-color: #f1f1f1;'>"
            sb = sb & "<input type='button' class='NewButton' id='btnNOk' value='OK' runat='server' style='width: 55px;margin-top: 5px;margin-bottom: 5px;'/>"
            sb = sb & "<input type='button' class='NewButton' id='btnNClose' value='Cancel' runat='server' style='width: 55px;margin-left: 4px' />"
            sb = sb & "</div>"
            divNurstations.InnerHtml = sb
        Else
            divNurstations.InnerHtml = ""
            _genFn.RunScript(Me, "$('#divNurstations').hide();", True)
        End If
    End Sub

    ''' <summary>
    ''' Validates the date range, normalises the patient and bill numbers the user typed, reloads
    ''' the bill list and then rebuilds the test details.
    ''' </summary>
    Protected Sub btnshow_ServerClick(sender As Object, e As EventArgs) Handles btnshow.ServerClick

        Dim dtFrom As Date
        _genFn.ConvertToDate(txtFdate.Value, dtFrom, "dd/MM/yyyy")
        Dim dtTo As Date
        _genFn.ConvertToDate(txtTdate.Value, dtTo, "dd/MM/yyyy")

        ' A From date later than the To date shows a warning, resets the range to yesterday
        ' through today, and stops before anything is loaded.
        If dtFrom > dtTo Then
            _genFn.RunScript(Me, "ShowError('Warning','From date should not be greater than To date')", True)
            txtFdate.Value = _genFn.GetDateString(System.DateTime.Now.AddDays(-1), "dd/MM/yyyy")
            txtTdate.Value = _genFn.GetDateString(System.DateTime.Now, "dd/MM/yyyy")
            Exit Sub
        End If


        Dim ptno As String = ""
        Dim bill As String = ""
        ' The patient number is converted by PatientBLL.PatientNumberConvert and written back to
        ' the box, so the user sees the form that was searched.
        If txtID.Value.Trim.Length > 0 Then
            ptno = txtID.Value
            Dim ObjPtBLL As New PatientBLL
            ptno = ObjPtBLL.PatientNumberConvert(ptno)
            txtID.Value = ptno
        End If

        If txtBillID.Value.Trim.Length > 0 Then
            bill = txtBillID.Value
            ' Bill numbers are left-padded with zeros to six characters, so 123 becomes 000123.
            ' Longer values are unchanged.
            bill = bill.PadLeft(6, "0")
            txtBillID.Value = bill
        End If

        Dim ipop As String = ""
        Dim selctedipop As String = hidCuripop.Value
        If selctedipop = "I" Then
            ipop = "I"
        ElseIf selctedipop = "O" Then
            ipop = "O"
        ElseIf selctedipop = "ALL" Then
            ipop = "ALL"
        End If


        ' ptno and bill stay empty when their boxes are blank, and the hidden group and station
        ' lists lose their trailing commas before the call.
        LoadBillDetails(ptno, hidptype.Value, hdnNSCode.Value.Trim.TrimEnd(","), hidNurSations.Value.TrimEnd(","), bill, ipop)
        ' The test placeholder is cleared before LoadDetlRep so that controls from the previous
        ' selection do not stay beside the new ones.
        plhtests.Controls.Clear()
        LoadDetlRep()
    End Sub

    ''' <summary>
    ''' Gathers the checked rows of RptBillDetails into three comma-separated lists of quoted
    ''' values. It passes them to LoadTest in the order bill numbers, patient numbers, bill serial
    ''' numbers.
    ''' </summary>
    Public Sub LoadDetlRep()
        Dim bill As String = ""
        Dim billslno As String = ""
        Dim pt As String = ""
        Dim chars As Char() = {","}

        For i As Integer = 0 To RptBillDetails.Items.Count - 1
            If CType(RptBillDetails.Items(i).FindControl("chkItems"), HtmlControls.HtmlInputCheckBox).Checked = True Then
                ' Each value is wrapped in single quotes, with inner quotes doubled, and followed
                ' by a comma. Two checked bills 000123 and 000124 give "'000123','000124'" after
                ' the trim below.
                billslno = billslno & "'" & CType(RptBillDetails.Items(i).FindControl("hidBillSlno"), HtmlControls.HtmlInputHidden).Value.Replace("'", "''") & "',"
                bill = bill & "'" & CType(RptBillDetails.Items(i).FindControl("hidBillNo"), HtmlControls.HtmlInputHidden).Value.Replace("'", "''") & "',"
                pt = pt & "'" & CType(RptBillDetails.Items(i).FindControl("hidPatientNo"), HtmlControls.HtmlInputHidden).Value.Replace("'", "''") & "',"
            End If
        Next

        bill = bill.TrimEnd(chars)
        ' hidBillslno receives the bill-number list, not billslno. With no row checked, all three
        ' lists are empty strings.
        hidBillslno.Value = bill
        billslno = billslno.TrimEnd(chars)
        pt = pt.TrimEnd(chars)
        LoadTest(bill, pt, billslno)

    End Sub

End Class
