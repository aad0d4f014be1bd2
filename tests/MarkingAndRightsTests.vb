Imports System.Text.RegularExpressions

Public Class MarkingAndRightsTests
    ''' <summary>A new diet marking of P0001 (TEA x1, IDLI x2), as the Diet Marking screen makes it; returns its link's query.</summary>
    Private Shared Function NewMarking(ByRef dmSlno As String) As String
        ' Taking clock ticks modulo 100000000 gives T plus up to eight digits, so each run makes a
        ' marking not yet billed; the serial is handed back through dmSlno.
        dmSlno = "T" & (Date.Now.Ticks Mod 100000000).ToString
        Site.Sql("INSERT INTO dietmark VALUES (@p0, 'P0001', 'IP0001', 'W01', 'B12', 'LN', 'C2', 'N', current_date, 'DT2')", dmSlno)
        ' Two detail rows: TEA quantity 1 and F003 (IDLI) quantity 2, matching the link's patient,
        ' admission and codes.
        Site.Sql("INSERT INTO dietmarkdetl VALUES (@p0, 'F001', 1), (@p0, 'F003', 2)", dmSlno)
        Return "?CallFrom=DM&pt_no=P0001&DMSlNo=" & dmSlno & "&IpNo=IP0001&RcCode=W01&BedCode=B12&SUPTIME=LN&CsCode=C2&DBCType=N&DbDate=" &
               Date.Today.ToString("dd/MM/yyyy") & "&DietType=DT2&PntName=RAVI%20KUMAR"
    End Function

    <Fact>
    Public Sub MarkingLinkShowsItsItemsAndPatient()
        Dim page As New Site(NewMarking(""))
        ' Both marked items become rows, with IDLI quantity 2 shown as "IDLI (2 NOS)".
        Assert.Equal(2, Regex.Matches(page.Html, "\$hiditemName""").Count)
        Assert.Contains("value=""IDLI (2 NOS)""", page.Html)
        ' Net 44.00 for both items; with TEA at the admitted rate of 8.00, 36.00 falls to the two
        ' IDLI.
        Assert.Equal("44.00", page.Form("hidnetamt"))
        Assert.Contains("LoadpatDt('P0001')", page.Html)
        ' Save starts disabled and the type and payment lists are locked, so Site.Load leaves both
        ' lists out of Form.
        Assert.Contains("disabled", SaveButton(page.Html))
        Assert.Contains("<select name=""cmbtype"" disabled=""disabled""", page.Html)
        Assert.Contains("<select name=""cmbPaymentType"" disabled=""disabled""", page.Html)
    End Sub

    ''' <summary>Opens the link, edits a row (which opens Save), fills the header as LoadpatDt does and saves.</summary>
    Private Shared Function SaveFromLink(ByVal link As String) As String
        Dim page As New Site(link)
        page.Form("txtPtno") = "P0001" : page.Form("txtpname") = "RAVI KUMAR" : page.Form("hidIpno") = "IP0001"
        page.Form("txtBill") = page.Method("GetBillno")
        ' Clicks the first row's edit button; Add from the footer must then re-enable Save before
        ' saving.
        page.Click(Regex.Match(page.Html, "name=""(RptBillDetl\$ctl\d+\$ImageButton1)""").Groups(1).Value, True)
        Assert.DoesNotContain("disabled", SaveButton(page.Click(page.Footer("TxtItem").Replace("$TxtItem", "$imgAdd"), True)))
        Return page.Click("btSave")
    End Function

    Private Shared Function SaveButton(ByVal html As String) As String
        ' Picks out the whole btSave input tag so its disabled attribute can be checked.
        Return Regex.Match(html, "<input[^>]*id=""btSave""[^>]*>").Value
    End Function

    <Fact>
    Public Sub MarkingIsBilledOnce()
        Dim dmSlno As String = ""
        Dim link = NewMarking(dmSlno)
        Dim bills = Site.Sql("SELECT count(*) FROM canbillmast")
        Assert.Contains("Data Saved successfully", SaveFromLink(link))
        ' Saving copies the marking's cs_code, supply time, diet type and patient name into
        ' dietmarkbill under its serial.
        Assert.Equal("C2/LN/DT2/RAVI KUMAR", Site.Sql("SELECT cs_code || '/' || dmc_suptime || '/' || dt_code || '/' || pt_name FROM dietmarkbill WHERE dm_slno = @p0", dmSlno))
        Assert.Equal(bills + 1, Site.Sql("SELECT count(*) FROM canbillmast"))
        ' The new bill is type G, payment I, for P0001, even though the two disabled lists were
        ' never posted.
        Assert.Equal("GI/P0001", Site.Sql("SELECT cmc_type || cmc_cacr || '/' || pt_no FROM canbillmast ORDER BY cmc_slno DESC LIMIT 1"))
        Assert.Contains("Diet Already Billed", SaveFromLink(link))
        ' The refused second save adds no bill.
        Assert.Equal(bills + 1, Site.Sql("SELECT count(*) FROM canbillmast"))
    End Sub

    <Fact>
    Public Sub RateLockFollowsRightsAndCanteenParameter()
        Const Unlock As String = "$('[id^=RptBillDetl][id$=_txtRate]').removeAttr('disabled');"
        Dim page As New Site()
        ' By default the rate boxes are disabled and then unlocked, since user U01 holds the
        ' DTRATEEDIT right, while hidRateEdit stays N.
        Assert.Contains("').attr('disabled', 'disabled');", page.Html)
        Assert.Contains(Unlock, page.Html)
        Assert.Equal("N", page.Form("hidRateEdit"))
        Try
            ' Without that right the posted rate 1.00 and 50% discount are ignored: the saved row
            ' has rate 8.00, discount 0.00 and net 8.00.
            Site.Sql("DELETE FROM usermenu WHERE cmenu_uniqueid = 'DTRATEEDIT'")
            page = New Site()
            page.Form("txtBill") = page.Method("GetBillno")
            page.Form("txtPtno") = "P0001" : page.Form("txtpname") = "RAVI KUMAR" : page.Form("hidIpno") = "IP0001"
            page.Form(page.Footer("txtDiscPercentage")) = "50.00" : page.Form(page.Footer("txtDiscAmount")) = "0.50"
            page.AddItem("TEA", "F001", "1", "1.00")
            Assert.Contains("Data Saved successfully", page.Click("btSave"))
            Assert.Equal("8.00/0.00/8.00", Site.Sql("SELECT cdn_rate || '/' || cdn_disamt || '/' || cmn_netamt FROM canbillmast JOIN canbilldetl USING (cmc_slno) ORDER BY cmc_slno DESC LIMIT 1"))
            ' With cnn_editrate Y, hidRateEdit becomes Y and the unlock script is no longer
            ' written.
            Site.Sql("UPDATE canparam SET cnn_editrate = 'Y'")
            page = New Site()
            Assert.DoesNotContain(Unlock, page.Html)
            Assert.Equal("Y", page.Form("hidRateEdit"))
        Finally
            Site.Sql("INSERT INTO usermenu VALUES ('H01', 'U01', 'DT', 'S', 'DTRATEEDIT')")
            Site.Sql("UPDATE canparam SET cnn_editrate = 'N'")
        End Try
    End Sub
End Class
