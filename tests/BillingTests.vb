Imports System.Text.RegularExpressions

''' <summary>
''' Runs against the live page through Site and the shared database, so counts and next bill numbers
''' depend on rows left by earlier tests; the expected values rely on patients P0001 to P0003, staff
''' 00101 and 00102 and items F001 to F004 being present.
''' </summary>
Public Class BillingTests
    ''' <summary>
    ''' Counts item rows by their hidden item-name field; an empty list gives 0, so the footer row
    ''' has no such field.
    ''' </summary>
    Private Shared Function Rows(ByVal html As String) As Integer
        Return Regex.Matches(html, "\$hiditemName""").Count
    End Function

    <Fact>
    Public Sub PageOpensWithTodayAndNextBillNumber()
        Dim page As New Site()
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), page.Form("txtdate"))
        Assert.Equal(0, Rows(page.Html))
        Assert.DoesNotContain("Server Error", page.Html)
        ' The next bill number is the highest cm_no read as an integer plus one, or 1 on an empty
        ' table; bills 7 and 12 give 13.
        Assert.Equal(CInt(Site.Sql("SELECT COALESCE(MAX(CAST(cm_no AS integer)), 0) + 1 FROM canbillmast")).ToString, page.Method("GetBillno"))
    End Sub

    <Fact>
    Public Sub PatientIdGivesAdmittedPatient()
        Dim page As New Site()
        ' The ID is trimmed and upper-cased before lookup, so " p0001" finds P0001 with admission
        ' IP0001.
        Dim pat = page.Method("loadPatdetails", New With {.type = " p0001"})
        Assert.Equal({"P0001", "RAVI KUMAR", "IP0001"}, {pat("Ptno"), pat("Ptname"), pat("Ptipno")})
        ' P0003 gets no name back; the save test below refuses the same patient as not admitted.
        Assert.Null(page.Method("loadPatdetails", New With {.type = "P0003"})("Ptname"))
        Assert.Equal("P0002", page.Method("checkPtID", New With {.type = "p0002"})("Ptno"))
    End Sub

    <Fact>
    Public Sub StaffIdAndStaffSearch()
        Dim page As New Site()
        ' A short staff ID comes back padded, 101 as 00101, together with its client, category and
        ' staff code.
        Dim st = page.Method("loadStaffdetails", New With {.type = "101"})
        Assert.Equal({"00101", "ARUN DAS", "STAFF WELFARE FUND", "C01", "DR", "ST101"}, {st("Stno"), st("Stname"), st("CustName"), st("CuCode"), st("ScCode"), st("StCode")})
        ' Empty filters list every staff member, three rows of class RwData.
        Dim all As String = page.Method("loadStaffList", New With {.Empno = "", .EpAlias = "", .EpName = ""})
        Assert.Equal(3, Regex.Matches(all, "class='RwData'").Count)
        ' Alias and name match by part and without regard to case; the one row carries 00102 and
        ' its category NS as a value.
        Dim found As String = page.Method("loadStaffList", New With {.Empno = "", .EpAlias = "mep", .EpName = "meera"})
        Assert.Equal(1, Regex.Matches(found, "class='RwData'").Count)
        Assert.Contains("<td>00102</td>", found)
        Assert.Contains("value='NS'", found)
        Assert.DoesNotContain("RwData", page.Method("ClrscrStaffSearch"))
    End Sub

    <Fact>
    Public Sub ItemRateByTypeCategoryAndAdmission()
        Dim page As New Site()
        ' F001 costs 8.00 for an admitted patient, 10.00 without admission and 6.00 for staff
        ' category NS; an unknown item gives 0.00 rather than an error.
        Assert.Equal("8.00", page.Method("LoadItemRate", New With {.FiCode = "F001", .Type = "G", .Sccode = "", .IPno = "IP0001"}))
        Assert.Equal("10.00", page.Method("LoadItemRate", New With {.FiCode = "F001", .Type = "G", .Sccode = "", .IPno = ""}))
        Assert.Equal("6.00", page.Method("LoadItemRate", New With {.FiCode = "F001", .Type = "S", .Sccode = "NS", .IPno = ""}))
        Assert.Equal("0.00", page.Method("LoadItemRate", New With {.FiCode = "F999", .Type = "G", .Sccode = "", .IPno = ""}))
    End Sub

    <Fact>
    Public Sub ItemsFoundByPartOfTheirName()
        Dim page As New Site()
        ' Any part of the name matches: "ff" finds only COFFEE, and an unmatched text gives an
        ' empty array.
        Dim items As Object() = page.Method("loadItemList", New With {.Item = "ff"})
        Assert.Equal({"F002:COFFEE"}, items.Select(Function(i) i("FiCode") & ":" & i("FiName")))
        Assert.Empty(page.Method("loadItemList", New With {.Item = "pizza"}))
    End Sub

    <Fact>
    Public Sub BillIsAddedSavedFoundLoadedAndCancelled()
        Dim page As New Site()
        ' The fetched number goes into txtBill so the saved bill can be found by it in the list
        ' below.
        Dim billNo = page.Method("GetBillno")
        page.Form("txtBill") = billNo
        ' The ampersand checks that the bill list HTML-encodes the name (&amp; below).
        page.Form("txtPtno") = "P0002" : page.Form("txtpname") = "ANITA & NAIR" : page.Form("hidIpno") = "IP0002"
        page.AddItem("TEA", "F001", "2", "8.00")
        page.AddItem("COFFEE", "F002", "1", "10.00")
        Assert.Equal(2, Rows(page.Html))
        ' Net is 2 x 8.00 + 1 x 10.00 = 26.00.
        Assert.Contains("26.00", page.Form("hidnetamt"))
        ' Posts the first row's delete image button, which removes TEA and leaves COFFEE at 10.00.
        page.Click(Regex.Match(page.Html, "name=""(RptBillDetl\$ctl\d+\$imgDelete)""").Groups(1).Value, True)
        Assert.Equal(1, Rows(page.Html))
        Assert.Equal("10.00", page.Form("hidnetamt"))
        Assert.Contains("Data Saved successfully", page.Click("btSave"))
        ' A successful save empties the item list.
        Assert.Equal(0, Rows(page.Html))

        ' All six filters match the saved bill here, including lower-case p0002 and the partial
        ' name anita.
        Dim list As String = page.Method("loadBillList", New With {.Bdate = Date.Today.ToString("dd/MM/yyyy"), .Bno = billNo, .ptno = "p0002", .Pname = "anita", .Bamt = "10.00", .Ptype = "I"})
        ' The row shows the encoded name, net, user ADMIN and a disabled cancel box left unchecked
        ' until the bill is cancelled.
        Assert.Contains("<td>ANITA &amp; NAIR</td><td>10.00</td><td>ADMIN</td><td><input type='checkbox' id='chkcancel' disabled />", list)
        ' The bill's serial is read from the hidden field in its row and posted in hdnbillslno for
        ' both load and cancel.
        Dim slno = Regex.Match(list, "id='hidcmcslno' runat='server' value='(\d+)'").Groups(1).Value
        page.Form("hdnbillslno") = slno
        ' Loading answers with script calling setbutton() and refills the list from the saved
        ' detail.
        Assert.Contains("setbutton()", page.Click("btload"))
        Assert.Equal(1, Rows(page.Html))
        Assert.Contains("COFFEE", page.Html)
        Assert.Equal("10.00", page.Form("hidnetamt"))

        ' With hdncancelstat false the cancel goes ahead; posting true below yields Bill Already
        ' Cancelled instead.
        page.Form("hdnbillslno") = slno : page.Form("hdncancelstat") = "false" : page.Form("hdncanceltype") = "G"
        Assert.Contains("Bill Cancelled successfully", page.Click("btncancel"))
        ' Blank filters besides the bill number still find the bill, whose cancel box is now
        ' checked.
        list = page.Method("loadBillList", New With {.Bdate = "", .Bno = billNo, .ptno = "", .Pname = "", .Bamt = "", .Ptype = ""})
        Assert.Contains("checked='checked'", list)
        page.Form("hdncancelstat") = "true"
        Assert.Contains("Bill Already Cancelled", page.Click("btncancel"))
        ' The report button answers with script calling clearlodbill().
        Assert.Contains("clearlodbill()", page.Click("btnrpt"))
    End Sub

    ''' <summary>
    ''' Each case starts with TEA F001 listed for P0001 and trips one check: blank patient or staff
    ''' ID, blank item, zero units, zero rate, a name without an item code, or TEA added a second
    ''' time.
    ''' </summary>
    <Theory>
    <InlineData("G", "I", "", "TEA", "F001", "1", "8.00", "Patient ID cannot be blank")>
    <InlineData("S", "R", "", "TEA", "F001", "1", "7.00", "Staff ID cannot be blank")>
    <InlineData("G", "I", "P0001", "", "F001", "1", "8.00", "Item must be entered")>
    <InlineData("G", "I", "P0001", "TEA", "F001", "0", "8.00", "Unit must be entered")>
    <InlineData("G", "I", "P0001", "TEA", "F001", "1", "0.00", "Rate must be entered")>
    <InlineData("G", "I", "P0001", "TEAPOT", "", "1", "8.00", "Please Enter a Valid Item")>
    <InlineData("G", "I", "P0001", "TEA", "F001", "1", "8.00", "Item already added")>
    Public Sub AddRefusesWhatThePageChecks(type As String, payment As String, id As String, item As String, code As String, units As String, rate As String, warning As String)
        Dim page As New Site()
        page.Form("txtPtno") = "P0001"
        page.AddItem("TEA", "F001", "1", "8.00")
        page.Form("cmbtype") = type : page.Form("cmbPaymentType") = payment : page.Form("txtPtno") = id
        Assert.Contains("ShowError1('Warning','" & warning & "')", page.AddItem(item, code, units, rate))
        ' A refused add leaves only the row from setup.
        Assert.Equal(1, Rows(page.Html))
    End Sub

    ''' <summary>
    ''' Each case fails the save for one reason, and the canbillmast count taken before and after
    ''' proves nothing was written.
    ''' </summary>
    <Theory>
    <InlineData("G", "I", "", "", True, "Patient ID cannot be blank")>
    <InlineData("S", "R", "00101", "", True, "Please enter a valid client")>
    <InlineData("S", "R", "", "C01", True, "Staff ID cannot be blank")>
    <InlineData("G", "I", "P0001", "", False, "Add item into list")>
    <InlineData("S", "R", "00999", "C01", True, "Invalid staff ID")>
    <InlineData("S", "M", "00101", "C01", True, "Please enter a valid client")>
    <InlineData("G", "C", "P0003", "", True, "Patient not admitted")>
    Public Sub SaveRefusesWhatThePageChecks(type As String, payment As String, id As String, client As String, withItem As Boolean, warning As String)
        Dim page As New Site()
        Dim before = Site.Sql("SELECT count(*) FROM canbillmast")
        page.Form("txtPtno") = "P0001"
        If withItem Then page.AddItem("TEA", "F001", "1", "8.00")
        page.Form("cmbtype") = type : page.Form("cmbPaymentType") = payment : page.Form("txtPtno") = id
        ' For payment M the client name is set to one that does not exist, so the client check
        ' fails even with code C01.
        page.Form("hidCustomer") = client : page.Form("txtCustomer") = If(payment = "M", "NO SUCH CLIENT", "STAFF WELFARE FUND")
        Assert.Contains("'" & warning & "')", page.Click("btSave"))
        Assert.Equal(before, Site.Sql("SELECT count(*) FROM canbillmast"))
    End Sub

    <Fact>
    Public Sub StaffBillSavesWithItsClient()
        Dim page As New Site()
        page.Form("cmbtype") = "S" : page.Form("cmbPaymentType") = "R" : page.Form("txtPtno") = "00102"
        page.Form("txtpname") = "MEERA PILLAI" : page.Form("txtCustomer") = "NURSING COLLEGE" : page.Form("hidCustomer") = "C02"
        page.Form("hidScCode") = "NS" : page.Form("hidStCode") = "ST102" : page.Form("txtBill") = page.Method("GetBillno")
        page.AddItem("MEALS", "F004", "1", "40.00")
        Assert.Contains("Data Saved successfully", page.Click("btSave"))
        ' The bill is found by staff, client and net 40 (MEALS 1 x 40.00), taking the newest if
        ' earlier runs left others.
        Dim slno = Site.Sql("SELECT max(cmc_slno) FROM canbillmast WHERE em_code = '00102' AND cu_code = 'C02' AND cmn_netamt = 40")
        page.Form("cmbtype") = "S" : page.Form("hdnbillslno") = slno.ToString
        page.Click("btload")
        ' Loading restores the staff ID, client name and payment type R from the saved header.
        Assert.Equal({"00102", "NURSING COLLEGE", "R"}, {page.Form("txtPtno"), page.Form("txtCustomer"), page.Form("cmbPaymentType")})
    End Sub

    <Fact>
    Public Sub CashCollectedRefusesCancel()
        ' Inserts a bill already marked cmc_collected Y straight into the table; RETURNING hands
        ' back its new serial.
        Dim slno = Site.Sql("INSERT INTO canbillmast (cm_no, cmd_date, cmc_type, cmc_cacr, pt_no, cmn_gross, cmn_discount, cmn_netamt, cmc_collected, us_code) " &
                            "VALUES ('0', now(), 'G', 'C', 'P0001', 8, 0, 8, 'Y', 'U01') RETURNING cmc_slno")
        Dim page As New Site()
        page.Form("hdnbillslno") = slno.ToString : page.Form("hdncancelstat") = "false" : page.Form("hdncanceltype") = "G"
        Assert.Contains("Cash Already Collected", page.Click("btncancel"))
        ' The refusal leaves cmc_cancel at N.
        Assert.Equal("N", Site.Sql("SELECT cmc_cancel FROM canbillmast WHERE cmc_slno = @p0", slno))
    End Sub
End Class
