Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Linq

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services

Partial Class LabResult_SampleCollection
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Save handler; all the work, including validation and user messages, happens in
    ''' GenerateSampleNumber.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        GenerateSampleNumber()
    End Sub

    ''' <summary>
    ''' Reads the procedure grid that DrawTest rendered into plhtests and turns each checked row
    ''' into one or more SampleCollectionDto objects. It refuses the batch if two DTOs share a bill
    ''' number and bill count, then passes the whole list to GenerateMutliSampleNumber in a single
    ''' call. An early Exit Sub leaves nothing saved, because the list is only submitted at the end.
    ''' On success the grids are reloaded, so the new sample numbers show.
    ''' </summary>
    Private Sub GenerateSampleNumber()

        Dim objBLL As New SampleCollectionBLL
        Try

            ' ValidatePage returns False when no row is checked or when the HeaderTable ViewState
            ' entry is missing, so generation stops before any DTO is built.
            If ValidatePage() Then

                Dim result As Boolean
                Dim ResultCount As Integer

                Dim objDto As SampleCollectionDto
                Dim objlistDto As New List(Of SampleCollectionDto)

                Dim tbl As DataTable
                Dim tblOutletName As DataTable

                ' There are two ways to build the list. When GroupWiseView is "N", each grid row
                ' maps to exactly one DTO built from its hidden inputs. Otherwise each row is
                ' expanded against freshly fetched bill detail rows, which can yield several DTOs
                ' per grid row.
                If GroupWiseView = "N" Then

                    ' The table and every control in it are found by the IDs that DrawTest
                    ' assigns, so the ID prefixes used below must stay identical to those in
                    ' DrawTest.
                    Dim tblBillDetails As Table = DirectCast(plhtests.FindControl("tblBillDetails"), Table)

                    ' DrawTest writes HeaderTable only when it had bill rows to draw; here it
                    ' serves only as proof that a grid exists.
                    tbl = CType(ViewState("HeaderTable"), DataTable)

                    If IsNothing(tbl) Then
                        ' Without a drawn grid there is nothing to read, so the user gets a
                        ' warning and nothing is generated.
                        _genFn.RunScript(Me, "ShowError('Warning','No selection found');", False)
                        Exit Sub
                    End If

                    Dim chk As HtmlInputCheckBox


                    ' DrawTest stores one past the last row number, so the rows are 1 to
                    ' TotalCount - 1. For example, a grid of 4 rows stores 5 and the loop runs i =
                    ' 1..4.
                    Dim TotalCount As Double = Val(ViewState("TotalCount"))

                    For i As Integer = 1 To TotalCount - 1

                        ' A new DTO is created for every row index, but only checked rows add it
                        ' to the list.
                        objDto = New SampleCollectionDto() 'object for sending objlist while activity generating.

                        chk = DirectCast(tblBillDetails.FindControl("ChkGenSlno_" & i), HtmlInputCheckBox)

                        ' Rows that already have a sample number are drawn unchecked and disabled,
                        ' so in practice only pending rows pass this test.
                        If chk.Checked = True Then

                            ' The procedure's identity comes straight from the hidden inputs
                            ' DrawTest emitted for row i: bill number, bill serial, and main and
                            ' sub procedure codes.
                            objDto.BillNo = DirectCast(tblBillDetails.FindControl("hidbmno_" & i), HtmlInputHidden).Value
                            objDto.BillSlno = DirectCast(tblBillDetails.FindControl("hidbmc_slno_" & i), HtmlInputHidden).Value
                            objDto.MainPdCode = DirectCast(tblBillDetails.FindControl("hidMainpdcode_" & i), HtmlInputHidden).Value
                            objDto.SubPdCode = DirectCast(tblBillDetails.FindControl("hidsubpdcode_" & i), HtmlInputHidden).Value

                            ' Session keys UserCode and HoCode are read for each DTO; ToString
                            ' throws if either is missing, and the Catch below turns that into the
                            ' generic error.
                            objDto.UserCode = Session("UserCode").ToString().Trim()
                            objDto.MultiHospitalCode = Session("HoCode").ToString().Trim()

                            ' OriginalOuCode and DestinationOutlet both come from the LABOUTLET
                            ' value that DrawTest put in hidOuCode_ and hidLocation_; only the
                            ' latter is checked for blanks below.
                            objDto.OriginalOuCode = DirectCast(tblBillDetails.FindControl("hidOuCode_" & i), HtmlInputHidden).Value
                            objDto.BillCnt = DirectCast(tblBillDetails.FindControl("hidbmccount_" & i), HtmlInputHidden).Value
                            objDto.Marked = "Y"
                            ' Remarks are kept only when the outside-test box is ticked; otherwise
                            ' they are sent as an empty string.
                            If DirectCast(tblBillDetails.FindControl("chkoutTest_" & i), HtmlInputCheckBox).Checked Then
                                objDto.OutsideTest = "Y"
                                objDto.OutsideTestRemarks = DirectCast(tblBillDetails.FindControl("txtRemarks_" & i), HtmlTextArea).Value
                            Else
                                objDto.OutsideTest = "N"
                                objDto.OutsideTestRemarks = ""

                            End If

                            ' The hidden outlet code and the visible location text must both be
                            ' non-blank. A single blank row aborts the whole batch and moves focus
                            ' to that row's location box, so no partial list is ever submitted.
                            If DirectCast(tblBillDetails.FindControl("hidLocation_" & i), HtmlInputHidden).Value.Trim().Length <= 0 Or DirectCast(tblBillDetails.FindControl("txtlocation_" & i), HtmlInputText).Value.Trim().Length <= 0 Then
                                _genFn.RunScript(Me, "ShowError('Warning','Test location cannot be blank ');", True)
                                DirectCast(tblBillDetails.FindControl("txtlocation_" & i), HtmlInputText).Focus()
                                Exit Sub
                            Else
                                objDto.DestinationOutlet = DirectCast(tblBillDetails.FindControl("hidLocation_" & i), HtmlInputHidden).Value.Trim()
                            End If

                            ' These audit fields hold the server process's domain name, the client
                            ' IP returned by _genFn and the fixed application code "LR".
                            objDto.UserDomainName = Environment.UserDomainName
                            objDto.MachineName = _genFn.GetClientIPAddress()
                            objDto.AppName = "LR"

                            ' Picks the character used for sample number generation, and the
                            ' procedure's barcode character wins whenever it is present. As a
                            ' fallback, "T" uses the sample-type character and "N" the
                            ' procedure-group character, while any other value has no fallback. If
                            ' every candidate is blank, the property is left unset.
                            Select Case SampNoGenType

                                Case "T" '''''''''''' IF TEST CAPTION OPTION SELECTED''''''''''''''''''

                                    If DirectCast(tblBillDetails.FindControl("hidBarcodeChar_" & i), HtmlInputHidden).Value.Trim().Length > 0 Then
                                        objDto.SampleNogenerationChar = DirectCast(tblBillDetails.FindControl("hidBarcodeChar_" & i), HtmlInputHidden).Value.Trim()
                                    ElseIf DirectCast(tblBillDetails.FindControl("hidSampleTypeChar_" & i), HtmlInputHidden).Value.Trim.Length > 0 Then  '''''''''''' IF SAMPLE TYPE CODE IS EMPTY ITEM
                                        objDto.SampleNogenerationChar = DirectCast(tblBillDetails.FindControl("hidSampleTypeChar_" & i), HtmlInputHidden).Value.Trim()
                                    End If

                                    Exit Select

                                Case "N"  '''''''''''' IF TEST PRO GROUP OPTION SELECTED ''''''''''''''''

                                    If DirectCast(tblBillDetails.FindControl("hidBarcodeChar_" & i), HtmlInputHidden).Value.Trim().Length > 0 Then
                                        objDto.SampleNogenerationChar = DirectCast(tblBillDetails.FindControl("hidBarcodeChar_" & i), HtmlInputHidden).Value.Trim()
                                    ElseIf DirectCast(tblBillDetails.FindControl("hidProgroupChar_" & i), HtmlInputHidden).Value.Trim.Length > 0 Then   '''''''''' IF PRO GROUP CODE IS EMPTY ITEM
                                        objDto.SampleNogenerationChar = DirectCast(tblBillDetails.FindControl("hidProgroupChar_" & i), HtmlInputHidden).Value.Trim()
                                    End If

                                    Exit Select

                                Case Else

                                    If DirectCast(tblBillDetails.FindControl("hidBarcodeChar_" & i), HtmlInputHidden).Value.Trim().Length > 0 Then

                                        objDto.SampleNogenerationChar = DirectCast(tblBillDetails.FindControl("hidBarcodeChar_" & i), HtmlInputHidden).Value.Trim()

                                    End If

                                    Exit Select

                            End Select

                            ' Only checked rows with a valid location reach the list; unchecked
                            ' rows are skipped without adding a DTO.
                            objlistDto.Add(objDto)


                        End If

                    Next
                Else
                    ' The grid does not carry sub-procedure detail per row, so group view fetches
                    ' the bill details again for the current bills, serials and hdnNSCode codes,
                    ' with the trailing comma removed and the "Y" flag.
                    tblOutletName = objBLL.GetBillDetailsByBillNos(hidbillno.Value, hidbmcslno.Value, Session("HoCode").ToString().Trim(), hdnNSCode.Value.ToString().TrimEnd(","c), "Y")
                    Dim tblBillDetails As Table = DirectCast(plhtests.FindControl("tblBillDetails"), Table)
                    tbl = CType(ViewState("HeaderTable"), DataTable)
                    If IsNothing(tbl) Then
                        _genFn.RunScript(Me, "ShowError('Warning','No selection found');", False)
                        Exit Sub
                    End If
                    Dim chk As HtmlInputCheckBox
                    Dim TotalCount As Double = Val(ViewState("TotalCount"))
                    For i As Integer = 1 To TotalCount - 1
                        chk = DirectCast(tblBillDetails.FindControl("ChkGenSlno_" & i), HtmlInputCheckBox)
                        If (chk.Checked = True) Then

                            ' A "Y" in hdnsbgrptest_ marks a grid row that stands for a sub-group.
                            ' It is expanded to every detail row whose TSC_MAIN_PDCODESUB equals
                            ' the row's hidpdcodemn_ value for the same bill serial and main
                            ' procedure, giving one DTO each.
                            If (CType(tblBillDetails.FindControl("hdnsbgrptest_" & i), HtmlInputHidden).Value = "Y") Then
                                Dim dr As DataRow
                                ' The filter quotes each value, so the columns are compared as
                                ' text. A grid row whose detail rows were not returned by the
                                ' fetch contributes no DTO.
                                For Each dr In tblOutletName.Select("[TSC_MAIN_PDCODESUB]='" & DirectCast(tblBillDetails.FindControl("hidpdcodemn_" & i), HtmlInputHidden).Value & "' AND [BMC_SLNO]='" & DirectCast(tblBillDetails.FindControl("hidbmc_slno_" & i), HtmlInputHidden).Value & "' AND [PD_CODE]='" & DirectCast(tblBillDetails.FindControl("hidMainpdcode_" & i), HtmlInputHidden).Value & "'")
                                    objDto = New SampleCollectionDto() 'object for sending objlist while activity generating.
                                    objDto.BillNo = DirectCast(tblBillDetails.FindControl("hidbmno_" & i), HtmlInputHidden).Value
                                    objDto.BillSlno = DirectCast(tblBillDetails.FindControl("hidbmc_slno_" & i), HtmlInputHidden).Value
                                    objDto.MainPdCode = DirectCast(tblBillDetails.FindControl("hidMainpdcode_" & i), HtmlInputHidden).Value
                                    ' In group view, SubPdCode and BillCnt come from the matched
                                    ' detail row rather than the grid, so each expanded
                                    ' sub-procedure keeps its own count.
                                    objDto.SubPdCode = dr("TSC_PDCODESUB")

                                    objDto.UserCode = Session("UserCode").ToString().Trim()
                                    objDto.MultiHospitalCode = Session("HoCode").ToString().Trim()

                                    objDto.OriginalOuCode = DirectCast(tblBillDetails.FindControl("hidOuCode_" & i), HtmlInputHidden).Value
                                    objDto.BillCnt = dr("BMC_CNT")
                                    If DirectCast(tblBillDetails.FindControl("chkoutTest_" & i), HtmlInputCheckBox).Checked Then
                                        objDto.OutsideTest = "Y"
                                        objDto.OutsideTestRemarks = DirectCast(tblBillDetails.FindControl("txtRemarks_" & i), HtmlTextArea).Value
                                    Else
                                        objDto.OutsideTest = "N"
                                        objDto.OutsideTestRemarks = ""

                                    End If
                                    ' This branch makes no blank-location check; the destination
                                    ' is taken from hidLocation_ as found.
                                    objDto.DestinationOutlet = DirectCast(tblBillDetails.FindControl("hidLocation_" & i), HtmlInputHidden).Value.Trim()

                                    objDto.UserDomainName = Environment.UserDomainName
                                    objDto.MachineName = _genFn.GetClientIPAddress()
                                    objDto.AppName = "LR"
                                    ' Uses the same precedence as the per-row branch, but reads
                                    ' the characters from the detail row and treats DBNull as
                                    ' blank: the barcode character first, then SMC_SAMPLECHAR for
                                    ' "T" or PG_SAMPCH for "N".
                                    Select Case SampNoGenType
                                        Case "T" '''''''''''' IF TEST CAPTION OPTION SELECTED''''''''''''''''''
                                            Dim pdbarch As String
                                            pdbarch = ""
                                            Dim samplech As String
                                            samplech = ""
                                            If Not IsDBNull(dr("PDC_BARCODECHAR")) Then
                                                pdbarch = CStr(dr("PDC_BARCODECHAR"))
                                            End If

                                            If Not IsDBNull(dr("SMC_SAMPLECHAR")) Then
                                                samplech = CStr(dr("SMC_SAMPLECHAR"))
                                            End If

                                            If pdbarch.Trim.Length > 0 Then
                                                objDto.SampleNogenerationChar = pdbarch.Trim()
                                            ElseIf samplech.Trim.Length > 0 Then  '''''''''''' IF SAMPLE TYPE CODE IS EMPTY ITEM
                                                objDto.SampleNogenerationChar = samplech.Trim()
                                            End If
                                        Case "N"  '''''''''''' IF TEST PRO GROUP OPTION SELECTED ''''''''''''''''
                                            Dim pdbarch As String
                                            pdbarch = ""
                                            Dim samplech As String
                                            samplech = ""
                                            If Not IsDBNull(dr("PDC_BARCODECHAR")) Then
                                                pdbarch = CStr(dr("PDC_BARCODECHAR"))
                                            End If

                                            If Not IsDBNull(dr("PG_SAMPCH")) Then
                                                samplech = CStr(dr("PG_SAMPCH"))
                                            End If
                                            If pdbarch.Trim.Length > 0 Then
                                                objDto.SampleNogenerationChar = pdbarch.Trim()
                                            ElseIf samplech.Trim.Length > 0 Then   '''''''''' IF PRO GROUP CODE IS EMPTY ITEM
                                                objDto.SampleNogenerationChar = samplech.Trim()
                                            End If
                                        Case Else
                                            Dim pdbarch As String
                                            pdbarch = ""

                                            If Not IsDBNull(dr("PDC_BARCODECHAR")) Then
                                                pdbarch = CStr(dr("PDC_BARCODECHAR"))
                                            End If

                                            If pdbarch.Trim.Length > 0 Then

                                                objDto.SampleNogenerationChar = dr("PDC_BARCODECHAR").Trim()

                                            End If
                                    End Select
                                    ' One DTO is added per matched detail row, so a single checked
                                    ' sub-group row can put several entries into the duplicate
                                    ' check below.
                                    objlistDto.Add(objDto)
                                Next
                            Else
                                ' A non-group row matches detail rows on its exact sub procedure
                                ' code, bill serial, main code and bill count, so normally one DTO
                                ' results. If nothing matches, the checked row adds nothing.
                                Dim dr As DataRow
                                For Each dr In tblOutletName.Select("[TSC_PDCODESUB]='" & DirectCast(tblBillDetails.FindControl("hidsubpdcode_" & i), HtmlInputHidden).Value & "' AND [BMC_SLNO]='" & DirectCast(tblBillDetails.FindControl("hidbmc_slno_" & i), HtmlInputHidden).Value & "' AND [PD_CODE]='" & DirectCast(tblBillDetails.FindControl("hidMainpdcode_" & i), HtmlInputHidden).Value & "' AND [BMC_CNT]='" & DirectCast(tblBillDetails.FindControl("hidbmccount_" & i), HtmlInputHidden).Value & "'")
                                    objDto = New SampleCollectionDto() 'object for sending objlist while activity generating.
                                    objDto.BillNo = DirectCast(tblBillDetails.FindControl("hidbmno_" & i), HtmlInputHidden).Value
                                    objDto.BillSlno = DirectCast(tblBillDetails.FindControl("hidbmc_slno_" & i), HtmlInputHidden).Value
                                    objDto.MainPdCode = DirectCast(tblBillDetails.FindControl("hidMainpdcode_" & i), HtmlInputHidden).Value
                                    objDto.SubPdCode = dr("TSC_PDCODESUB")

                                    objDto.UserCode = Session("UserCode").ToString().Trim()
                                    objDto.MultiHospitalCode = Session("HoCode").ToString().Trim()

                                    objDto.OriginalOuCode = DirectCast(tblBillDetails.FindControl("hidOuCode_" & i), HtmlInputHidden).Value
                                    objDto.BillCnt = dr("BMC_CNT")
                                    If DirectCast(tblBillDetails.FindControl("chkoutTest_" & i), HtmlInputCheckBox).Checked Then
                                        objDto.OutsideTest = "Y"
                                        objDto.OutsideTestRemarks = DirectCast(tblBillDetails.FindControl("txtRemarks_" & i), HtmlTextArea).Value
                                    Else
                                        objDto.OutsideTest = "N"
                                        objDto.OutsideTestRemarks = ""

                                    End If
                                    objDto.DestinationOutlet = DirectCast(tblBillDetails.FindControl("hidLocation_" & i), HtmlInputHidden).Value.Trim()

                                    objDto.UserDomainName = Environment.UserDomainName
                                    objDto.MachineName = _genFn.GetClientIPAddress()
                                    objDto.AppName = "LR"
                                    Select Case SampNoGenType
                                        Case "T" '''''''''''' IF TEST CAPTION OPTION SELECTED''''''''''''''''''
                                            Dim pdbarch As String
                                            pdbarch = ""
                                            Dim samplech As String
                                            samplech = ""
                                            If Not IsDBNull(dr("PDC_BARCODECHAR")) Then
                                                pdbarch = CStr(dr("PDC_BARCODECHAR"))
                                            End If

                                            If Not IsDBNull(dr("SMC_SAMPLECHAR")) Then
                                                samplech = CStr(dr("SMC_SAMPLECHAR"))
                                            End If

                                            If pdbarch.Trim.Length > 0 Then
                                                objDto.SampleNogenerationChar = pdbarch.Trim()
                                            ElseIf samplech.Trim.Length > 0 Then  '''''''''''' IF SAMPLE TYPE CODE IS EMPTY ITEM
                                                objDto.SampleNogenerationChar = samplech.Trim()
                                            End If
                                        Case "N"  '''''''''''' IF TEST PRO GROUP OPTION SELECTED ''''''''''''''''
                                            Dim pdbarch As String
                                            pdbarch = ""
                                            Dim samplech As String
                                            samplech = ""
                                            If Not IsDBNull(dr("PDC_BARCODECHAR")) Then
                                                pdbarch = CStr(dr("PDC_BARCODECHAR"))
                                            End If

                                            If Not IsDBNull(dr("PG_SAMPCH")) Then
                                                samplech = CStr(dr("PG_SAMPCH"))
                                            End If
                                            If pdbarch.Trim.Length > 0 Then
                                                objDto.SampleNogenerationChar = pdbarch.Trim()
                                            ElseIf samplech.Trim.Length > 0 Then   '''''''''' IF PRO GROUP CODE IS EMPTY ITEM
                                                objDto.SampleNogenerationChar = samplech.Trim()
                                            End If
                                        Case Else
                                            Dim pdbarch As String
                                            pdbarch = ""

                                            If Not IsDBNull(dr("PDC_BARCODECHAR")) Then
                                                pdbarch = CStr(dr("PDC_BARCODECHAR"))
                                            End If

                                            If pdbarch.Trim.Length > 0 Then

                                                objDto.SampleNogenerationChar = dr("PDC_BARCODECHAR").Trim()

                                            End If
                                    End Select
                                    objlistDto.Add(objDto)
                                Next
                            End If

                        End If
                    Next
                End If
                ' Counts the distinct (BillNo, BillCnt) pairs; VB query anonymous types compare by
                ' value. For example, the pairs (B1,1), (B1,1), (B1,2) give 2 distinct pairs
                ' against 3 DTOs, so the batch is refused. An empty list gives 0 = 0 and passes.
                ResultCount = (From a In objlistDto
                               Select Slno = a.BillNo, a.BillCnt Distinct).Count
                If objlistDto.Count > ResultCount Then
                    _genFn.RunScript(Me, "ShowError('Warning','Cannot generate Sample number. There are duplicate procedures selected for sample generation')", False)
                    _genFn.RunScript(Me, "$('#divExpTime').hide();", True)
                    ' On each refusal path the temporary button is re-enabled and the
                    ' expected-time panel hidden, so the user can adjust the selection and retry.
                    btnTempButton.Disabled = False
                    Exit Sub
                End If
                ' The entire list goes in one call, and the page treats only a True result as
                ' success.
                result = objBLL.GenerateMutliSampleNumber(objlistDto)

                If result = True Then
                    _genFn.RunScript(Me, "ShowError('Info','Sample number generated successfully')", False)
                    ' The refresh runs in this order: rebuild bill details for the same bills, run
                    ' the btdummy handler, then reload the collection and acceptance grids and the
                    ' expected delivery time.
                    GetBillDetailsByBillNo(hidbillno.Value, hidbmcslno.Value, hdnNSCode.Value.ToString().TrimEnd(","c))
                    btdummy_ServerClick(Nothing, Nothing)

                    LoadSampleCollectionGrid(hidbmcslno.Value)
                    LoadDataForAcceptance(hidbmcslno.Value, LabOutlet)
                    displayExpDeliveryTime()

                    ' hdnSlno is set to "T" only after a successful generation.
                    hdnSlno.Value = "T"

                Else
                    _genFn.RunScript(Me, "ShowError('Error','Sample number not generated')", False)
                    _genFn.RunScript(Me, "$('#divExpTime').hide();", True)
                    btnTempButton.Disabled = False
                End If

            End If

        Catch ex As Exception
            ' Logs the method name, the message and the requested URL, then shows the same generic
            ' error as a False result.
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Error','Sample number not generated')", False)
            btnTempButton.Disabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one row checkbox in the grid is checked. It returns False with an
    ''' error script when all are unchecked, and also returns False through Exit Function when
    ''' HeaderTable is missing.
    ''' </summary>
    Private Function ValidatePage() As Boolean
        Dim empty As New ArrayList
        Dim tbl As DataTable
        Dim tblBillDetails As Table = DirectCast(plhtests.FindControl("tblBillDetails"), Table)
        tbl = CType(ViewState("HeaderTable"), DataTable)
        If IsNothing(tbl) Then
            _genFn.RunScript(Me, "ShowError('Warning','No selection found');", False)
            Exit Function
        End If
        Dim chk As HtmlInputCheckBox

        Dim TotalCount As Double = Val(ViewState("TotalCount"))

        ' For example, TotalCount 4 means rows 1..3; if all three are unchecked, empty.Count is 3
        ' = TotalCount - 1 and validation fails. With TotalCount 1 the loop is empty and 0 = 0, so
        ' an empty grid also fails.
        For i As Integer = 1 To TotalCount - 1

            chk = DirectCast(tblBillDetails.FindControl("ChkGenSlno_" & i), HtmlInputCheckBox)

            If (chk.Checked = False) Then
                empty.Add(1)
            End If
        Next
        If (empty.Count = TotalCount - 1) Then
            _genFn.RunScript(Me, "ShowError('Error','Please select a procedure')", False)
            Return False

        Else
            Return True
        End If
    End Function


End Class
