' Builds barcode label print records for lab samples sent from the browser and saves them in one
' call. The web method reads the hospital, lab outlet and user codes from session and loads the
' bill details for the first visit number. For each posted entry it turns coded bill columns into
' display text, such as gender, bill type, age and patient type. An app setting picks one of two
' layouts: one record per entry, or one record per entry for every sample group on the bill. The
' message from SampleCollectionBLL.SaveBarCodeData is returned trimmed.
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.DataTableExtensions
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Linq
Imports System.Configuration

Partial Public Class LabResult_SampleCollection
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The method is Shared, so it has no page instance and reads session through
    ''' HttpContext.Current. Each SubData dictionary must hold VisNo, BmcSlno, PrintQty and
    ''' SampleNo, and also sampletype in the per-entry layout; a missing key throws.
    ''' </summary>
    <WebMethod()>
    Public Shared Function BarCodePrint(ByVal SubData As List(Of Dictionary(Of String, String))) As String

        Dim BarcodeString As String = ""
        Dim _genFn As New GenFunction
        Dim strMsg As String
        Dim LabOutlet As String = ""
        Dim GrpWiseView As String = ""

        ' A session LbCode wins. Without one, the outlet is looked up from HoCode, which must be
        ' in session or ToString throws.
        If IsNothing(HttpContext.Current.Session("LbCode")) Then
            LabOutlet = (New LabResultBLL()).GetLabOutLet(HttpContext.Current.Session("HoCode").ToString().Trim()).Trim()
        Else
            LabOutlet = HttpContext.Current.Session("LbCode").ToString()
        End If
        ' The lab parameter is read for the current hospital and outlet, and its GroupwiseView
        ' value is copied into GrpWiseView.
        Dim labParameter = (New LabResultBLL()).GetLabParameter(HttpContext.Current.Session("HoCode"), LabOutlet)
        GrpWiseView = labParameter.GroupwiseView

        Dim barcodeBasedOnSample As Integer = 0

        ' The setting picks the layout. With 0, each SubData entry gives one record carrying its
        ' group alias and barcode character. With any other value, each entry gives one record per
        ' distinct SM_CODE on the bill.
        barcodeBasedOnSample = ConfigurationManager.AppSettings("LabResultBarcodeBasedonSample")
        If IsNothing(barcodeBasedOnSample) = True Then
            barcodeBasedOnSample = 0
        End If
        Dim sampleList As New List(Of SampleCollectionPrintDto)
        If barcodeBasedOnSample = 0 Then
            ' Only the first distinct non-empty VisNo is used for the bill lookup, so every entry
            ' in SubData is taken to belong to that one bill. At least one entry needs a non-empty
            ' VisNo, or visNos(0) throws.
            Dim visNos = (From m In SubData
                           Where Not (m.Item("VisNo")).Equals("")
                           Select (m.Item("VisNo"))).Distinct().ToList()
            ' Bill details are fetched once for the whole request. The first distinct non-empty
            ' visit number is the key, and the other arguments are fixed "" and "N" values.
            Dim dt As DataTable = (New SampleCollectionBLL()).GetBillDetailsByBillNos("", visNos(0) _
                                                                  , HttpContext.Current.Session("HoCode").ToString().Trim(), "", "N")
            ' If the bill has no rows, no records are built, but SaveBarCodeData is still called
            ' with an empty list.
            If dt.Rows.Count > 0 Then
                Dim dv As New DataView(dt)
                For Each sampledet In SubData

                    Dim dtsample As DataTable

                    Dim samplenodto As New SampleCollectionPrintDto

                    ' ToTable(True, ...) gives distinct rows over the listed columns, which are
                    ' then filtered to this entry's BmcSlno. Single quotes are doubled so the
                    ' value stays a literal in the filter. CopyToDataTable throws when nothing
                    ' matches, so every BmcSlno must exist on the bill. Only row 0 is read from
                    ' here on.
                    dtsample = dv.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BM_NO", _
                                          "BMC_CACR", "Prefix", "BMC_IPOP", "PGC_ALIAS", "SMC_DATE", "PDC_BARCODECHAR") _
                        .Select("[BMC_SLNO]='" & sampledet("BmcSlno").ToString().Trim().Replace("'", "''") & "'").CopyToDataTable()
                    Dim gendval As String = ""
                    Dim age As String = ""
                    Dim billtype As String = ""
                    Dim patienttype As String = ""
                    Dim doctorname As String = ""
                    Dim servicenumber As String = ""

                    ' The doctor name and service number come from the first row for this bill
                    ' line. A Nothing or empty result leaves both as "", and a DBNull service
                    ' number becomes "".
                    Dim docds As DataTable = (New LabResultBLL()).GetDocNameForBill(dtsample.Rows(0)("BMC_SLNO"))
                    If Not IsNothing(docds) Then
                        If docds.Rows.Count > 0 Then
                            doctorname = docds.Rows(0)("DOC_NAME")
                            servicenumber = If(Not IsDBNull(docds.Rows(0)("PTC_SERVNO")), docds.Rows(0)("PTC_SERVNO"), "")
                        End If
                    End If
                    ' M maps to Male and F to Female. Any other non-null code maps to Others,
                    ' while DBNull leaves the gender as "".
                    If IsDBNull(dtsample.Rows(0)("PTC_SEX")) = False Then
                        Select Case dtsample.Rows(0)("PTC_SEX")
                            Case "M"
                                gendval = "Male"
                            Case "F"
                                gendval = "Female"
                            Case Else
                                gendval = "Others"
                        End Select
                    End If
                    ' A bill-type code not listed here, or DBNull, leaves billtype as "".
                    If IsDBNull(dtsample.Rows(0)("BMC_CACR")) = False Then
                        Select Case dtsample.Rows(0)("BMC_CACR")
                            Case "C"
                                billtype = "Cash"
                            Case "R"
                                billtype = "Credit"
                            Case "M"
                                billtype = "Complimentary"
                            Case "I"
                                billtype = "IP"
                            Case "O"
                                billtype = "OP Credit"
                        End Select
                    End If

                    ' Years take priority, so 34 gives "34Y". With zero years, months and days are
                    ' joined by a space: 0, 5 and 12 give "5M 12D". All zeros give "". Age is
                    ' still empty at this point, so no " / " is ever added. The age columns must
                    ' be numeric and non-null for these comparisons.
                    If dtsample.Rows(0)("PTN_YEARAGE") > 0 Then
                        If age <> "" Then
                            age = age & " / "
                        End If
                        age = age & dtsample.Rows(0)("PTN_YEARAGE") & "Y"
                    Else
                        If dtsample.Rows(0)("PTN_MONTHAGE") > 0 Then
                            If age <> "" Then
                                age = age & " "
                            End If
                            age = age & dtsample.Rows(0)("PTN_MONTHAGE") & "M"
                        End If
                        If dtsample.Rows(0)("PTN_DAYAGE") > 0 Then
                            If age <> "" Then
                                age = age & " "
                            End If
                            age = age & dtsample.Rows(0)("PTN_DAYAGE") & "D"
                        End If
                    End If
                    ' Any BMC_IPOP value other than "I" is treated as OP.
                    If (dtsample.Rows(0)("BMC_IPOP") = "I") Then
                        patienttype = "IP"
                    Else
                        patienttype = "OP"
                    End If
                    Dim Sbarcode = ""
                    ' The barcode character is added to the group alias in parentheses: alias HAEM
                    ' with character E gives "HAEM(E)".
                    If IsDBNull(dtsample.Rows(0)("PDC_BARCODECHAR")) = False Then
                        Sbarcode = "(" & dtsample.Rows(0)("PDC_BARCODECHAR") & ")"
                    Else
                        Sbarcode = ""
                    End If
                    samplenodto.Age = age
                    samplenodto.BillType = billtype
                    samplenodto.Gender = gendval
                    samplenodto.NoCopy = sampledet("PrintQty").ToString().Trim()
                    ' A DBNull PT_NO already turns into "" through ToString, so the stored value
                    ' is the column text.
                    samplenodto.Ptno = If(IsDBNull(dtsample.Rows(0)("PT_NO").ToString()) = True, "", dtsample.Rows(0)("PT_NO").ToString())
                    ' The name is the prefix and the patient name joined by a dot.
                    samplenodto.Ptname = dtsample.Rows(0)("Prefix").ToString() & "." & dtsample.Rows(0)("PTC_NAME").ToString()
                    samplenodto.SampleNo = sampledet("SampleNo").ToString().Trim()
                    samplenodto.Bilno = dtsample.Rows(0)("BM_NO").ToString()
                    samplenodto.UserCode = HttpContext.Current.Session("UserCode").ToString().Trim()
                    samplenodto.PType = patienttype
                    samplenodto.SampleChar = dtsample.Rows(0)("PGC_ALIAS").ToString() & Sbarcode
                    ' The sample date goes through the GenFunction helpers with the same
                    ' day-first, 12-hour pattern, and SampleDate is passed to ConvertToDate
                    ' instead of being assigned here.
                    _genFn.ConvertToDate(_genFn.GetDateString(dtsample.Rows(0)("SMC_DATE").ToString(), "dd/MM/yyyy hh:mm tt"), samplenodto.SampleDate, "dd/MM/yyyy hh:mm tt")
                    samplenodto.ServiceNo = servicenumber
                    samplenodto.DocName = doctorname
                    samplenodto.bmcslno = dtsample.Rows(0)("BMC_SLNO").ToString()
                    ' Only this layout sets SampleType, taken straight from the posted entry.
                    samplenodto.SampleType = sampledet("sampletype")
                    sampleList.Add(samplenodto)
                Next
            End If
            ' All records are saved in one call after the loop. A non-blank message is returned
            ' trimmed; a blank one gives "".
            strMsg = (New SampleCollectionBLL()).SaveBarCodeData(sampleList)
            If strMsg.Trim().Length > 0 Then
                BarcodeString = strMsg.Trim()
            Else
                BarcodeString = ""
            End If
        Else
            ' This uses the same first-visit-number lookup as the other layout, so at least one
            ' entry needs a non-empty VisNo, or visNos(0) throws.
            Dim visNos = (From m In SubData
                           Where Not (m.Item("VisNo")).Equals("")
                           Select (m.Item("VisNo"))).Distinct().ToList()
            Dim dt As DataTable = (New SampleCollectionBLL()).GetBillDetailsByBillNos("", visNos(0) _
                                                                  , HttpContext.Current.Session("HoCode").ToString().Trim(), "", "N")
            If dt.Rows.Count > 0 Then
                Dim dv As New DataView(dt)
                For Each sampledet In SubData

                    Dim selrow() As DataRow
                    Dim dtsample As DataTable

                    Dim samplenodto As New SampleCollectionPrintDto

                    dtsample = dv.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BM_NO", _
                                          "BMC_CACR", "Prefix", "BMC_IPOP", "PGC_ALIAS", "SMC_DATE", "PDC_BARCODECHAR") _
                        .Select("[BMC_SLNO]='" & sampledet("BmcSlno").ToString().Trim().Replace("'", "''") & "'").CopyToDataTable()

                    ' The distinct SM_CODE list covers the whole bill, not just this entry's row.
                    ' A bill with two groups and three posted entries therefore yields six
                    ' records.
                    Dim dtgroup As DataTable = dv.ToTable(True, "SM_CODE")
                    Dim gendval As String = ""
                    Dim age As String = ""
                    Dim billtype As String = ""
                    Dim patienttype As String = ""
                    Dim doctorname As String = ""
                    Dim servicenumber As String = ""

                    Dim docds As DataTable = (New LabResultBLL()).GetDocNameForBill(dtsample.Rows(0)("BMC_SLNO"))
                    If Not IsNothing(docds) Then
                        If docds.Rows.Count > 0 Then
                            doctorname = docds.Rows(0)("DOC_NAME")
                            servicenumber = If(Not IsDBNull(docds.Rows(0)("PTC_SERVNO")), docds.Rows(0)("PTC_SERVNO"), "")
                        End If
                    End If
                    If IsDBNull(dtsample.Rows(0)("PTC_SEX")) = False Then
                        Select Case dtsample.Rows(0)("PTC_SEX")
                            Case "M"
                                gendval = "Male"
                            Case "F"
                                gendval = "Female"
                            Case Else
                                gendval = "Others"
                        End Select
                    End If
                    If IsDBNull(dtsample.Rows(0)("BMC_CACR")) = False Then
                        Select Case dtsample.Rows(0)("BMC_CACR")
                            Case "C"
                                billtype = "Cash"
                            Case "R"
                                billtype = "Credit"
                            Case "M"
                                billtype = "Complimentary"
                            Case "I"
                                billtype = "IP"
                            Case "O"
                                billtype = "OP Credit"
                        End Select
                    End If

                    If dtsample.Rows(0)("PTN_YEARAGE") > 0 Then
                        If age <> "" Then
                            age = age & " / "
                        End If
                        age = age & dtsample.Rows(0)("PTN_YEARAGE") & "Y"
                    Else
                        If dtsample.Rows(0)("PTN_MONTHAGE") > 0 Then
                            If age <> "" Then
                                age = age & " "
                            End If
                            age = age & dtsample.Rows(0)("PTN_MONTHAGE") & "M"
                        End If
                        If dtsample.Rows(0)("PTN_DAYAGE") > 0 Then
                            If age <> "" Then
                                age = age & " "
                            End If
                            age = age & dtsample.Rows(0)("PTN_DAYAGE") & "D"
                        End If
                    End If
                    If (dtsample.Rows(0)("BMC_IPOP") = "I") Then
                        patienttype = "IP"
                    Else
                        patienttype = "OP"
                    End If
                    Dim Sbarcode = ""
                    If IsDBNull(dtsample.Rows(0)("PDC_BARCODECHAR")) = False Then
                        Sbarcode = "(" & dtsample.Rows(0)("PDC_BARCODECHAR") & ")"
                    Else
                        Sbarcode = ""
                    End If

                    ' A new DTO is created for each group, so the one made before this loop is
                    ' replaced before it is filled.
                    For Each dr As DataRow In dtgroup.Rows
                        samplenodto = New SampleCollectionPrintDto
                        Dim mainAliases As String = ""
                        ' MAINALIAS from every bill row with this SM_CODE is joined with commas
                        ' and the trailing comma is trimmed: rows A and B give "A,B".
                        selrow = dt.Select("[SM_CODE]='" & dr("SM_CODE") & "'")
                        For Each rows2 As DataRow In selrow
                            mainAliases = mainAliases & rows2("MAINALIAS") & ","
                        Next
                        mainAliases = mainAliases.TrimEnd(","c)
                        samplenodto.Age = age
                        samplenodto.BillType = billtype
                        samplenodto.Gender = gendval
                        ' Every group record of one entry repeats the same patient, bill and copy
                        ' fields. Only SampleChar differs, and SampleType is not set in this
                        ' layout.
                        samplenodto.NoCopy = sampledet("PrintQty").ToString().Trim()
                        samplenodto.Ptno = If(IsDBNull(dtsample.Rows(0)("PT_NO").ToString()) = True, "", dtsample.Rows(0)("PT_NO").ToString())
                        samplenodto.Ptname = dtsample.Rows(0)("Prefix").ToString() & "." & dtsample.Rows(0)("PTC_NAME").ToString()
                        samplenodto.SampleNo = sampledet("SampleNo").ToString().Trim()
                        samplenodto.Bilno = dtsample.Rows(0)("BM_NO").ToString()
                        samplenodto.UserCode = HttpContext.Current.Session("UserCode").ToString().Trim()
                        samplenodto.PType = patienttype
                        samplenodto.SampleChar = mainAliases
                        _genFn.ConvertToDate(_genFn.GetDateString(dtsample.Rows(0)("SMC_DATE").ToString(), "dd/MM/yyyy hh:mm tt"), samplenodto.SampleDate, "dd/MM/yyyy hh:mm tt")
                        samplenodto.ServiceNo = servicenumber
                        samplenodto.DocName = doctorname
                        samplenodto.bmcslno = dtsample.Rows(0)("BMC_SLNO").ToString()
                        sampleList.Add(samplenodto)
                    Next
                Next
            End If
            ' As in the other layout, the save runs once for the full list, and its trimmed
            ' message becomes the return value.
            strMsg = (New SampleCollectionBLL()).SaveBarCodeData(sampleList)
            If strMsg.Trim().Length > 0 Then
                BarcodeString = strMsg.Trim()
            Else
                BarcodeString = ""
            End If
        End If
        ' The caller gets "" both when the save message is blank and when the bill had no rows to
        ' print.
        Return BarcodeString
    End Function

End Class
