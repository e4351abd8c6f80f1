Imports System.Net

''' <summary>The jobs of the Visit Closing page, through the started program; each test makes its own hospital.</summary>
Public Class VisitClosingTests
    ''' <summary>
    ''' Posted as __EVENTTARGET, this raises the save control's postback event on the server as a
    ''' script-driven postback does.
    ''' </summary>
    Private Const SaveTarget As String = "btnadvsav"

    ''' <summary>The database's date, days from today, as the page shows it.</summary>
    Private Shared Function Today(Optional ByVal days As Integer = 0) As String
        ' The date comes from the database, because the page's default dates come from its clock
        ' and the two clocks may disagree near midnight.
        Return Site.Query("SELECT to_char(current_date + @p0, 'DD/MM/YYYY')", days)(0)
    End Function

    Private Shared Function Search(ByVal ParamArray fields() As String) As Dictionary(Of String, String)
        ' A clicked submit button posts its name with its text. Fields follow in name/value pairs,
        ' so Search("txtPtNo", "12") adds txtPtNo = 12.
        Dim changes As New Dictionary(Of String, String) From {{"BtnShow", "Search[Alt+R]"}}
        For i As Integer = 0 To fields.Length - 1 Step 2
            changes(fields(i)) = fields(i + 1)
        Next
        Return changes
    End Function

    Private Shared Function Save(ByVal page As Site, ByVal visit As String, ByVal reason As String, ByVal remarks As String, ByVal closeBill As Boolean) As Dictionary(Of String, String)
        Dim changes As New Dictionary(Of String, String) From {{"__EVENTTARGET", SaveTarget}}
        ' With no visit only the event target is posted, which is the "nothing to save" case.
        If visit IsNot Nothing Then
            changes(page.RowField(visit, "drp_reason")) = reason
            changes(page.RowField(visit, "txtremarks")) = remarks
            ' "on" is what a browser posts for a checked box that has no value attribute.
            If closeBill Then changes(page.RowField(visit, "chkclose")) = "on"
        End If
        Return changes
    End Function

    <Fact>
    Public Sub OpenPage_ListsTodaysOpenVisitsOfTheSessionsHospital()
        ' Five close days, read back through the hidden field below.
        Dim hospital As String = Site.NewHospital(True, 5)
        Dim visit As String() = Site.AddVisit(hospital, 0)
        Dim yesterdays As String() = Site.AddVisit(hospital, 1)
        ' Another hospital's visit of today must stay out of this session's list.
        Dim otherHospitals As String() = Site.AddVisit(Site.NewHospital(True), 0)
        Site.Query("UPDATE patient SET ptc_ptname = '<b>Test</b>' WHERE pt_no = @p0", visit(2))
        Dim page As New Site
        page.SignIn(hospital, hospital)

        Assert.Contains("value=""" & visit(0) & """", page.Html)
        ' The default range is today only, so yesterday's visit is absent.
        Assert.DoesNotContain(yesterdays(0), page.Html)
        Assert.DoesNotContain(otherHospitals(0), page.Html)
        Assert.Contains("id=""btSave""", page.Html)
        Assert.Equal(Today(), page.FieldValue("txtFrom"))
        Assert.Equal(Today(), page.FieldValue("txtTo"))
        Assert.Equal("5", page.FieldValue("hidvisitclosedays"))
        Assert.Contains("Mr. &lt;b&gt;Test&lt;/b&gt;", page.Html)
    End Sub

    <Fact>
    Public Sub OpenPage_SendsNoSessionToSignInAndOffersNoSaveWithoutTheRight()
        Dim page As New Site
        Dim response As Http.HttpResponseMessage = page.Open()
        ' Without a session the page answers 302; the client does not follow it.
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("/Login.aspx", response.Headers.Location.ToString())

        Dim hospital As String = Site.NewHospital(False)
        ' A NULL close-days value must appear as "0".
        Site.Query("UPDATE opparameter SET opn_visitclosedays = NULL WHERE mh_code = @p0", hospital)
        page.SignIn(hospital, hospital)
        Assert.Contains("id=""tblvisit""", page.Html)
        Assert.Equal("0", page.FieldValue("hidvisitclosedays"))
        ' Without a usermenu row the save button is not rendered.
        Assert.DoesNotContain("id=""btSave""", page.Html)
    End Sub

    <Fact>
    Public Sub Search_FiltersByPatientNumberAndByUser()
        Dim hospital As String = Site.NewHospital(True)
        Dim first As String() = Site.AddVisit(hospital, 0)
        Dim second As String() = Site.AddVisit(hospital, 0)
        ' The second visit's detail row now belongs to another user of the hospital, which the
        ' hidUserCode filter can select.
        Site.Query("INSERT INTO users VALUES (@p0, 'Other'); UPDATE visitmast SET us_code = @p0 WHERE vsc_slno = @p1", hospital & "X", second(0))
        Dim page As New Site
        page.SignIn(hospital, hospital)

        ' The number is typed without leading zeros; the page must pad it back to the stored ten
        ' characters.
        page.PostBack(Search("txtPtNo", first(2).TrimStart("0"c)))
        Assert.Equal(first(2), page.FieldValue("txtPtNo"))
        Assert.Contains(first(0), page.Html)
        Assert.DoesNotContain(second(0), page.Html)

        ' The patient filter is cleared, so only the user filter acts.
        page.PostBack(Search("txtPtNo", "", "hidUserCode", hospital & "X"))
        Assert.DoesNotContain(first(0), page.Html)
        Assert.Contains(second(0), page.Html)
    End Sub

    <Fact>
    Public Sub Search_WarnsOnMissingOrReversedDatesAndWhenNothingIsFound()
        Dim hospital As String = Site.NewHospital(True)
        Dim visit As String() = Site.AddVisit(hospital, 0)
        Dim page As New Site
        page.SignIn(hospital, hospital)

        ' From is tomorrow and To stays today, so the range is reversed.
        page.PostBack(Search("txtFrom", Today(1)))
        Assert.Contains("Warning: From date must be less than to date", page.Messages())
        Assert.DoesNotContain(visit(0), page.Html)

        page.PostBack(Search("txtFrom", ""))
        Assert.Contains("Warning: Must enter from date", page.Messages())

        ' A year-first date fails the page's To date format.
        page.PostBack(Search("txtFrom", Today(), "txtTo", "2026-12-31"))
        Assert.Contains("Warning: Error in To Date Format !", page.Messages())

        ' A range of yesterday only, while the visit is today.
        page.PostBack(Search("txtFrom", Today(-1), "txtTo", Today(-1)))
        Assert.Contains("Warning: No details found in given criteria", page.Messages())
    End Sub

    <Fact>
    Public Sub Clear_SetsTheFiltersBackToTodayAndSearchesAgain()
        Dim hospital As String = Site.NewHospital(True)
        Dim visit As String() = Site.AddVisit(hospital, 0)
        Dim page As New Site
        page.SignIn(hospital, hospital)
        ' Every filter is set so the visit is excluded before Clear runs.
        page.PostBack(Search("txtPtNo", "999", "txtFrom", Today(-2), "txtTo", Today(-1), "hidUserCode", "NOBODY"))
        Assert.DoesNotContain(visit(0), page.Html)

        page.PostBack(New Dictionary(Of String, String) From {{"btnClear", "Clear[Alt+C]"}})
        Assert.Equal("", page.FieldValue("txtPtNo"))
        Assert.Equal(Today(), page.FieldValue("txtFrom"))
        Assert.Equal(Today(), page.FieldValue("txtTo"))
        Assert.Equal("", page.FieldValue("hidUserCode"))
        Assert.Contains(visit(0), page.Html)
    End Sub

    <Fact>
    Public Sub Save_ClosesTheVisitWithAnEntryForEachReceipt()
        Dim hospital As String = Site.NewHospital(True)
        ' Two collected bills, each with one receipt.
        Dim visit As String() = Site.AddVisit(hospital, 0, (100D, True), (50D, True))
        Dim page As New Site
        page.SignIn(hospital, hospital)

        page.PostBack(Save(page, visit(0), "R2", "Seen", True))
        Assert.Contains("Info: Data saved successfully", page.Messages())
        Assert.DoesNotContain(visit(0), page.Html)
        ' One entry per receipt, both with bill status Y from the ticked close box. The closing
        ' user is the session's user code, which is the hospital code here.
        Assert.Equal({"R2|Seen|Y|" & hospital, "R2|Seen|Y|" & hospital},
                     Site.Query("SELECT rs_code, remarks, bill_status, closed_uscode FROM visitclose WHERE vsc_slno = @p0", visit(0)))
        Assert.Equal("2", Site.Query("SELECT count(DISTINCT rpc_slno) FROM visitclose WHERE vsc_slno = @p0", visit(0))(0))
    End Sub

    <Fact>
    Public Sub Save_WarnsWithoutReasonOrRemarksReportsAFailureAndSavesAVisitWithoutReceiptsOnce()
        Dim hospital As String = Site.NewHospital(True)
        Dim visit As String() = Site.AddVisit(hospital, 0)
        Dim page As New Site
        page.SignIn(hospital, hospital)

        page.PostBack(Save(page, Nothing, Nothing, Nothing, False))
        Assert.Contains("Warning: Nothing to save", page.Messages())
        ' Empty remarks must stop the save with a warning.
        page.PostBack(Save(page, visit(0), "R1", "", False))
        Assert.Contains("Warning: Enter remarks", page.Messages())
        ' The remarks column holds 50 characters, so the insert fails.
        page.PostBack(Save(page, visit(0), "R1", New String("x"c, 60), False))
        ' A failed save leaves no row, as the next line checks.
        Assert.Contains("Warning: Data cannot be saved", page.Messages())
        Assert.Empty(Site.Query("SELECT 1 FROM visitclose WHERE vsc_slno = @p0", visit(0)))

        page.PostBack(Save(page, visit(0), "R1", "No show", False))
        Assert.Contains("Info: Data saved successfully", page.Messages())
        ' Without receipts one entry is written with an empty rpc_slno, and bill status is N
        ' because the close box was not ticked.
        Assert.Equal({"R1|No show|N|"}, Site.Query("SELECT rs_code, remarks, bill_status, rpc_slno FROM visitclose WHERE vsc_slno = @p0", visit(0)))
    End Sub

    <Fact>
    Public Sub GetOPBills_BlocksAVisitWithAnUncollectedBillOfItsDoctor()
        Dim hospital As String = Site.NewHospital(True)
        Dim blocked As String() = Site.AddVisit(hospital, 0, (120D, False))
        ' HTML in the bill type checks that pendbills comes back encoded.
        Site.Query("UPDATE opbill SET rp_type = '<b>Lab</b>' WHERE vsc_slno = @p0", blocked(0))
        Dim collected As String() = Site.AddVisit(hospital, 0, (80D, True))
        Dim page As New Site

        ' No sign-in here: the test expects the page method to answer without a session.
        Dim answer = page.CallPageMethod("GetOPBills", blocked(0), blocked(1), blocked(2))
        Assert.Equal(blocked(1), answer.GetProperty("docode").GetString())
        Assert.Equal("Can't Close the Visit, OP Bills Yet Not Collected", answer.GetProperty("msg").GetString())
        Assert.Contains("120.00", answer.GetProperty("pendbills").GetString())
        Assert.Contains("&lt;b&gt;Lab&lt;/b&gt;", answer.GetProperty("pendbills").GetString())

        answer = page.CallPageMethod("GetOPBills", collected(0), collected(1), collected(2))
        ' "0" and an empty message mean no uncollected bill blocks the close.
        Assert.Equal("0", answer.GetProperty("docode").GetString())
        Assert.Equal("", answer.GetProperty("msg").GetString())
    End Sub

    <Fact>
    Public Sub GetPendBills_ShowsTheBillTableWithItsGrandTotal()
        Dim hospital As String = Site.NewHospital(True)
        ' 100.5 + 20.25 = 120.75, which the table must show as the grand total.
        Dim visit As String() = Site.AddVisit(hospital, 0, (100.5D, False), (20.25D, False))
        Dim noBills As String() = Site.AddVisit(hospital, 0)
        Site.Query("UPDATE patient SET ptc_ptname = '<b>Test</b>' WHERE pt_no = @p0", visit(2))
        Dim page As New Site

        Dim table As String = page.CallPageMethod("GetPendBills", visit(0), visit(1), visit(2)).GetProperty("pendbills").GetString()
        Assert.Contains("Patient ID : " & visit(2), table)
        Assert.Contains("<td>120.75</td>", table)
        Assert.Contains("Patient Name : &lt;b&gt;Test&lt;/b&gt;", table)
        ' A visit with no bills gets the plain text instead of a table.
        Assert.Equal("No Pending Bills", page.CallPageMethod("GetPendBills", noBills(0), noBills(1), noBills(2)).GetProperty("pendbills").GetString())
    End Sub

End Class
