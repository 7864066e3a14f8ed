Imports System.Globalization

''' <summary>Search and filter the bill list.</summary>
Public Class SearchTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test has its own TestSite.
    ''' </summary>
    Private ReadOnly site As New TestSite

    ''' <summary>
    ''' Gives today shifted by offset days as dd/MM/yyyy in the invariant culture. For example,
    ''' Day(-1) is yesterday.
    ''' </summary>
    Private Shared Function Day(ByVal offset As Integer) As String
        Return Date.Today.AddDays(offset).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub ShowListsTheTypedRangeAndConvertsTheTypedPatientNumber()
        site.SignIn()
        ' The seven-day range reaches bill 000100, which dates from six days back. The typed 103
        ' is converted to the stored number PT000103.
        site.PostBack("btnshow", "txtFdate", Day(-7), "txtTdate", Day(0), "txtID", "103")
        Assert.Equal({"000100", "000103"}, site.BillNumbers())
        Assert.Contains("value=""PT000103""", site.Html)
    End Sub

    <Fact>
    Public Sub ShowWithFromAfterToWarnsAndResetsTheDates()
        site.SignIn()
        ' Sends a From date that is later than the To date.
        site.PostBack("btnshow", "txtFdate", Day(0), "txtTdate", Day(-2))
        Assert.Contains("ShowError('Warning','From date should not be greater than To date')", site.Html)
        ' After the warning, the reset puts yesterday's date into a date box.
        Assert.Contains("value=""" & Day(-1) & """", site.Html)
    End Sub

    <Fact>
    Public Sub ASearchByBillNumberReturnsThatBillAlone()
        site.SignIn()
        ' btndummy posts the typed bill number as the search.
        site.PostBack("btndummy", "txtBillID", "000102")
        Assert.Equal({"000102"}, site.BillNumbers())
        ' The one bill is ticked by the id its checkbox really renders.
        Dim tick = Regex.Match(site.Html, "\$\('#(\w+)'\)\.click\(\);")
        Assert.True(tick.Success)
        ' Checks that the clicked id belongs to a real checkbox input, not to an id the page never
        ' renders.
        Assert.Matches("<input [^>]*id=""" & tick.Groups(1).Value & """[^>]*type=""checkbox""", site.Html)
    End Sub

    <Fact>
    Public Sub ACountBoxAndATypeButtonNarrowTheList()
        site.SignIn()
        ' The VVIP box gives only 000101, which matches the dashboard's VVIP count of 1.
        site.PostBack("btndummy", "Type", "RadVVIPSum")
        Assert.Equal({"000101"}, site.BillNumbers())
        ' The emergency box gives only 000104.
        site.PostBack("btndummy", "Type", "radEmerg")
        Assert.Equal({"000104"}, site.BillNumbers())
        site.PostBack("btndummy", "Type", "RadAll", "ALL", "radIPMain", "hidCuripop", "I")
        Assert.Equal({"000102", "000104"}, site.BillNumbers())
        ' With two bills listed, no bill is ticked automatically.
        Assert.DoesNotContain("').click();", site.Html)
    End Sub

    <Fact>
    Public Sub APatientTypeNarrowsTheListUntilItsBoxIsEmptied()
        site.SignIn()
        ' The box and the hidden field are both sent as STAFF, and only 000103 is left.
        site.PostBack("btndummy", "txtserpattype", "STAFF", "hidptype", "STAFF")
        Assert.Equal({"000103"}, site.BillNumbers())
        ' The hidden field still holds STAFF, but the emptied box restores the full list, so the
        ' visible box decides whether the filter applies.
        site.PostBack("btndummy", "txtserpattype", "", "hidptype", "STAFF")
        Assert.Equal({"000101", "000102", "000103", "000104", "000105", "000106", "000107"}, site.BillNumbers())
        ' So it does for a user with outpatient rights alone.
        site.SignIn("opuser", "op123")
        site.PostBack("btndummy", "txtserpattype", "STAFF", "hidptype", "STAFF")
        Assert.Equal({"000103"}, site.BillNumbers())
    End Sub

    <Fact>
    Public Sub GetCurrentDayBillNarrowsByEachFilter()
        Dim bll As New SampleCollectionBLL
        ' Fixes hospital H01 and the Y argument and sets dates relative to today. The bill numbers
        ' are sorted, so only membership is checked, not the order.
        Dim bills = Function(pt As String, ns As String, pg As String, fromDay As Integer, toDay As Integer, bill As String, name As String, ipop As String, serv As String, mobile As String) _
            bll.GetCurrentDayBill(pt, "H01", "", ns, pg, Date.Today.AddDays(fromDay), Date.Today.AddDays(toDay), "Y", bill, name, ipop, serv, mobile, "", "") _
               .Rows.Cast(Of DataRow).Select(Function(r) r("BillNo").ToString()).OrderBy(Function(s) s).ToArray()
        Assert.Equal({"000101", "000102", "000103", "000104", "000105", "000106", "000107"}, bills("", "", "", -3, 0, "", "", "ALL", "", ""))
        ' A range covering six days back alone finds only 000100.
        Assert.Equal({"000100"}, bills("", "", "", -6, -6, "", "", "", "", ""))
        ' Nursing stations narrow inpatient bills only.
        Assert.Equal({"000101", "000102", "000103", "000105", "000106", "000107"}, bills("", "'NS1'", "", -3, 0, "", "", "", "", ""))
        Assert.Equal({"000106"}, bills("", "", "'PG3'", -3, 0, "", "", "", "", ""))
        Assert.Equal({"000102", "000104"}, bills("", "", "", -3, 0, "", "", "I", "", ""))
        Assert.Equal({"000103"}, bills("PT000103", "", "", -3, 0, "", "", "", "", ""))
        Assert.Equal({"000105"}, bills("", "", "", -3, 0, "000105", "", "", "", ""))
        ' The lowercase fragment fath finds a name beginning with Fath, so the name match is
        ' partial and ignores case.
        Assert.Equal({"000106"}, bills("", "", "", -3, 0, "", "fath", "", "", ""))
        ' The serv argument S1002 narrows the list to 000102.
        Assert.Equal({"000102"}, bills("", "", "", -3, 0, "", "", "", "S1002", ""))
        Assert.Equal({"000104"}, bills("", "", "", -3, 0, "", "", "", "", "9000000104"))
        ' A name as the page hands it, its quote doubled, is matched as typed.
        TestSite.Execute("UPDATE patient SET ptc_name = 'Fathima O''Neil' WHERE pt_no = 'PT000106'")
        ' The name is passed with its quote doubled, as the page hands it, and it still matches
        ' the single quote stored in the table.
        Assert.Equal({"000106"}, bills("", "", "", -3, 0, "", "O''Neil", "", "", ""))
    End Sub

    <Fact>
    Public Sub PatientNumberConvertFindsTheStoredNumber()
        Dim bll As New PatientBLL
        ' Bare digits are padded to the stored form, so 101 becomes PT000101.
        Assert.Equal("PT000101", bll.PatientNumberConvert("101"))
        ' A lowercase prefix is normalised to the stored PT000102.
        Assert.Equal("PT000102", bll.PatientNumberConvert("pt000102"))
        ' A number with no stored patient comes back unchanged.
        Assert.Equal("999", bll.PatientNumberConvert("999"))
    End Sub
End Class
