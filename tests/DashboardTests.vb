Imports System.Globalization

''' <summary>Sign in and open the dashboard.</summary>
Public Class DashboardTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test starts with its own TestSite.
    ''' </summary>
    Private ReadOnly site As New TestSite

    <Fact>
    Public Sub SigningInOpensTheBillsOfTheRangeWithTheirCounts()
        site.SignIn()
        ' The page writes the acceptance-authorisation setting into its script, and it is N with
        ' the starting data.
        Assert.Contains("var AuthReq='N';", site.Html)
        ' The From box defaults to three days back. It is formatted with the invariant culture so
        ' that the comparison does not depend on the machine's culture.
        Assert.Equal(Date.Today.AddDays(-3).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), Regex.Match(site.Html, "id=""DoctorContentPlaceHolder_txtFdate""[^>]*value=""([^""]*)""").Groups(1).Value)
        Assert.Equal({"000101", "000102", "000103", "000104", "000105", "000106", "000107"}, site.BillNumbers())
        ' Counts for VVIP, VIP, HP, inpatient, outpatient, emergency and total. Inpatient 2 plus
        ' outpatient 5 gives the total of 7, which matches the seven bills listed.
        Assert.Equal({"1", "1", "1", "2", "5", "1", "7"}, {"divVvipReq", "divVipreq", "divHpReq", "divIp", "divOP", "divEmerg", "divtotReq"}.Select(Function(id) site.Text(id)).ToArray())
        ' Only PT000103's bill carries the allergy marker.
        Assert.Contains("data-allergyptno=""PT000103""", site.Html)
        Assert.DoesNotContain("data-allergyptno=""PT000101""", site.Html)
        ' Both pop-up lists show every entry checked at first.
        Assert.Equal(3, Regex.Matches(site.Html, "checked='checked'  id=chkProcedure").Count)
        Assert.Equal(2, Regex.Matches(site.Html, "checked='checked'  id=chkNProcedure").Count)
        ' Without a parameter row for the outlet the page still opens, on today's bills.
        TestSite.Execute("DELETE FROM lab_parameter")
        site.SignIn()
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), Regex.Match(site.Html, "id=""DoctorContentPlaceHolder_txtFdate""[^>]*value=""([^""]*)""").Groups(1).Value)
    End Sub

    <Fact>
    Public Sub AWrongPasswordStaysOnTheSignInPageWithItsMessage()
        ' A wrong password keeps the sign-in form, with the password box, on the page.
        site.SignIn("labuser", "wrong")
        Assert.Contains("Invalid user name or password", site.Html)
        Assert.Contains("name=""txtPassword""", site.Html)
        ' Without a signed-in session the dashboard sends the request on to the sign-in page.
        Assert.Contains("name=""txtPassword""", site.Get("SampleCollection.aspx"))
    End Sub

    <Fact>
    Public Sub AUserWithOutpatientRightsAloneGetsOutpatientBillsOnly()
        ' This user sees five bills. The missing 000102 and 000104 are the two that the inpatient
        ' filter in SearchTests returns.
        site.SignIn("opuser", "op123")
        Assert.Equal({"000101", "000103", "000105", "000106", "000107"}, site.BillNumbers())
        ' The outpatient button is marked active, and the inpatient button is not rendered at all.
        Assert.Contains("$('#DoctorContentPlaceHolder_TypeOPButton').addClass('ActiveButton');", site.Html)
        Assert.DoesNotContain("id=""DoctorContentPlaceHolder_TypeIPButton""", site.Html)
    End Sub
End Class
