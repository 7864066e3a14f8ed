Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CylazaFx40.Mediware.CAS.Domain
Imports CylazaFx40.Mediware.CAS.Domain.HMS
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI.WebControls.Table
Imports System.Web.UI.WebControls.TableCell
Imports CylazaFx40.Mediware.CAS.Core
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.Services.WebService

Partial Class LabResult_SampleCollection
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the procedure grid into plhtests. It draws a header row, then for each bill
    ''' (distinct BMC_SLNO, highest serial first) a banner row followed by one row per procedure
    ''' from DtData. Each procedure row carries row-numbered inputs and hidden fields that
    ''' GenerateSampleNumber reads back by ID, and HeaderTable and TotalCount are stored in
    ''' ViewState for that read. DtSub is used only in group view, to detect sub-procedures repeated
    ''' within a bill.
    ''' </summary>
    Private Sub DrawTest(ByVal DtData As DataTable, Optional ByVal DtSub As DataTable = Nothing)
        Dim GroupTable As New Table
        ' Clearing first leaves a single control with ID tblBillDetails in the placeholder, which
        ' is the one that FindControl later returns.
        plhtests.Controls.Clear()
        GroupTable.CellPadding = "5"
        GroupTable.CellSpacing = "0"

        GroupTable.Attributes.Add("class", "CommonTable TblDetl")
        GroupTable.ID = "tblBillDetails"
        GroupTable.Style.Add("margin-bottom", "25px")
        GroupTable.Style.Add("margin-top", "2px")
        GroupTable.Style.Add("line-height", "15px")
        GroupTable.Style.Add("cursor", "pointer")
        GroupTable.Style.Add("text-align", "left")
        GroupTable.Style.Add("width", "100%")
        Dim rw As New TableRow

        rw.Style.Add("background-color", "#e3e2e2")
        rw.TableSection = TableRowSection.TableHeader

        ' The ten header columns come in this order. Each procedure row below adds its cells in
        ' the same order, so hiding a header cell and the matching body cell keeps the columns
        ' aligned.
        Dim HeadSlno As New TableCell : HeadSlno.Style.Add("width", "4%") : HeadSlno.Text = "<b>Sl#</b>" : rw.Controls.Add(HeadSlno)
        Dim HeadSample As New TableCell : HeadSample.Style.Add("width", "10%") : HeadSample.Text = "<b>Sample</b>" : rw.Controls.Add(HeadSample)
        Dim HeadMain As New TableCell : HeadMain.Style.Add("width", "10%") : HeadMain.Text = "<b>Main</b>" : rw.Controls.Add(HeadMain)
        Dim HeadSub As New TableCell : HeadSub.Style.Add("width", "10%") : HeadSub.Text = "<b>Sub</b>" : rw.Controls.Add(HeadSub)
        Dim HeadOutside As New TableCell : HeadOutside.Style.Add("width", "3%") : HeadOutside.Text = "<b>Outside <br/> Test</b>" : rw.Controls.Add(HeadOutside)
        Dim HeadRemarks As New TableCell : HeadRemarks.Style.Add("width", "10%") : HeadRemarks.Text = "<b>Remarks</b>" : rw.Controls.Add(HeadRemarks)
        Dim HeadGenerate As New TableCell : HeadGenerate.Style.Add("width", "10%") : HeadGenerate.Text = "<b>Generate Sample#</b>" : rw.Controls.Add(HeadGenerate)
        Dim HeadDuration As New TableCell : HeadDuration.Style.Add("width", "10%") : HeadDuration.Text = "<b>Duration</b>" : rw.Controls.Add(HeadDuration)
        Dim HeadContainer As New TableCell : HeadContainer.Style.Add("width", "10%") : HeadContainer.Text = "<b>Container</b>" : rw.Controls.Add(HeadContainer)
        Dim HeadLocation As New TableCell : HeadLocation.Style.Add("width", "10%") : HeadLocation.Text = "<b>Test Location</b>" : rw.Controls.Add(HeadLocation)

        Dim ShowOutside As Boolean = False
        ' The outside-test and Remarks columns show only when the rights lookup for
        ' "SHOW_OUTSIDE_SAMPLECOLLECT" in app "LR" returns a count above zero. The same flag hides
        ' the matching body cells further down.
        Dim Count As Integer = New LabResultBLL().GetUserRightsCount(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "S", "SHOW_OUTSIDE_SAMPLECOLLECT")
        If Count > 0 Then
            ShowOutside = True
        End If

        If ShowOutside = True Then
            HeadOutside.Visible = True
            HeadRemarks.Visible = True
        Else
            HeadOutside.Visible = False
            HeadRemarks.Visible = False
        End If

        ' Group view hides the Sub column, both here in the header and in every procedure row
        ' below.
        If GroupWiseView = "Y" Then
            HeadSub.Visible = False
        Else
            HeadSub.Visible = True
        End If

        GroupTable.Controls.Add(rw)
        ' When DtData is Nothing or empty, only the header row is rendered, and HeaderTable and
        ' TotalCount in ViewState keep whatever values they already held.
        If Not IsNothing(DtData) Then
            If DtData.Rows.Count > 0 Then
                Dim DvBM As New DataView(DtData)
                ' Builds one row per unique combination of the five bill columns, then sorts by
                ' BMC_SLNO descending. DtData has at least one row here, so CopyToDataTable has
                ' rows to copy.
                Dim DtBM As DataTable = DvBM.ToTable(True, "BM_NO", "PT_NO", "PTC_NAME", "BMC_SLNO", "BMC_IPOP")
                DtBM = DtBM.Select("", "BMC_SLNO DESC").CopyToDataTable()
                ' GenerateSampleNumber and ValidatePage check this entry to decide whether a grid
                ' exists.
                ViewState("HeaderTable") = DtBM
                ' Row numbers run across all bills and are never reset, so every control ID suffix
                ' is unique in the table. For example, two bills with 3 and 2 procedures give rows
                ' 1..5.
                Dim CountSlNo As Integer = 1
                If Not IsNothing(DtBM) Then

                    For i = 0 To DtBM.Rows.Count - 1
                        ' These hold per-bill state. ar_Pdcode and pdCodeExistCount detect
                        ' repeated sub-procedure codes in group view, and ar_PdScanned makes sure
                        ' each main PD_CODE is expanded against DtSub only once per bill.
                        Dim ar_Pdcode As New ArrayList
                        Dim ar_PdScanned As New ArrayList
                        Dim pdCodeExistCount As Integer = 1
                        Dim trr As New TableRow

                        ' The span plus the one treatment cell equals the visible column count: 10
                        ' columns, minus 2 when the outside columns are hidden, minus 1 in group
                        ' view. For example, group view with outside shown has 9 visible columns,
                        ' so the span is 8 + 1.
                        Dim CellHead As New TableCell
                        If GroupWiseView = "Y" Then
                            If ShowOutside = True Then
                                CellHead.ColumnSpan = "8"
                            Else
                                CellHead.ColumnSpan = "6"
                            End If
                        Else
                            If ShowOutside = True Then
                                CellHead.ColumnSpan = "9"
                            Else
                                CellHead.ColumnSpan = "7"
                            End If
                        End If
                        Dim lastVisiNo As String = ""
                        Dim DoctorMarked As String = ""
                        Dim LastVisitDt As Object = Nothing
                        CellHead.Style.Add("padding", "2px")
                        CellHead.Style.Add("font-size", "12px")
                        CellHead.Style.Add("text-align", "left")
                        CellHead.Style.Add("background-color", "#dddddd8f")
                        CellHead.Attributes.Add("class", "EnableSelection HeadClass")

                        ' Gathers the patient extras for the banner icons: last visit serial and
                        ' date, and the patient's doctor code. All three stay empty when PT_NO is
                        ' DBNull.
                        Dim PTNO As Object
                        PTNO = DtBM.Rows(i)("PT_NO")
                        If Not IsDBNull(PTNO) Then
                            Dim dt As DataTable = New LabResultBLL().GetLastVisitNo(PTNO)
                            If dt.Rows.Count > 0 Then
                                If Not IsDBNull(dt.Rows(0)("vsc_slno")) Then
                                    lastVisiNo = dt.Rows(0)("vsc_slno").ToString()
                                End If
                                If Not IsDBNull(dt.Rows(0)("vsd_date")) Then
                                    LastVisitDt = dt.Rows(0)("vsd_date")
                                End If
                            End If
                            Dim BllPatient As New PatientBLL()
                            ' Rows(0) is read directly, so this expects GetPatientById to return
                            ' at least one row for a non-null PT_NO.
                            Dim DtPatient As DataTable = BllPatient.GetPatientById(PTNO, "", "", "", "")
                            If Not IsDBNull(DtPatient.Rows(0)("DO_CODE")) Then
                                DoctorMarked = DtPatient.Rows(0)("DO_CODE")
                            End If
                        End If
                        Dim PtIPorOP As Object
                        PtIPorOP = DtBM.Rows(i)("BMC_IPOP")
                        ' Patient ID and name pass through AttributeText, so they are HTML-encoded
                        ' before going into the markup and the title attribute. Long names are
                        ' clipped by CSS, with the full name in the tooltip.
                        CellHead.Text = "<div style='float:left;'><b>Bill#  </b>" & DtBM.Rows(i)("BM_NO").ToString & " " & "<b>Patient ID </b>" & AttributeText(DtBM.Rows(i)("PT_NO")) & " - " & "</div>" & "<div style='max-width:150px;overflow:hidden;text-overflow:ellipsis;float:left;' title='" & AttributeText(DtBM.Rows(i)("PTC_NAME")) & "'>" & AttributeText(DtBM.Rows(i)("PTC_NAME")) & "</div>"
                        trr.Controls.Add(CellHead)


                        Dim cellTreatment As New TableCell
                        cellTreatment.Style.Add("background-color", "#dddddd8f")
                        cellTreatment.Attributes.Add("class", "HeadClass")

                        Dim imgSingleCollect As New HtmlControls.HtmlImage
                        Dim litTreatment As New Literal
                        ' The Treatment Summary and Add Allergy icons carry patient, visit, doctor
                        ' and IP/OP values in data- attributes for client script; each value is
                        ' encoded through AttributeText.
                        litTreatment.Text = "<img style='width: 15px;margin-top: 1px; float: right;  margin-right: 1%;' id='btnTrSummary' class='NewButton' title='Treatment Summary'  src='../img/TreatmentSum.png'  data-ptno='" & AttributeText(PTNO) & "' data-ipno='" & AttributeText(Request("IPOP")) & "' data-ipop='" & AttributeText(PtIPorOP) & "' data-DoCode='" & AttributeText(DoctorMarked) & "'  />"
                        cellTreatment.Controls.Add(litTreatment)

                        Dim litPtAllergy As New Literal
                        litPtAllergy.Text = "<img style='width: 15px;margin-top: 1px; float: right;  margin-right: 1%;' id='btnAddAlrgy' class='NewButton' title='Add Allergy'  src='../LabResult/Img/Disease.png'  data-ptno='" & AttributeText(PTNO) & "' data-VisitNo='" & AttributeText(lastVisiNo) & "' data-VisitDt='" & AttributeText(LastVisitDt) & "' data-DoCode='" & AttributeText(DoctorMarked) & "' data-ipop='" & AttributeText(PtIPorOP) & "' />"
                        cellTreatment.Controls.Add(litPtAllergy)

                        ' In group view each bill also gets a single-collection icon. Its ID uses
                        ' the bill index i, and its data- attributes carry the bill serial, bill
                        ' number and patient. Its visibility is decided while the procedure rows
                        ' are scanned.
                        If GroupWiseView = "Y" Then
                            imgSingleCollect.Src = "../Img/pending.png"
                            imgSingleCollect.Style.Add("margin-top", "1px")
                            imgSingleCollect.Style.Add("float", "right")
                            imgSingleCollect.Style.Add("margin-right", "10%")
                            imgSingleCollect.Style.Add("width", "16px")
                            imgSingleCollect.ID = "BtnSingleCollection_" & i.ToString()
                            imgSingleCollect.Attributes.Add("class", "NewButton")
                            imgSingleCollect.Attributes.Add("title", "Duplicate Procedures found in Bill Please click here to Collect.")
                            imgSingleCollect.Attributes.Add("data-bmcslno", DtBM.Rows(i)("BMC_SLNO").ToString())
                            imgSingleCollect.Attributes.Add("data-bmno", DtBM.Rows(i)("BM_NO").ToString())
                            If Not IsDBNull(DtBM.Rows(i)("PT_NO")) Then
                                imgSingleCollect.Attributes.Add("data-ptno", DtBM.Rows(i)("PT_NO"))
                            Else
                                imgSingleCollect.Attributes.Add("data-ptno", "")
                            End If

                            imgSingleCollect.Attributes.Add("onclick", "SingleCollection(this)")

                            cellTreatment.Controls.Add(imgSingleCollect)
                        End If

                        trr.Controls.Add(cellTreatment)
                        GroupTable.Controls.Add(trr)

                        Dim DtTest As DataTable
                        Dim SamepdcodeMain As Integer = 0
                        Dim ar_PdcodeD As New ArrayList
                        ' Selects this bill's procedure rows, matched on BMC_SLNO as text; at
                        ' least one exists because DtBM was derived from DtData.
                        DtTest = DtData.Select("BMC_SLNO=" & "'" & DtBM.Rows(i)("BMC_SLNO").ToString & "'").CopyToDataTable()


                        If Not IsNothing(DtTest) Then
                            For Each Dr As DataRow In DtTest.Rows
                                If GroupWiseView = "Y" Then
                                    ' Each main PD_CODE's sub rows from DtSub for this bill are
                                    ' scanned once. The first sighting of a TSC_PDCODESUB is
                                    ' recorded, and every repeat adds one to pdCodeExistCount. For
                                    ' example, PD_CODE A with subs X and Y, followed by PD_CODE B
                                    ' with sub X, gives a count of 2.
                                    If Not IsNothing(DtSub) AndAlso Not ar_PdScanned.Contains(Dr("PD_CODE")) Then
                                        ar_PdScanned.Add(Dr("PD_CODE"))
                                        If DtSub.Rows.Count > 0 Then

                                            For Each drRow As DataRow In DtSub.Select("[PD_CODE]='" & Dr("PD_CODE").ToString() & "' AND BMC_SLNO='" & DtBM.Rows(i)("BMC_SLNO").ToString & "'")
                                                If Not ar_Pdcode.Contains(drRow("TSC_PDCODESUB")) Then
                                                    ar_Pdcode.Add(drRow("TSC_PDCODESUB"))
                                                Else
                                                    pdCodeExistCount = pdCodeExistCount + 1
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' The count only grows within a bill. Once any repeat is
                                    ' found, the icon stays visible and the banner row is classed
                                    ' Imgcoll; with no repeat it is hidden and the row is classed
                                    ' dataclass.
                                    If pdCodeExistCount <> 1 Then
                                        imgSingleCollect.Visible = True
                                        trr.Attributes.Add("class", "Imgcoll")
                                    Else
                                        imgSingleCollect.Visible = False
                                        trr.Attributes.Add("class", "dataclass")
                                    End If
                                End If

                                Dim TrCell As New TableRow

                                ' The serial shown to the user equals the ID suffix of every
                                ' control in this row.
                                Dim CellSlno As New TableCell : CellSlno.Style.Add("width", "4%") : CellSlno.Text = CountSlNo.ToString()
                                TrCell.Controls.Add(CellSlno)

                                Dim CellSample As New TableCell
                                CellSample.Style.Add("width", "10%")
                                CellSample.Attributes.Add("valign", "top")
                                Dim LblSample As New Label
                                Dim SampleValue As String = Dr("Sample").ToString()
                                ' Long display values are cut to 10 characters, trimmed and
                                ' followed by "...", while the full text goes into the title. For
                                ' example, "blood serum fasting" becomes "blood seru..." and then,
                                ' in proper case, "Blood Seru...".
                                If SampleValue.Trim.Length > 10 Then
                                    SampleValue = Strings.Left(SampleValue, 10).Trim() + "..."
                                End If
                                LblSample.Text = StrConv(SampleValue, VbStrConv.ProperCase)
                                LblSample.ID = "lblSample_" & CountSlNo
                                LblSample.Attributes.Add("title", Dr("Sample").ToString())
                                CellSample.Controls.Add(LblSample)
                                TrCell.Controls.Add(CellSample)

                                Dim CellMain As New TableCell
                                CellMain.Style.Add("width", "10%")
                                CellMain.Attributes.Add("valign", "top")

                                ' Main and Sub names are clipped by CSS ellipsis at 60px rather
                                ' than by the 10-character cut, with the full text in the title.
                                Dim mainDiv As HtmlGenericControl = New HtmlGenericControl("div")
                                Dim Main As String = Dr("Main").ToString()
                                mainDiv.Style.Add("max-width", "60px")
                                mainDiv.Style.Add("text-overflow", "ellipsis")
                                mainDiv.Style.Add("overflow", "hidden")
                                mainDiv.Style.Add("white-space", "nowrap")
                                mainDiv.InnerText = StrConv(Main, VbStrConv.ProperCase)
                                mainDiv.ID = "lblMain_" & CountSlNo
                                mainDiv.Attributes.Add("title", Dr("Main").ToString())

                                ' A bill remark adds the remarks class, a data-value and a flag
                                ' image beside the main procedure name; without one the cell shows
                                ' only the name.
                                If Not IsDBNull(Dr("BillRemark")) Then
                                    mainDiv.Attributes.Add("data-value", Dr("BillRemark"))
                                    mainDiv.Attributes.Add("class", "RemarksFlag")
                                End If
                                CellMain.Controls.Add(mainDiv)
                                If Not IsDBNull(Dr("BillRemark")) Then
                                    Dim imgFlag = New HtmlImage
                                    imgFlag.Src = "../img/remarks.png "
                                    imgFlag.Attributes.Add("class", "RemarksFlagImg RemarksFlag")
                                    imgFlag.Attributes.Add("data-value", Dr("BillRemark"))
                                    CellMain.Controls.Add(imgFlag)
                                End If

                                TrCell.Controls.Add(CellMain)

                                Dim CellSub As New TableCell
                                CellSub.Style.Add("width", "10%")
                                CellSub.Attributes.Add("valign", "top")
                                CellSub.Attributes.Add("class", "EnableSelection")

                                Dim subDiv As HtmlGenericControl = New HtmlGenericControl("div")
                                Dim SubValue As String = Dr("Sub").ToString()
                                subDiv.Style.Add("max-width", "60px")
                                subDiv.Style.Add("text-overflow", "ellipsis")
                                subDiv.Style.Add("overflow", "hidden")
                                subDiv.Style.Add("white-space", "nowrap")
                                subDiv.InnerText = StrConv(SubValue, VbStrConv.ProperCase)
                                subDiv.ID = "lblSub_" & CountSlNo
                                subDiv.Attributes.Add("title", Dr("Sub").ToString())
                                CellSub.Controls.Add(subDiv)
                                TrCell.Controls.Add(CellSub)


                                Dim CellLabOUT As New TableCell
                                CellLabOUT.Style.Add("width", "3%")
                                CellLabOUT.Attributes.Add("valign", "top")
                                Dim ChkLabOut As HtmlControls.HtmlInputCheckBox = New HtmlControls.HtmlInputCheckBox()
                                ' The outside-test box starts from TSC_TESTOUTSIDE and is locked
                                ' once the row has a sample number, that is, when SMC_SLNO is not
                                ' null.
                                If Dr("TSC_TESTOUTSIDE").ToString() = "Y" Then
                                    ChkLabOut.Checked = True
                                Else
                                    ChkLabOut.Checked = False
                                End If

                                If Not IsDBNull(Dr("SMC_SLNO")) Then
                                    ChkLabOut.Disabled = True
                                Else
                                    ChkLabOut.Disabled = False
                                End If
                                ChkLabOut.ID = "chkoutTest_" & CountSlNo
                                CellLabOUT.Controls.Add(ChkLabOut)
                                TrCell.Controls.Add(CellLabOUT)

                                Dim cellRemarks As New TableCell
                                cellRemarks.Style.Add("width", "10%")
                                cellRemarks.Attributes.Add("valign", "top")
                                Dim DisplayText = ""
                                Dim txtRemarks As HtmlControls.HtmlTextArea = New HtmlControls.HtmlTextArea()
                                If Not IsDBNull(Dr("SMC_SLNO")) Then
                                    txtRemarks.Disabled = True
                                Else
                                    txtRemarks.Disabled = False
                                End If
                                ' This check sets the final state: remarks are editable only when
                                ' the outside-test box is both ticked and enabled, which means
                                ' pending rows already marked as outside.
                                If ChkLabOut.Checked = True And ChkLabOut.Disabled = False Then
                                    txtRemarks.Disabled = False
                                Else
                                    txtRemarks.Disabled = True
                                End If
                                txtRemarks.ID = "txtRemarks_" & CountSlNo
                                txtRemarks.Rows = 1
                                txtRemarks.Attributes.Add("maxlength", "500")
                                txtRemarks.Style.Add("width", "85%")
                                ' The text area shows a 10-character preview of the remarks, with
                                ' the full text in the title; maxlength caps entry at 500
                                ' characters.
                                DisplayText = Dr("TSC_TESTOUTSIDEREMARKS").ToString()
                                If DisplayText.Trim.Length > 10 Then
                                    DisplayText = Strings.Left(DisplayText, 10).Trim() + "..."
                                End If
                                txtRemarks.InnerText = DisplayText
                                txtRemarks.Attributes.Add("title", Dr("TSC_TESTOUTSIDEREMARKS").ToString())
                                cellRemarks.Controls.Add(txtRemarks)
                                TrCell.Controls.Add(cellRemarks)

                                Dim CellGetSampleno As New TableCell
                                CellGetSampleno.Style.Add("width", "10%")
                                CellGetSampleno.Attributes.Add("valign", "top")
                                Dim tbxSample As New TextBox
                                ' An existing sample number is shown read-only; an empty box marks
                                ' a pending row and drives the default-selection logic below.
                                If Not IsDBNull(Dr("SMC_SLNO")) Then
                                    tbxSample.Text = Dr("SMC_SLNO")
                                Else
                                    tbxSample.Text = ""
                                End If

                                tbxSample.ID = "txtSampleNo_" & CountSlNo
                                tbxSample.Style.Add("width", "75%")
                                tbxSample.Style.Add("border", "none")
                                tbxSample.ReadOnly = True
                                CellGetSampleno.Controls.Add(tbxSample)

                                Dim CheckSampleNo As HtmlControls.HtmlInputCheckBox = New HtmlControls.HtmlInputCheckBox()
                                ' Rows that already have a sample get an unchecked, disabled
                                ' Generate box, so they cannot be selected again. Pending rows
                                ' start checked and may be unchecked further down.
                                If Not IsDBNull(Dr("SMC_SLNO")) Then
                                    CheckSampleNo.Checked = False
                                    CheckSampleNo.Disabled = True
                                Else
                                    CheckSampleNo.Checked = True
                                End If
                                CheckSampleNo.ID = "ChkGenSlno_" & CountSlNo
                                CheckSampleNo.Attributes.Add("class", "chkselall")
                                CheckSampleNo.Style.Add("margin-bottom", "2px")
                                CellGetSampleno.Controls.Add(CheckSampleNo)

                                TrCell.Controls.Add(CellGetSampleno)

                                Dim CellDuration As New TableCell
                                CellDuration.Style.Add("width", "10%")
                                CellDuration.Attributes.Add("valign", "top")
                                Dim lblDuration As New Label
                                Dim Duration As String = ""
                                Dim DurationType As String = ""
                                Duration = Dr("Duration").ToString()
                                If Duration.Trim.Length > 10 Then
                                    Duration = Strings.Left(Duration, 10).Trim() + "..."
                                End If
                                DurationType = Dr("Dur_Type").ToString()
                                If DurationType.Trim.Length > 10 Then
                                    DurationType = Strings.Left(DurationType, 10).Trim() + "..."
                                End If

                                ' Duration and its type are each clipped to 10 characters and
                                ' joined without a separator; for example, "2" and "Hrs" show as
                                ' "2Hrs".
                                lblDuration.Text = Duration & DurationType
                                CellDuration.Controls.Add(lblDuration)
                                TrCell.Controls.Add(CellDuration)

                                Dim CellContainer As New TableCell
                                CellContainer.Style.Add("width", "10%")
                                CellContainer.Attributes.Add("valign", "top")
                                Dim LblContainer As New Label
                                Dim Container As String = ""

                                If Not IsDBNull(Dr("PPC_CONTAINER").ToString()) Then
                                    Container = Dr("PPC_CONTAINER").ToString()
                                Else
                                    Container = ""
                                End If

                                If Container.Trim.Length > 10 Then
                                    Container = Strings.Left(Container, 10).Trim() + "..."
                                End If
                                LblContainer.Text = StrConv(Container, VbStrConv.ProperCase)

                                CellContainer.Controls.Add(LblContainer)
                                TrCell.Controls.Add(CellContainer)

                                Dim CellLabLocation As New TableCell
                                CellLabLocation.Style.Add("width", "10%")
                                CellLabLocation.Attributes.Add("valign", "top")
                                Dim txtLabLocation As HtmlControls.HtmlInputText = New HtmlControls.HtmlInputText()

                                ' The visible location shows the clipped outlet name, while
                                ' hidLocation_ holds the LABOUTLET code that GenerateSampleNumber
                                ' sends as the destination. The box is locked once a sample number
                                ' exists.
                                Dim Location As String = ""
                                If Not IsDBNull(Dr("LABOUTNAME").ToString()) Then
                                    Location = Dr("LABOUTNAME").ToString()
                                Else
                                    Location = ""
                                End If
                                If Location.Trim.Length > 10 Then
                                    Location = Strings.Left(Location, 10).Trim() + "..."
                                End If
                                If Not IsDBNull(Dr("SMC_SLNO")) Then
                                    txtLabLocation.Disabled = True
                                Else
                                    txtLabLocation.Disabled = False

                                End If
                                txtLabLocation.Value = Location
                                txtLabLocation.ID = "txtlocation_" & CountSlNo
                                txtLabLocation.Attributes.Add("class", "txtloc Mandatory")
                                txtLabLocation.Style.Add("width", "85%")
                                CellLabLocation.Controls.Add(txtLabLocation)

                                ' These hidden fields carry the row's keys back to the server.
                                ' GenerateSampleNumber reads them by these exact prefixes plus the
                                ' row number, so renaming a prefix here requires the same change
                                ' there.
                                Dim hidlabLocation As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidlabLocation.ID = "hidLocation_" & CountSlNo
                                hidlabLocation.Value = Dr("LABOUTLET").ToString()
                                CellLabLocation.Controls.Add(hidlabLocation)
                                Dim hidbmc_slno As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidbmc_slno.ID = "hidbmc_slno_" & CountSlNo
                                hidbmc_slno.Value = Dr("BMC_SLNO").ToString()
                                CellLabLocation.Controls.Add(hidbmc_slno)
                                Dim hidMain As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidMain.ID = "hidMainpdcode_" & CountSlNo
                                hidMain.Value = Dr("PD_CODE").ToString()
                                CellLabLocation.Controls.Add(hidMain)
                                ' hidpdcodemn_ and hdnsbgrptest_ are read only by the group-view
                                ' branch, which uses them to expand a sub-group row into its
                                ' detail rows.
                                Dim hidsubmain As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidsubmain.ID = "hidpdcodemn_" & CountSlNo
                                hidsubmain.Value = Dr("TSC_MAIN_PDCODESUB").ToString()
                                CellLabLocation.Controls.Add(hidsubmain)
                                Dim hidsubgroupvie As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidsubgroupvie.ID = "hdnsbgrptest_" & CountSlNo
                                hidsubgroupvie.Value = Dr("SBGrptest").ToString()
                                CellLabLocation.Controls.Add(hidsubgroupvie)
                                Dim hidTest As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidTest.ID = "hidsubpdcode_" & CountSlNo
                                hidTest.Value = Dr("TSC_PDCODESUB").ToString()
                                CellLabLocation.Controls.Add(hidTest)
                                Dim hidbmc_cnt As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidbmc_cnt.ID = "hidbmccount_" & CountSlNo
                                hidbmc_cnt.Value = Dr("BMC_CNT").ToString()
                                CellLabLocation.Controls.Add(hidbmc_cnt)
                                Dim hidbmno As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidbmno.ID = "hidbmno_" & CountSlNo
                                hidbmno.Value = Dr("BM_NO").ToString()
                                CellLabLocation.Controls.Add(hidbmno)
                                Dim hidSmcSlno As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidSmcSlno.ID = "hidSmcSlno_" & CountSlNo
                                hidSmcSlno.Value = Dr("SMC_SLNO").ToString()
                                CellLabLocation.Controls.Add(hidSmcSlno)
                                ' hidOuCode_ holds the same LABOUTLET value as hidLocation_ and is
                                ' sent as OriginalOuCode.
                                Dim hidLoc As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidLoc.ID = "hidOuCode_" & CountSlNo
                                hidLoc.Value = Dr("LABOUTLET").ToString()
                                CellLabLocation.Controls.Add(hidLoc)
                                Dim hidposttest As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidposttest.ID = "hidposttest_" & CountSlNo
                                hidposttest.Value = Dr("PDC_POSTTEST").ToString()
                                CellLabLocation.Controls.Add(hidposttest)
                                ' The barcode, procedure-group and sample-type characters feed the
                                ' choice of sample-number character in the per-row branch of
                                ' GenerateSampleNumber.
                                Dim hidBarcode As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidBarcode.ID = "hidBarcodeChar_" & CountSlNo
                                hidBarcode.Value = Dr("PDC_BARCODECHAR").ToString()
                                CellLabLocation.Controls.Add(hidBarcode)
                                Dim hidprogroupchar As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidprogroupchar.ID = "hidProgroupChar_" & CountSlNo
                                hidprogroupchar.Value = Dr("PG_SAMPCH").ToString()
                                CellLabLocation.Controls.Add(hidprogroupchar)
                                Dim hidsampleTypeChar As HtmlControls.HtmlInputHidden = New HtmlControls.HtmlInputHidden()
                                hidsampleTypeChar.ID = "hidSampleTypeChar_" & CountSlNo
                                hidsampleTypeChar.Value = Dr("SMC_SAMPLECHAR").ToString()
                                CellLabLocation.Controls.Add(hidsampleTypeChar)
                                TrCell.Controls.Add(CellLabLocation)


                                ' Body cells follow the same visibility rules as the header cells,
                                ' so the columns stay aligned.
                                If ShowOutside = True Then
                                    CellLabOUT.Visible = True
                                    cellRemarks.Visible = True
                                Else
                                    CellLabOUT.Visible = False
                                    cellRemarks.Visible = False
                                End If

                                If GroupWiseView = "Y" Then
                                    CellSub.Visible = False
                                Else
                                    CellSub.Visible = True
                                End If


                                ' Sets the default selection for pending rows within one bill. A
                                ' sub code already seen in an earlier pending row of the bill is
                                ' left unchecked. A post-test row (PDC_POSTTEST "Y") is unchecked
                                ' while no earlier row of the bill has a sample number. For
                                ' example, rows X (pending), X (pending) and P (post-test,
                                ' pending), with no sampled rows before them, give checked,
                                ' unchecked and unchecked.
                                If tbxSample.Text = "" Then
                                    Dim id = hidTest.Value

                                    If Not ar_PdcodeD.Contains(id) Then
                                        CheckSampleNo.Checked = True
                                    Else
                                        CheckSampleNo.Checked = False
                                    End If

                                    Dim strPosttest = hidposttest.Value
                                    If strPosttest = "Y" Then

                                        If SamepdcodeMain = 0 Then
                                            CheckSampleNo.Checked = False
                                        End If

                                    End If
                                    ' Only pending rows register their sub code, so a sampled row
                                    ' with the same code does not block a pending one.
                                    ar_PdcodeD.Add(Dr("TSC_PDCODESUB"))
                                Else
                                    ' Counts the sampled rows seen so far in this bill, so the
                                    ' order of rows in DtTest matters for the post-test rule.
                                    SamepdcodeMain = SamepdcodeMain + 1
                                End If

                                GroupTable.Controls.Add(TrCell)

                                CountSlNo += 1

                            Next
                        End If


                    Next
                    ' CountSlNo has already moved past the last row, so the stored value is the
                    ' last row number + 1. For example, 5 rows store 6, and readers loop 1 To
                    ' TotalCount - 1.
                    ViewState("TotalCount") = CountSlNo
                End If
            End If
        End If

        ' The table is attached only after all rows are built; its ID, tblBillDetails, is the one
        ' GenerateSampleNumber and ValidatePage look up.
        plhtests.Controls.Add(GroupTable)
    End Sub

    ''' <summary>
    ''' Concatenating with String.Empty turns Nothing into an empty string before CStr. HtmlEncode
    ''' then escapes markup characters, so the value can be embedded in the quoted HTML attributes
    ''' and text built above.
    ''' </summary>
    Private Shared Function AttributeText(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(CStr(String.Empty & value))
    End Function
End Class
