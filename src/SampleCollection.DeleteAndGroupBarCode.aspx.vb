' Page methods called from client script for lab sample collection: one deletes collected samples
' and the other prepares barcode label records. DeleteEntry turns each posted dictionary into a
' sample record, stamps it with session user and hospital codes plus environment and
' client-address details, and sends the whole batch to the business layer in one call.
' BarCodePrintGroup resolves the lab outlet and parameters for the session hospital, then loads
' bill details for the submitted bills. It expands each distinct row into as many print records as
' its default barcode quantity and saves them in one call. Both rely on Session values and report
' failures as returned strings.
Imports System.Reflection
Imports System.Web
Imports System.Web.Services
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient


Partial Public Class LabResult_SampleCollection
    Inherits System.Web.UI.Page


#Region "Sample Collection"


    ''' <summary>
    ''' Every dictionary must carry each key read below; a missing key throws inside the Try, so the
    ''' result is "Failure" and nothing is deleted, because the batch is only sent after the loop
    ''' finishes.
    ''' </summary>
    <WebMethod()>
    Public Shared Function DeleteEntry(Data As List(Of Dictionary(Of String, String))) As String

        Dim SampleDetail As New List(Of Core.SampleCollectionDto)
        Dim objgen As New GenFunction
        Dim bll As New SampleCollectionBLL
        Dim IsDeleted As Boolean
        Try
            For Each Dict As Dictionary(Of String, String) In Data
                Dim SampleDto As New Core.SampleCollectionDto
                SampleDto.BillSlno = Dict.Item("BillSlno").Trim
                SampleDto.MainPdCode = Dict.Item("MainPdCode").Trim
                SampleDto.SubPdCode = Dict.Item("SubPdCode").Trim
                ' Session values are re-read for every entry; if "UserCode" or "HoCode" is absent,
                ' ToString throws and the whole call returns "Failure".
                SampleDto.UserCode = System.Web.HttpContext.Current.Session("UserCode").ToString.Trim
                SampleDto.MultiHospitalCode = System.Web.HttpContext.Current.Session("HoCode").ToString.Trim
                SampleDto.BillCnt = Dict.Item("BillCnt").Trim
                SampleDto.SampleNo = Dict.Item("SampleNo").Trim
                ' Environment values describe the server process account, not the browser user,
                ' while MachineName receives the value returned by GetClientIPAddress.
                SampleDto.UserName = Environment.UserName
                SampleDto.UserDomainName = Environment.UserDomainName
                SampleDto.MachineName = objgen.GetClientIPAddress
                SampleDto.Remarks = Dict.Item("Remarks").Trim
                SampleDto.PatientName = Dict.Item("PatientName").Trim
                SampleDto.PatientID = Dict.Item("PatientID").Trim
                ' The posted date is expected in a day-first, 12-hour pattern with seconds and an
                ' AM/PM designator.
                objgen.ConvertToDate(Dict.Item("Sampledate").Trim, SampleDto.Sampledate, "dd/MM/yyyy hh:mm:ss tt")
                SampleDto.AppName = "Lab Result " & AssemblyInfo.GetVersionNumber & " MSC"
                SampleDto.SampleName = Dict.Item("SampleName").Trim
                SampleDetail.Add(SampleDto)
            Next


            ' All collected samples are deleted in a single business-layer call, and its Boolean
            ' outcome becomes the string the client checks.
            IsDeleted = bll.DeleteSampleNumber(SampleDetail)
            If IsDeleted Then
                DeleteEntry = "Success"
            Else
                DeleteEntry = "Failure"
            End If

        Catch AnyExcption As Exception


            ' The log gets the method name, exception message and request URL, but the client only
            ' ever sees "Failure".
            objgen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & AnyExcption.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, AnyExcption, "", "")


            DeleteEntry = "Failure"
        End Try

    End Function

#End Region

#Region "Barcode"

    ''' <summary>
    ''' Returns an empty string on success or when no bill rows match, otherwise the message from
    ''' SaveBarCodeData or from a caught exception.
    ''' </summary>
    <WebMethod()>
    Public Shared Function BarCodePrintGroup(ByVal SubData As String) As String
        Dim strErrormsg As String = ""
        Dim objlabbll As LabResultBLL
        Dim GrpWiseView As String = ""
        Dim ObjgenFunc As New GenFunction
        Dim lbCodes As String = ""
        Dim ParObject As Object
        Dim HoCode As String

        ' Prefers the outlet code stored in Session and otherwise looks it up for the hospital.
        ' This lookup and the parameter fetch run before the Try, so their exceptions reach the
        ' caller unlogged.
        If IsNothing(HttpContext.Current.Session("LbCode")) Then
            lbCodes = New LabResultBLL().GetLabOutLet(HttpContext.Current.Session("HoCode").ToString.Trim).Trim()
        Else
            lbCodes = HttpContext.Current.Session("LbCode").ToString
        End If

        HoCode = HttpContext.Current.Session("HoCode")
        objlabbll = New LabResultBLL()
        ParObject = objlabbll.GetLabParameter(HoCode, lbCodes)



        If Not IsNothing(ParObject) Then
            With ParObject
                GrpWiseView = .GroupwiseView
            End With
        End If
        Try


            Dim dtbilldetails As DataTable = New SampleCollectionBLL().GetBillDetailsByBillNos("", SubData, HttpContext.Current.Session("HoCode").ToString.Trim(), "", "N")
            Dim filterrows As DataView
            Dim dtfiltered As DataTable
            If dtbilldetails.Rows.Count > 0 Then
                filterrows = New System.Data.DataView(dtbilldetails)
                ' ToTable with distinct set to True keeps one row per unique combination of these
                ' columns, so detail lines differing only in other columns yield a single label
                ' source.
                dtfiltered = filterrows.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BM_NO", "BMC_CACR", "Prefix", "BMC_IPOP", "PGC_ALIAS", "PGN_DEFABARCODEQTY", "SMC_SLNO", "PDC_BARCODECHAR", "SMC_DATE", "SAMPLE")
                Dim recpt As New List(Of Core.SampleCollectionPrintDto)
                For index As Integer = 0 To dtfiltered.Rows.Count - 1
                    ' Runs PGN_DEFABARCODEQTY times for each row. For example, a quantity of 3
                    ' gives passes 0, 1 and 2, and so three identical print records each with
                    ' NoCopy 1. A quantity of 0 or less produces none.
                    For Times As Object = 0 To dtfiltered.Rows(index)("PGN_DEFABARCODEQTY") - 1
                        ' Rows without a sample number produce no labels at all.
                        If Not IsDBNull(dtfiltered.Rows(index)("SMC_SLNO")) Then
                            Dim printdto As Core.SampleCollectionPrintDto
                            Dim docname As String = ""
                            Dim dtdoc As DataTable
                            Dim age As String = ""
                            Dim sex As String = ""
                            Dim billtype As String = ""
                            Dim ptype As String = ""
                            Dim servno As String = ""
                            Dim sampletext As String = ""

                            ' The doctor lookup runs once per label pass; an empty or missing
                            ' result leaves the doctor name and service number blank.
                            dtdoc = New LabResultBLL().GetDocNameForBill(dtfiltered.Rows(index)("BMC_SLNO"))
                            If Not IsNothing(dtdoc) AndAlso dtdoc.Rows.Count > 0 Then
                                docname = dtdoc.Rows(0)("DOC_NAME")
                                servno = If(Not IsDBNull(dtdoc.Rows(0)("PTC_SERVNO")), dtdoc.Rows(0)("PTC_SERVNO"), "")
                            End If
                            If Not IsDBNull(dtfiltered.Rows(index)("PTC_SEX")) Then
                                ' Unrecognised sex codes become "Others"; a DBNull value leaves
                                ' the gender blank.
                                Select Case dtfiltered.Rows(index)("PTC_SEX")
                                    Case "M"
                                        sex = "Male"
                                    Case "F"
                                        sex = "Female"
                                    Case Else
                                        sex = "Others"
                                End Select
                            End If
                            If Not IsDBNull(dtfiltered.Rows(index)("BMC_CACR")) Then
                                ' A bill type code outside this list leaves billtype empty.
                                Select Case dtfiltered.Rows(index)("BMC_CACR")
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

                            ' Years alone are shown when positive; otherwise months and days are
                            ' joined with a space, so 0 years, 5 months and 12 days gives "5M 12D"
                            ' and 34 years gives "34Y".
                            If dtfiltered.Rows(index)("PTN_YEARAGE") > 0 Then
                                If age <> "" Then age += " / "
                                age = age & dtfiltered.Rows(index)("PTN_YEARAGE") & "Y"
                            Else
                                If dtfiltered.Rows(index)("PTN_MONTHAGE") > 0 Then
                                    If age <> "" Then age += " "
                                    age = age & dtfiltered.Rows(index)("PTN_MONTHAGE") & "M"
                                End If
                                If dtfiltered.Rows(index)("PTN_DAYAGE") > 0 Then
                                    If age <> "" Then age += " "
                                    age = age & dtfiltered.Rows(index)("PTN_DAYAGE") & "D"
                                End If
                            End If

                            ' Any value other than "I" is treated as an outpatient.
                            If dtfiltered.Rows(index)("BMC_IPOP") = "I" Then ptype = "IP" Else ptype = "OP"


                            printdto = New Core.SampleCollectionPrintDto()

                            If Not IsDBNull(dtfiltered.Rows(index)("PDC_BARCODECHAR")) Then

                                sampletext = "(" & dtfiltered.Rows(index)("PDC_BARCODECHAR") & ")"
                            Else
                                sampletext = ""
                            End If
                            printdto.Age = age
                            printdto.BillType = billtype
                            printdto.Gender = sex
                            printdto.NoCopy = 1
                            printdto.Ptno = If(IsDBNull(dtfiltered.Rows(index)("PT_NO").ToString), "", dtfiltered.Rows(index)("PT_NO").ToString)
                            ' The name is the prefix and patient name joined by a dot, so prefix
                            ' "Mr" produces "Mr." followed by the name.
                            printdto.Ptname = dtfiltered.Rows(index)("Prefix").ToString & "." & dtfiltered.Rows(index)("PTC_NAME").ToString
                            printdto.SampleNo = dtfiltered.Rows(index)("SMC_SLNO").ToString.Trim()
                            printdto.Bilno = dtfiltered.Rows(index)("BM_NO").ToString
                            printdto.UserCode = HttpContext.Current.Session("UserCode").ToString.Trim()
                            printdto.PType = ptype
                            ' The alias is followed by the bracketed barcode character, so alias
                            ' "EDTA" with character "L" gives "EDTA(L)"; with no character it is
                            ' just the alias.
                            printdto.SampleChar = dtfiltered.Rows(index)("PGC_ALIAS").ToString & sampletext
                            ' SMC_DATE is formatted to minute precision and parsed back, so any
                            ' seconds in the stored value are dropped from the label date.
                            ObjgenFunc.ConvertToDate(ObjgenFunc.GetDateString(CDate(dtfiltered.Rows(index)("SMC_DATE").ToString()), "dd/MM/yyyy hh:mm tt"), printdto.SampleDate, "dd/MM/yyyy hh:mm tt")
                            printdto.ServiceNo = servno
                            printdto.DocName = docname
                            printdto.bmcslno = dtfiltered.Rows(index)("BMC_SLNO").ToString()
                            printdto.SampleType = dtfiltered.Rows(index)("SAMPLE").ToString()
                            recpt.Add(printdto)
                        End If
                    Next
                Next
                Dim result As String
                ' All print records go to the business layer in one call after both loops finish,
                ' and a non-blank trimmed reply is treated as the error message.
                result = New SampleCollectionBLL().SaveBarCodeData(recpt)
                If result.Trim.Length > 0 Then
                    strErrormsg = result.Trim
                Else
                    strErrormsg = ""
                End If
            End If
            BarCodePrintGroup = strErrormsg
        Catch ex As Exception

            ObjgenFunc.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The raw exception message is returned so the client can display it in place of an
            ' error text.
            BarCodePrintGroup = ex.Message
        End Try
    End Function

#End Region
End Class
