Imports System.Data
Imports System.IO
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.Services
Imports System.Globalization

Partial Class Dietary_DietaryBilling
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState
    ''' <summary>
    ''' Logger for the instance handlers' catch blocks; the shared web methods cannot reach instance
    ''' fields, so each of them creates its own GenFunction when it fails.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' Number of decimals for every FormatNumber call on the page. It is not kept between requests
    ''' and starts at 0; Page_Load sets it to 2 before any postback handler runs, so zeros show as
    ''' "0.00".
    ''' </summary>
    Dim decimalCount As Decimal
    ''' <summary>
    ''' Per-request flags that LoadSpecificRights sets when the user holds the DTRATEEDIT or
    ''' DTDISEDIT right. SaveBill reads them later in the same request, which works because
    ''' Page_Load calls LoadSpecificRights before the button handlers run.
    ''' </summary>
    Dim RateEdit, DiscEdit As Boolean
    ''' <summary>
    ''' Result of the patient lookups, returned to the page's script as the web method's JSON
    ''' answer; fields left Nothing arrive as null.
    ''' </summary>
    Public Class Patient
        Public Ptno As String
        Public Ptname As String
        Public Ptipno As String
    End Class
    ''' <summary>
    ''' Result of loadStaffdetails: the padded staff ID, plus name, client, category and staff type
    ''' codes when the staff member exists.
    ''' </summary>
    Public Class Staff
        Public Stno As String
        Public StCode As String
        Public Stname As String
        Public CustName As String
        Public CuCode As String
        Public ScCode As String
    End Class
    ''' <summary>
    ''' One entry of the item suggestion list that loadItemList builds.
    ''' </summary>
    Public Class FoodItem
        Public FiCode As String
        Public FiName As String
    End Class
    ''' <summary>
    ''' Looks up a patient who is admitted now. Once the lookup runs, Ptno holds the normalized
    ''' number, while name and IP number stay Nothing when there is no current admission, so an
    ''' empty Ptname marks a patient who is not admitted.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function loadPatdetails(ByVal paramData As Dictionary(Of String, String)) As Patient
        Dim objtran As New DietBookCancelBLL
        Dim dt As New DataTable
        Dim strPtNo As String = ""
        Dim OPparent As New Patient
        Dim opPat As PatientBLL = New PatientBLL
        Try
            ' The number arrives under the key "type" and is trimmed and upper-cased to match the
            ' stored form, e.g. " ab12 " becomes "AB12". A missing key throws, and the catch
            ' returns an empty Patient.
            strPtNo = opPat.PatientNumberConvert(paramData.Item("type"))
            dt = objtran.LoadPatDetails(strPtNo)
            OPparent.Ptno = strPtNo
            If dt.Rows.Count > 0 Then
                OPparent.Ptname = dt.Rows(0).Item("ptc_ptname")
                ' DataTable column lookup ignores case when there is no exact match, so "Ip_No"
                ' finds the query's ip_no column.
                OPparent.Ptipno = dt.Rows(0).Item("Ip_No")
            End If
            Return OPparent
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            ' On any error the caller still gets an object, possibly with nothing filled in.
            Return OPparent
        End Try
    End Function
    ''' <summary>
    ''' Existence check only: Ptno is filled with the normalized number when the patient has a
    ''' current admission and is left Nothing otherwise; name and IP number are not returned.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function checkPtID(ByVal paramData As Dictionary(Of String, String)) As Patient
        Dim objtran As New DietBookCancelBLL
        Dim dt As New DataTable
        Dim strPtNo As String = ""
        Dim OPparent As New Patient
        Dim opPat As PatientBLL = New PatientBLL
        Try
            strPtNo = opPat.PatientNumberConvert(paramData.Item("type"))
            dt = objtran.LoadPatDetails(strPtNo)
            If dt.Rows.Count > 0 Then OPparent.Ptno = strPtNo

            Return OPparent
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return OPparent
        End Try
    End Function
    ''Ajax Call
    <WebMethod()> _
    Public Shared Function loadStaffdetails(ByVal paramData As Dictionary(Of String, String)) As Staff
        ' Ajax lookup of one staff member by the ID typed in the patient/staff box, returning the
        ' codes that the page needs for rates and client.
        Dim objtran As New DietaryBillingBLL
        Dim dt As New DataTable
        Dim StaffNo As String = ""
        Dim OPparent As New Staff
        Dim StrCondition As String = ""

        Try
            ' Short IDs are left-padded with zeros to five characters, e.g. "42" becomes "00042";
            ' IDs of five or more characters stay as typed. A missing "type" key throws and is
            ' logged.
            StaffNo = paramData.Item("type").PadLeft(5, "0")
            ' Single quotes are doubled so that the typed value stays inside the SQL literal;
            ' LoadStaff adds the WHERE.
            StrCondition = "em_code='" & StaffNo.Replace("'", "''") & "' "
            dt = objtran.LoadStaff(StrCondition)
            OPparent.Stno = StaffNo
            ' Stno is returned even when nothing matched; the other fields then stay Nothing.
            If dt.Rows.Count > 0 Then
                OPparent.Stname = dt.Rows(0).Item("stc_name")
                ' The join to customer is a LEFT JOIN, so a staff member without a client yields
                ' DBNull here, which is passed on as "".
                OPparent.CustName = IIf(IsDBNull(dt.Rows(0).Item("CUC_NAME")), "", dt.Rows(0).Item("CUC_NAME"))
                OPparent.CuCode = IIf(IsDBNull(dt.Rows(0).Item("cu_code")), "", dt.Rows(0).Item("cu_code"))
                OPparent.ScCode = dt.Rows(0).Item("sc_code")
                OPparent.StCode = dt.Rows(0).Item("st_code")
            End If
            Return OPparent
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return OPparent
        End Try
    End Function
    ''' <summary>
    ''' Bill number suggested to the page: one above the highest numeric cm_no saved so far, e.g. a
    ''' highest value of 117 gives "118", and "1" when no bill exists. It is worked out from the
    ''' table at the moment of the call.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetBillno() As String
        Dim objtran As New DietaryBillingBLL
        Return objtran.GetBillno()
    End Function
    ''' <summary>
    ''' Builds the staff search grid as HTML from up to three optional filters. Filled filters are
    ''' joined with AND, an all-empty search lists every staff member, and a failure returns "".
    ''' </summary>
    <WebMethod()> _
    Public Shared Function loadStaffList(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objtran As New DietaryBillingBLL
        Dim dt As New DataTable
        Dim strTableData As String
        Dim rowCount As Integer
        Dim Condition As String = ""
        Dim strBody As String = ""

        Try

            ' All three keys must be present in paramData; an absent key throws and is logged.
            If paramData.Item("Empno") <> "" Then
                ' The employee number is matched exactly as typed, without the zero padding that
                ' loadStaffdetails applies.
                Condition = "em_code='" & paramData.Item("Empno").Replace("'", "''") & "'  "
            End If
            If paramData.Item("EpAlias") <> "" Then

                ' Alias and name match anywhere in the text, upper-cased on both sides; e.g. Empno
                ' "7" and EpAlias "ram" give em_code='7' And UPPER(STC_ALIAS) LIKE '%RAM%'.
                ' PostgreSQL folds unquoted names to lower case, so STC_ALIAS refers to the
                ' subquery's stc_alias.
                Condition = IIf(Condition <> "", Condition & " And ", "") & " UPPER(STC_ALIAS) LIKE '%" & paramData.Item("EpAlias").Trim.ToUpper.Replace("'", "''") & "%'  "

            End If
            If paramData.Item("EpName") <> "" Then

                Condition = IIf(Condition <> "", Condition & " And ", "") & " UPPER(STC_NAME) LIKE '%" & paramData.Item("EpName").Trim.ToUpper.Replace("'", "''") & "%'  "

            End If

            ' LoadStaff puts this text after WHERE on its subquery, so the names refer to that
            ' subquery's columns; empty text means no WHERE.
            dt = objtran.LoadStaff(Condition)
            strBody = "<table id='tblStafflst' class='CommonTable dataTable' width='100%' border='0' cellspacing='0' cellpadding='4'>"
            strBody += "<thead><tr><th style='width: 5%;'>Sl#</th><th style='width: 10%;'>Emp ID</th><th style='width: 20%;'>Alias</th><th style='width: 25%;'>Name</th><th style='width: 20%;'>Category</th>"
            strBody += "<th style='width: 20%;'>Client</th>"

            strBody += "<th style='display:none;'>HiidenFields</th></tr></thead>"
            If dt.Rows.Count > 0 Then
                strBody += "<tbody>"
                ' rowCount gives the 1-based serial shown in the Sl# column.
                For Each dr In dt.Rows
                    rowCount = rowCount + 1

                    strBody += "<tr  class='RwData'><td id='thsl' class='tblRwIndx'>" & rowCount & "</td>"
                    ' Values are read from the DataRow by name, and those lookups ignore case, so
                    ' STC_alias and SCC_DESC find the lower-case columns.
                    strBody += "<td>" & dr("em_code") & "</td>"
                    strBody += "<td>" & dr("STC_alias") & "</td>"
                    strBody += "<td>" & dr("stc_name") & "</td>"
                    strBody += "<td>" & dr("SCC_DESC") & "</td>"
                    strBody += "<td>" & dr("CUC_NAME") & "</td>"

                    ' The codes travel in hidden inputs inside a hidden cell, so the page's script
                    ' can take client, category and staff type from the chosen row. A runat
                    ' attribute inside a string is plain markup to the browser and creates no
                    ' server control.
                    strBody += "<td style='display:none;'><input type='hidden' id='hidSLcucode' runat='server' value='" & dr("cu_code") & "'/>"
                    strBody += "<input type='hidden' id='hidSLsccode' runat='server' value='" & dr("sc_code") & "'/>"
                    strBody += "<input type='hidden' id='hidSLstcode' runat='server' value='" & dr("st_code") & "'/></td>"

                    strBody += "</tr>"
                Next
                strBody += "</tbody>"
            Else
                ' With no result, one placeholder row spans the columns in place of a tbody.
                strBody += "<tr><td colspan=8>No data available in table</td></tr>"
            End If
            strBody += "</table>"
            strTableData = strBody
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            strTableData = ""
        End Try
        Return strTableData
    End Function
    ''' <summary>
    ''' Builds the bill search grid. Up to six optional filters are joined with AND, and the results
    ''' come newest first (highest cmc_slno) because LoadBill uses that order when it is given "".
    ''' </summary>
    <WebMethod()> _
    Public Shared Function loadBillList(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objtran As New DietaryBillingBLL
        Dim dt As New DataTable
        Dim opPat As PatientBLL = New PatientBLL
        Dim strTableData As String
        Dim rowCount As Integer
        Dim Condition As String = ""
        Dim strBody As String = ""
        Dim strPatType As String = ""
        Dim strPatCode As String = ""
        Dim strPayType As String = ""
        Try

            ' Keys Bdate, Bno, ptno, Pname, Bamt and Ptype must all be present, and each is
            ' applied only when non-empty; Bdate is read in day/month/year order.
            If paramData.Item("Bdate") <> "" Then
                Condition = "to_date(cmd_date)= to_date('" & paramData.Item("Bdate").Replace("'", "''") & "', 'dd/MM/yyyy hh24:mi:ss') "
            End If
            If paramData.Item("Bno") <> "" Then
                Condition = IIf(Condition <> "", Condition & " And ", "") & "CM_NO = '" & paramData.Item("Bno").Replace("'", "''") & "'  "
            End If
            If paramData.Item("ptno") <> "" Then
                ' The patient number is normalized as elsewhere (trimmed, upper case) before the
                ' exact match.
                strPatCode = opPat.PatientNumberConvert(paramData.Item("ptno"))
                Condition = IIf(Condition <> "", Condition & " And ", "") & "PT_NO = '" & Replace(strPatCode, "'", "''") & "'  "

            End If
            If paramData.Item("Pname") <> "" Then

                Condition = IIf(Condition <> "", Condition & " And ", "") & " UPPER(CMC_NAME) LIKE '%" & paramData.Item("Pname").Trim.ToUpper.Replace("'", "''") & "%'  "

            End If
            If paramData.Item("Bamt") <> "" Then
                Condition = IIf(Condition <> "", Condition & " And ", "") & "CMN_NETAMT = '" & paramData.Item("Bamt").Replace("'", "''") & "'  "
            End If
            If paramData.Item("Ptype") <> "" Then
                ' Ptype holds the payment code (I, C, R or M) compared with cmc_cacr.
                Condition = IIf(Condition <> "", Condition & " And ", "") & "CMC_CACR = '" & paramData.Item("Ptype").Replace("'", "''") & "'  "
            End If
            dt = objtran.LoadBill(Condition, "")
            strBody = "<table id='tblbilllst' class='CommonTable dataTable' width='100%' border='0' cellspacing='0' cellpadding='4'>"
            strBody += "<thead><tr><th style='width: 5%;'>Sl#</th><th style='width: 10%;'>Date</th><th style='width: 10%;'>Bill#</th><th style='width: 10%;'>Type</th><th style='width: 10%;'>Category</th>"
            strBody += "<th style='width: 10%;'>Patient No</th><th style='width: 10%;'>Name</th><th style='width: 10%;'>Net Amount</th><th style='width: 10%;'>User</th><th style='width: 10%;'>Cancel</th>"
            strBody += "<th style='display:none;'>HiidenFields</th></tr></thead>"
            If dt.Rows.Count > 0 Then
                strBody += "<tbody>"
                For Each dr In dt.Rows
                    rowCount = rowCount + 1

                    strBody += "<tr  class='RwData'><td id='thsl' class='tblRwIndx'>" & rowCount & "</td>"
                    ' CMDDATE is already day/month/year text from the query, so it needs no
                    ' formatting here.
                    strBody += "<td>" & dr("CMDDATE") & "</td>"
                    strBody += "<td>" & HttpUtility.HtmlEncode(dr("CM_NO")) & "</td>"
                    ' Bill type code to label: G is General, S is Staff, and anything else is
                    ' blank; this label fills the column headed Category.
                    If dr("CMC_TYPE").ToString.Trim = "G" Then
                        strPatType = "General"
                    ElseIf dr("CMC_TYPE").ToString.Trim = "S" Then
                        strPatType = "Staff"
                    Else : strPatType = ""
                    End If
                    If dr("CMC_CACR").ToString.Trim = "I" Then
                        strPayType = "Inpatient"
                    ElseIf dr("CMC_CACR").ToString.Trim = "C" Then
                        strPayType = "Cash"
                    ElseIf dr("CMC_CACR").ToString.Trim = "R" Then
                        strPayType = "Credit"
                    ElseIf dr("CMC_CACR").ToString.Trim = "M" Then
                        strPayType = "Complimentary"
                    Else : strPayType = ""
                    End If
                    ' The payment label is written first to follow the header order, Type then
                    ' Category.
                    strBody += "<td>" & strPayType & "</td>"
                    strBody += "<td>" & strPatType & "</td>"
                    strBody += "<td>" & HttpUtility.HtmlEncode(dr("PT_NO")) & "</td>"
                    strBody += "<td>" & HttpUtility.HtmlEncode(dr("CMC_NAME")) & "</td>"
                    strBody += "<td>" & dr("CMN_NETAMT") & "</td>"
                    strBody += "<td>" & HttpUtility.HtmlEncode(dr("USC_NAME")) & "</td>"
                    ' The cancel box only shows state: it is checked for a bill with cmc_cancel
                    ' 'C' and disabled either way.
                    If dr("CMC_CANCEL").ToString() = "C" Then
                        strBody += "<td><input type='checkbox' id='chkcancel' checked='checked' disabled/></td>"
                    Else
                        strBody += "<td><input type='checkbox' id='chkcancel' disabled /></td>"
                    End If

                    ' Raw codes, not labels, are kept in hidden inputs so that a picked row gives
                    ' the page's script the bill's serial number, type and payment code.
                    strBody += "<td style='display:none;'><input type='hidden' id='hidcmcslno' runat='server' value='" & dr("cmc_slno") & "'/>"
                    strBody += "<input type='hidden' id='hidpattype' runat='server' value='" & dr("CMC_TYPE") & "'/>"
                    strBody += "<input type='hidden' id='hidpaytype' runat='server' value='" & dr("CMC_CACR") & "'/></td>"
                    strBody += "</tr>"
                Next
                strBody += "</tbody>"
            Else
                ' Placeholder row when no bill matches.
                strBody += "<tr><td colspan=10>No data available in table</td></tr>"
            End If
            strBody += "</table>"
            strTableData = strBody

        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            strTableData = ""
        End Try
        Return strTableData
    End Function
    ''' <summary>
    ''' Returns only the staff grid's header, for emptying the search result; its table id is
    ''' tblDietDtl, not the tblStafflst of the filled grid.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function ClrscrStaffSearch() As String
        Dim strBody As String = ""
        strBody = "<table id='tblDietDtl' class='CommonTable dataTable' width='100%' border='0' cellspacing='0' cellpadding='4'>"
        strBody += "<thead><tr><th style='width: 5%;'>Sl#</th><th style='width: 10%;'>Emp ID</th><th style='width: 20%;'>Alias</th><th style='width: 25%;'>Name</th><th style='width: 20%;'>Category</th>"
        strBody += "<th style='width: 20%;'>Client</th>"

        strBody += "<th style='display:none;'>HiidenFields</th></tr></thead>"

        strBody += "</table>"
        Return strBody
    End Function
    ''' <summary>
    ''' Header-only version of the bill grid, with the same columns as loadBillList and no rows.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function ClrscrBillSearch() As String
        Dim strBody As String = ""
        strBody = "<table id='tblDietDtl' class='CommonTable dataTable' width='100%' border='0' cellspacing='0' cellpadding='4'>"
        strBody += "<thead><tr><th style='width: 5%;'>Sl#</th><th style='width: 10%;'>Date</th><th style='width: 10%;'>Bill#</th><th style='width: 10%;'>Type</th><th style='width: 10%;'>Category</th>"
        strBody += "<th style='width: 10%;'>Patient No</th><th style='width: 10%;'>Name</th><th style='width: 10%;'>Net Amount</th><th style='width: 10%;'>User</th><th style='width: 10%;'>Cancel</th>"
        strBody += "<th style='display:none;'>HiidenFields</th></tr></thead>"

        strBody += "</table>"
        Return strBody
    End Function
    ''' <summary>
    ''' Rate of one item, for the entry row and for SaveBill. It returns "0.00" when there is no
    ''' rate row or the rate is null, e.g. for a staff category that has no staffrate entry for the
    ''' item. It has no catch, so errors reach the caller.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadItemRate(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objtran As New DietaryBillingBLL
        Dim dt As New DataTable
        Dim Rate As String
        Rate = "0.00"
        ' Type "S" selects the staff category rate by Sccode. Otherwise a non-empty IPno selects
        ' the inpatient rate, falling back to the cash rate when that is null, and an empty IPno
        ' selects the cash rate.
        dt = objtran.GetItemRate(paramData.Item("FiCode"), paramData.Item("Type"), paramData.Item("Sccode"), paramData.Item("IPno"))
        If dt.Rows.Count > 0 Then
            ' IIf evaluates both branches; that does no harm here because a row exists whenever
            ' this line runs.
            Rate = IIf(IsDBNull(dt.Rows(0).Item("itemRate")), "0.00", dt.Rows(0).Item("itemRate"))
        End If
        Return Rate
    End Function
    ''' <summary>
    ''' Item suggestions for the typed text: a case-insensitive substring match, in name order. An
    ''' empty text matches every item, since PostgreSQL strpos returns 1 for an empty search string.
    ''' On failure, whatever items were gathered so far are returned.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function loadItemList(ByVal paramData As Dictionary(Of String, String)) As List(Of FoodItem)
        Dim objtran As New DietaryBillingBLL
        Dim Items As New List(Of FoodItem)
        Try
            For Each dr As DataRow In objtran.LoadItems(paramData.Item("Item")).Rows
                Items.Add(New FoodItem With {.FiCode = dr("fi_code"), .FiName = dr("fic_name")})
            Next
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
        Return Items
    End Function
    ''' <summary>
    ''' Binds an empty table to the grid. This removes every item row while the repeater still
    ''' renders its header and footer, and callers use it to start a new bill.
    ''' </summary>
    Private Sub FillRepeater(Optional ByVal ReqNo As String = "")
        Try

            Dim dtBill As New DataTable()
            dtBill.Columns.Add("Slno")
            dtBill.Columns.Add("Item")
            dtBill.Columns.Add("Units")
            dtBill.Columns.Add("Rate")
            dtBill.Columns.Add("Disc%")
            dtBill.Columns.Add("DiscAmt")
            dtBill.Columns.Add("NetAmt")
            RptBillDetl.DataSource = dtBill
            RptBillDetl.DataBind()
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    Protected Sub RptBillDetl_Init(ByVal sender As Object, ByVal e As EventArgs) Handles RptBillDetl.Init
    End Sub
    ''' <summary>
    ''' Grid commands. The repeater keeps each row's values in hidden inputs, so each command
    ''' rebuilds a DataTable from them, changes it and binds it again. The footer row holds the
    ''' entry inputs used to add or edit an item.
    ''' </summary>
    Protected Sub RptBillDetl_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptBillDetl.ItemCommand
        Dim recordCount As Boolean = False
        Dim dtNew As DataTable = New DataTable()
        Dim rwNew As DataRow
        Dim slno As Integer = 0
        Dim itmslno As Integer = 0
        Dim i As Integer
        Try
            ' Saved and Removed are read back from hidden inputs. DeleteRow keeps a row whose
            ' Saved is 1 and flags it Removed instead, and GetAmount leaves out any row whose
            ' Removed is not "0".
            dtNew.Columns.Add("Slno")
            dtNew.Columns.Add("Item")
            dtNew.Columns.Add("ItemCode")
            dtNew.Columns.Add("Units")
            dtNew.Columns.Add("Rate")
            dtNew.Columns.Add("Disc%")
            dtNew.Columns.Add("DiscAmt")
            dtNew.Columns.Add("NetAmt")
            dtNew.Columns.Add("ItemSlno")
            dtNew.Columns.Add("Removed")
            dtNew.Columns.Add("Saved")
            dtNew.Columns.Add("Edited")


            Dim strCommand As String = e.CommandName
            Select Case strCommand
                Case "AddRow"
                    ' Page_Load disables Save on every request that comes from diet marking
                    ' (CallFrom=DM); a grid change enables it again for this response.
                    If Request("CallFrom") = "DM" Then
                        btSave.Enabled = True
                    End If
                    ' The repeater's last control is taken as the footer row, and FindControl
                    ' through its first child reaches the footer's entry inputs.
                    With RptBillDetl.Controls(RptBillDetl.Controls.Count - 1).Controls(0)

                        ' The first failing check shows a warning, focuses the field and leaves
                        ' without touching the grid. The checks run in order: patient ID for
                        ' inpatient payment, staff ID for staff bills, then item name, units, rate
                        ' and picked item code.
                        If cmbPaymentType.SelectedValue = "I" And (txtPtno.Value.Trim = "") Then
                            RunScript("ShowError1('Warning','Patient ID cannot be blank');", True)
                            txtPtno.Focus()
                            RunScript("Setwindow();", True)
                            Exit Sub
                        ElseIf (cmbtype.SelectedValue = "S") And (txtPtno.Value.Trim = "") Then
                            RunScript("ShowError1('Warning','Staff ID cannot be blank');", True)
                            txtPtno.Focus()
                            RunScript("Setwindow();", True)
                            Exit Sub
                        ElseIf DirectCast(.FindControl("TxtItem"), HtmlInputText).Value = "" Then
                            RunScript("ShowError1('Warning','Item must be entered');", True) 'blank itemname
                            DirectCast(.FindControl("TxtItem"), HtmlInputText).Focus()
                            RunScript("Setwindow();", True)
                            Exit Sub
                        ElseIf Val(DirectCast(.FindControl("txtUnits"), HtmlInputText).Value) = 0 Then
                            RunScript("ShowError1('Warning','Unit must be entered');", True) 'Zero Unit
                            DirectCast(.FindControl("txtUnits"), HtmlInputText).Focus()
                            RunScript("Setwindow();", True)
                            Exit Sub
                        ElseIf Val(DirectCast(.FindControl("txtRate"), HtmlInputText).Value) = 0 Then
                            RunScript("ShowError1('Warning','Rate must be entered');", True) 'Zero Rate
                            DirectCast(.FindControl("txtRate"), HtmlInputText).Focus()
                            RunScript("Setwindow();", True)
                            Exit Sub
                        ElseIf DirectCast(.FindControl("hiditemcode"), HtmlInputHidden).Value.Trim = "" Then
                            RunScript("ShowError1('Warning','Please Enter a Valid Item');", True) 'blank itemcode
                            DirectCast(.FindControl("txtRate"), HtmlInputText).Focus()
                            RunScript("Setwindow();", True)
                            Exit Sub

                        ElseIf DirectCast(.FindControl("txtDiscPercentage"), HtmlInputText).Value <> "0.00" And DirectCast(.FindControl("txtDiscAmount"), HtmlInputText).Value <> "0.00" Then
                        End If
                    End With

                    Dim rptControl As Repeater = RptBillDetl
                    dtNew.Clear()

                    ' Copies every current row from its hidden inputs and renumbers Slno from 1.
                    ' itmslno ends as the last row's ItemSlno, e.g. rows 1, 2 and 4 leave 4 and a
                    ' new item then gets 5.
                    For i = 0 To RptBillDetl.Items.Count - 1
                        rwNew = dtNew.NewRow()
                        slno = slno + 1
                        rwNew("Slno") = slno
                        rwNew("Item") = DirectCast(rptControl.Items(i).FindControl("hiditemName"), HtmlInputHidden).Value
                        rwNew("ItemCode") = DirectCast(rptControl.Items(i).FindControl("hiditemcodeM"), HtmlInputHidden).Value
                        rwNew("Units") = DirectCast(rptControl.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value
                        rwNew("Rate") = DirectCast(rptControl.Items(i).FindControl("hidrte"), HtmlInputHidden).Value
                        rwNew("Disc%") = DirectCast(rptControl.Items(i).FindControl("hiddiscprc"), HtmlInputHidden).Value
                        rwNew("DiscAmt") = DirectCast(rptControl.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value
                        rwNew("NetAmt") = DirectCast(rptControl.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value
                        rwNew("ItemSlno") = DirectCast(rptControl.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                        rwNew("Saved") = DirectCast(rptControl.Items(i).FindControl("hidSavd"), HtmlInputHidden).Value
                        rwNew("Removed") = DirectCast(rptControl.Items(i).FindControl("hidRemovd"), HtmlInputHidden).Value
                        rwNew("Edited") = DirectCast(rptControl.Items(i).FindControl("hidEditd"), HtmlInputHidden).Value

                        itmslno = rwNew("ItemSlno")
                        dtNew.Rows.Add(rwNew)
                    Next
                    With RptBillDetl.Controls(RptBillDetl.Controls.Count - 1).Controls(0)
                        ' A hidFootItemSlno that matches a row, as set by EditRow, points at the
                        ' row being edited: that row is updated in place and flagged Edited.
                        ' Otherwise the footer becomes a new row.
                        If dtNew.Select("ItemSlno='" & DirectCast(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value & "'").Count <> 0 Then
                            rwNew = dtNew.Select("ItemSlno='" & DirectCast(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value & "'").FirstOrDefault
                            rwNew("Edited") = 1
                        Else

                            ' An item code already in the grid cannot be added a second time.
                            If dtNew.Select("ItemCode='" & DirectCast(.FindControl("hidItemCode"), HtmlInputHidden).Value & "'").Count = 0 Then
                                rwNew = dtNew.NewRow()
                                slno = slno + 1
                                rwNew("SlNo") = slno
                                rwNew("Saved") = 0
                                rwNew("Removed") = 0
                                rwNew("Edited") = 0
                                ' New rows start unsaved, not removed and not edited, with
                                ' ItemSlno one past the last row's (1 when the grid is empty).
                                rwNew("ItemSlno") = itmslno + 1
                            Else
                                RunScript("ShowError1('Warning','Item already added');", True)
                                RunScript("Setwindow();", True)
                                Exit Sub
                            End If

                        End If
                        ' These footer values overwrite the edited row or fill the new one.
                        rwNew("Item") = DirectCast(.FindControl("TxtItem"), HtmlInputText).Value
                        rwNew("ItemCode") = DirectCast(.FindControl("hidItemCode"), HtmlInputHidden).Value
                        rwNew("Units") = DirectCast(.FindControl("txtUnits"), HtmlInputText).Value
                        rwNew("Rate") = DirectCast(.FindControl("txtRate"), HtmlInputText).Value
                        rwNew("Disc%") = DirectCast(.FindControl("txtDiscPercentage"), HtmlInputText).Value
                        rwNew("DiscAmt") = DirectCast(.FindControl("txtDiscAmount"), HtmlInputText).Value
                        rwNew("NetAmt") = DirectCast(.FindControl("txtNetAmount"), HtmlInputText).Value
                        ' The edited row already belongs to dtNew, so only a row whose code is not
                        ' yet present is added.
                        If dtNew.Select("ItemCode='" & DirectCast(.FindControl("hidItemCode"), HtmlInputHidden).Value & "'").Count = 0 Then
                            dtNew.Rows.Add(rwNew)
                        End If

                    End With
                    dtNew.AcceptChanges()
                    If Not recordCount Then 'do not add updated record
                        RptBillDetl.DataSource = dtNew

                        RptBillDetl.DataBind()
                        ViewState("Added") = "Y"
                    Else
                        RunScript("ShowError1('Warning','Cannot Add new item Because Its Already Billed');", True)
                    End If
                ' EditRow copies the chosen row into the footer inputs without changing the grid.
                ' The row's ItemSlno goes into hidFootItemSlno so that the next AddRow updates the
                ' row instead of adding one.
                Case "EditRow"
                    If Request("CallFrom") = "DM" Then
                        btSave.Enabled = True
                    End If
                    Dim rptControl As Repeater = RptBillDetl
                    dtNew.Clear()

                    For i = 0 To RptBillDetl.Items.Count - 1
                        ' CommandArgument is compared with each row's ItemSlno, which the commands
                        ' carry over unchanged, not with the renumbered Slno that is shown.
                        If e.CommandArgument = DirectCast(rptControl.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value Then
                            With RptBillDetl.Controls(RptBillDetl.Controls.Count - 1).Controls(0)
                                DirectCast(.FindControl("TxtItem"), HtmlInputText).Value = DirectCast(RptBillDetl.Items(i).FindControl("hiditemName"), HtmlInputHidden).Value
                                DirectCast(.FindControl("hidItemCode"), HtmlInputHidden).Value = DirectCast(RptBillDetl.Items(i).FindControl("hiditemcodeM"), HtmlInputHidden).Value
                                ' Blank stored values are set to zero first so FormatNumber gets a
                                ' number. Units are copied as stored, while the money values are
                                ' reformatted with decimalCount, e.g. "12.5" shows as "12.50".
                                If String.IsNullOrEmpty(DirectCast(RptBillDetl.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value) Then
                                    DirectCast(RptBillDetl.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                                End If
                                DirectCast(.FindControl("txtUnits"), HtmlInputText).Value = DirectCast(RptBillDetl.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value

                                If String.IsNullOrEmpty(DirectCast(RptBillDetl.Items(i).FindControl("hidrte"), HtmlInputHidden).Value) Then
                                    DirectCast(RptBillDetl.Items(i).FindControl("hidrte"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                                End If
                                DirectCast(.FindControl("txtRate"), HtmlInputText).Value = FormatNumber(DirectCast(RptBillDetl.Items(i).FindControl("hidrte"), HtmlInputHidden).Value, decimalCount)

                                If String.IsNullOrEmpty(DirectCast(RptBillDetl.Items(i).FindControl("hiddiscprc"), HtmlInputHidden).Value) Then
                                    DirectCast(RptBillDetl.Items(i).FindControl("hiddiscprc"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                                End If
                                DirectCast(.FindControl("txtDiscPercentage"), HtmlInputText).Value = FormatNumber(DirectCast(RptBillDetl.Items(i).FindControl("hiddiscprc"), HtmlInputHidden).Value, decimalCount)

                                If String.IsNullOrEmpty(DirectCast(RptBillDetl.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value) Then
                                    DirectCast(RptBillDetl.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                                End If
                                DirectCast(.FindControl("txtDiscAmount"), HtmlInputText).Value = FormatNumber(DirectCast(RptBillDetl.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value, decimalCount)

                                If String.IsNullOrEmpty(DirectCast(RptBillDetl.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value) Then
                                    DirectCast(RptBillDetl.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                                End If
                                DirectCast(.FindControl("txtNetAmount"), HtmlInputText).Value = FormatNumber(DirectCast(RptBillDetl.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value, decimalCount)
                                DirectCast(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value = DirectCast(RptBillDetl.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                            End With
                            ' Puts the cursor in the footer's item box once the page is ready in
                            ' the browser.
                            RunScript("$('[id^=RptBillDetl][id$=_TxtItem]').focus();", False)
                        End If
                    Next
                ' DeleteRow rebuilds the grid without the chosen row, unless that row has Saved 1;
                ' such a row stays and gets Removed 1, so it remains visible but drops out of the
                ' totals. E.g. ItemSlno 1, 2 and 3 with an unsaved 2 deleted leave 1 and 3, shown
                ' as Slno 1 and 2.
                Case "DeleteRow" 'delete row from grid 
                    If Request("CallFrom") = "DM" Then
                        btSave.Enabled = True
                    End If
                    Dim rptControl As Repeater = RptBillDetl
                    dtNew.Clear()
                    For i = 0 To RptBillDetl.Items.Count - 1
                        If e.CommandArgument <> DirectCast(rptControl.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value Or DirectCast(rptControl.Items(i).FindControl("hidSavd"), HtmlInputHidden).Value = 1 Then

                            rwNew = dtNew.NewRow()

                            slno = slno + 1
                            rwNew("Slno") = slno
                            rwNew("Item") = DirectCast(rptControl.Items(i).FindControl("hiditemName"), HtmlInputHidden).Value
                            rwNew("ItemCode") = DirectCast(rptControl.Items(i).FindControl("hiditemcodeM"), HtmlInputHidden).Value
                            rwNew("Units") = DirectCast(rptControl.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value
                            rwNew("Rate") = DirectCast(rptControl.Items(i).FindControl("hidrte"), HtmlInputHidden).Value
                            rwNew("Disc%") = DirectCast(rptControl.Items(i).FindControl("hiddiscprc"), HtmlInputHidden).Value
                            rwNew("DiscAmt") = DirectCast(rptControl.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value
                            rwNew("NetAmt") = DirectCast(rptControl.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value
                            rwNew("Saved") = DirectCast(rptControl.Items(i).FindControl("hidSavd"), HtmlInputHidden).Value
                            rwNew("Edited") = DirectCast(rptControl.Items(i).FindControl("hidEditd"), HtmlInputHidden).Value
                            If e.CommandArgument = DirectCast(rptControl.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value And DirectCast(rptControl.Items(i).FindControl("hidSavd"), HtmlInputHidden).Value = 1 Then
                                rwNew("Removed") = 1
                            Else
                                rwNew("Removed") = DirectCast(rptControl.Items(i).FindControl("hidRemovd"), HtmlInputHidden).Value
                            End If
                            ' ItemSlno is kept as it was, so later additions continue from the
                            ' last remaining row's value.
                            rwNew("ItemSlno") = DirectCast(rptControl.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                            itmslno = rwNew("ItemSlno")
                            dtNew.Rows.Add(rwNew)
                        End If
                    Next

                    dtNew.AcceptChanges()
                    RptBillDetl.DataSource = dtNew
                    RptBillDetl.DataBind()
                    RptBillDetl.Controls(RptBillDetl.Controls.Count - 1).Controls(0).FindControl("TxtItem").Focus()
                ' ClearTxt empties the entry inputs: a blank item name and zero for every number.
                Case "ClearTxt"
                    With RptBillDetl.Controls(RptBillDetl.Controls.Count - 1).Controls(0)

                        DirectCast(.FindControl("TxtItem"), HtmlInputText).Value = ""

                        DirectCast(.FindControl("txtUnits"), HtmlInputText).Value = FormatNumber(0, decimalCount)

                        DirectCast(.FindControl("txtRate"), HtmlInputText).Value = FormatNumber(0, decimalCount)

                        DirectCast(.FindControl("txtDiscPercentage"), HtmlInputText).Value = FormatNumber(0, decimalCount)

                        DirectCast(.FindControl("txtDiscAmount"), HtmlInputText).Value = FormatNumber(0, decimalCount)

                        DirectCast(.FindControl("txtNetAmount"), HtmlInputText).Value = FormatNumber(0, decimalCount)

                    End With
            End Select
            ' Runs after every command that did not leave early, so the totals match the rebuilt
            ' grid.
            GetAmount()
            RunScript("Setwindow();", True)
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Totals the grid into the payable label and the hidden fields that SaveBill reads. Only rows
    ''' whose Removed is exactly "0" count: gross adds units × rate, while net and discount add the
    ''' stored row values. E.g. 2 × 50 with discount 10 and net 90, plus one removed row, give gross
    ''' 100.00, discount 10.00 and net 90.00.
    ''' </summary>
    Private Sub GetAmount()
        Dim Disc As Double
        Dim Gross As Double
        Dim Net As Double
        With RptBillDetl
            Try
                For i As Integer = 0 To RptBillDetl.Items.Count - 1

                    ' A blank row net or discount is replaced with zero so the sums below can
                    ' convert it.
                    If DirectCast(.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value = "" Then
                        DirectCast(.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                    End If
                    If String.IsNullOrEmpty(DirectCast(.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value) Then
                        DirectCast(.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                    End If
                    If DirectCast(.Items(i).FindControl("hidRemovd"), HtmlInputHidden).Value = "0" Then
                        ' Units and rate are converted with the current culture. A blank or
                        ' non-numeric value throws, the catch logs it, and the totals keep the
                        ' values they had.
                        Gross = Gross + Convert.ToDouble(DirectCast(.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value) * Convert.ToDouble(DirectCast(.Items(i).FindControl("hidrte"), HtmlInputHidden).Value)
                        Net = Net + Convert.ToDouble(DirectCast(.Items(i).FindControl("hidNtAmt"), HtmlInputHidden).Value)
                        Disc = Disc + Convert.ToDouble(DirectCast(.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value)
                    End If
                Next
                lblTotPayable.InnerText = FormatNumber(Net, decimalCount)
                hidgross.Value = FormatNumber(Gross, decimalCount)
                hiddiscamt.Value = FormatNumber(Disc, decimalCount)
                hidnetamt.Value = FormatNumber(Net, decimalCount)
            Catch ex As Exception
                _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                            ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Reads the outlet's CNN_EDITRATE flag into hidRateEdit: "N" first, then the stored value when
    ''' the outlet has a row and the value is not null. SaveBill calls this again, so at save time
    ''' the flag comes from the database, not from the posted field.
    ''' </summary>
    Public Sub LoadParamCanteen()
        Dim BLL As DiataryBLL = New DiataryBLL
        Dim ds As New DataTable()
        Try
            hidRateEdit.Value = "N"
            ds = BLL.LoadParamCanteen(Session("OutletCode"))
            If ds.Rows.Count > 0 Then
                hidRateEdit.Value = IIf(IsDBNull(ds.Rows(0).Item("CNN_EDITRATE")), "N", ds.Rows(0).Item("CNN_EDITRATE"))
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every request, before the button and grid handlers. The first request sets up an
    ''' empty bill or fills it from a patient link or a diet marking; every request then sets the
    ''' decimals, recomputes totals and applies the user's edit rights.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Diet marking requests keep Save disabled until a grid change, and the bill search button
        ' is hidden.
        If Request("CallFrom") = "DM" Then
            btSave.Enabled = False
            RunScript("$('#btnbillsearch').hide();", True)
        End If
        If IsPostBack = False Then
            LoadParamCanteen()
            FillRepeater()
            ' Today's date in day/month/year form, whatever the server culture.
            txtdate.Value = DateTime.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            Dim PtNo, Dmslno, Cscode, DBtype As String
            PtNo = Request.QueryString("pt_no") 'to get patient no from short link
            Dmslno = Request.QueryString("DMSlNo")
            Cscode = Request.QueryString("CsCode")
            DBtype = Request.QueryString("DBCType")
            ' A patient number in the query string is loaded by the page script and locked
            ' together with type and payment type, so the bill stays with that patient.
            ' JavaScriptStringEncode keeps quotes in the number from ending the script string.
            If PtNo <> "" Then

                RunScript("LoadpatDt('" & HttpUtility.JavaScriptStringEncode(PtNo) & "');", True)
                txtPtno.Attributes.Add("readonly", "true")
                cmbtype.Enabled = False
                cmbPaymentType.Enabled = False
            End If
            ' A diet marking serial with course and consumption type fills the grid with that
            ' marking's items at the inpatient rate; without both extra values the grid stays
            ' empty.
            If Dmslno <> "" Then
                Dim objtran As New DietaryBillingBLL
                Dim dt As New DataTable
                If Cscode <> "" AndAlso DBtype <> "" Then
                    Dim clsvarDisc As DataColumn
                    Dim clsvarNetAmt As DataColumn
                    Dim clsvarRemoved As DataColumn
                    Dim clsvarSaved As DataColumn
                    dt = objtran.GetItemListMarking(Dmslno, Cscode, DBtype, "")

                    clsvarNetAmt = New DataColumn
                    With clsvarNetAmt
                        .DataType = Type.GetType("System.Decimal")
                        .ColumnName = "NetAmt"
                        ' Net amount is an expression column that the DataTable works out, e.g.
                        ' rate 40 and units 3 give 120. Discounts start at zero, so net equals
                        ' gross here.
                        .Expression = "Rate * Units"
                    End With
                    dt.Columns.Add(clsvarNetAmt)

                    clsvarDisc = New DataColumn
                    With clsvarDisc
                        .DataType = Type.GetType("System.Decimal")
                        .ColumnName = "Disc%"
                        .DefaultValue = "0.00"
                    End With
                    dt.Columns.Add(clsvarDisc)

                    clsvarDisc = New DataColumn
                    With clsvarDisc
                        .DataType = Type.GetType("System.Decimal")
                        .ColumnName = "DiscAmt"
                        .DefaultValue = "0.00"
                    End With
                    dt.Columns.Add(clsvarDisc)


                    ' Removed and Saved start as "0", so GetAmount counts these rows and DeleteRow
                    ' drops them outright.
                    clsvarRemoved = New DataColumn
                    With clsvarRemoved
                        .ColumnName = "Removed"
                        .DefaultValue = "0"
                    End With
                    dt.Columns.Add(clsvarRemoved)

                    clsvarSaved = New DataColumn
                    With clsvarSaved
                        .ColumnName = "Saved"
                        .DefaultValue = "0"
                    End With
                    dt.Columns.Add(clsvarSaved)

                    ' Edited has no default and stays empty on these rows.
                    dt.Columns.Add("Edited")

                    RptBillDetl.DataSource = dt
                    RptBillDetl.DataBind()
                End If
            End If


        End If
        RunScript("ChangeType();", True)
        ' decimalCount is set before GetAmount so that the totals format with two decimals.
        ' LoadSpecificRights then sets RateEdit and DiscEdit for the handlers that follow in this
        ' request.
        decimalCount = 2
        GetAmount()
        LoadSpecificRights()
    End Sub
    ''' <summary>
    ''' Registers a script for the response; with addScriptTag it is wrapped to run when the
    ''' document is ready. The key joins the current second with Rnd, so the several scripts of one
    ''' request get different keys and are all emitted instead of being dropped as duplicates.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub
    ''' <summary>
    ''' Saves the bill on screen. It refuses a diet marking that is already billed, replaces values
    ''' the user may not edit, and writes header and items in one transaction. For diet marking
    ''' bills it then records the marking as billed, and it resets the screen.
    ''' </summary>
    Private Sub SaveBill()
        Dim objBE As New DietaryBillingDto
        Dim objBAL As New DietaryBillingBLL
        Dim objslBAL As New DietMarkBLL
        Dim DbdetlList As List(Of DietaryBillingDetlDto)
        Dim DbdetlBE As DietaryBillingDetlDto
        Dim Ptno As String
        Dim DMSlno As String
        Dim IpNo As String
        Dim Wardcode As String
        Dim BdCode As String
        Dim SuptimeCode As String
        Dim Cscode As String
        Dim Cconsty As String
        Dim Dbilldate As String
        Dim DietType As String
        Dim PatName As String
        Dim Billedck As String = ""
        Try

            ' From diet marking, the marking serial, diet type and supply time identify the
            ' marking; "Y" means a bill already covers it, and nothing is saved.
            If Request.QueryString("CallFrom") = "DM" Then
                Billedck = objBAL.GetBilled(Request.QueryString("DMSlNo"), Request.QueryString("DietType"), Request.QueryString("SUPTIME"))
                If Billedck = "Y" Then
                    RunScript("ShowError1('Info','Diet Already Billed');")
                    Exit Sub
                End If
            End If
            'a rate or discount that the user may not edit is the item's own, and the row's net follows it
            LoadParamCanteen()
            ' The rate counts as locked only when the user lacks DTRATEEDIT and the outlet's
            ' CNN_EDITRATE is not "Y"; either one lets the typed rate stand. Discounts have no
            ' outlet switch, only the DTDISEDIT right.
            Dim RateLocked As Boolean = Not RateEdit And hidRateEdit.Value <> "Y"
            If RateLocked Or Not DiscEdit Then
                For Each Row As RepeaterItem In RptBillDetl.Items
                    If RateLocked Then
                        ' The rate is fetched again on the server with the bill's type, staff
                        ' category and IP number, replacing whatever the browser posted.
                        DirectCast(Row.FindControl("hidrte"), HtmlInputHidden).Value = LoadItemRate(New Dictionary(Of String, String) From {{"FiCode", DirectCast(Row.FindControl("hiditemcodeM"), HtmlInputHidden).Value},
                            {"Type", cmbtype.SelectedValue}, {"Sccode", hidScCode.Value}, {"IPno", hidIpno.Value}})
                    End If
                    If Not DiscEdit Then
                        DirectCast(Row.FindControl("hiddiscprc"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                        DirectCast(Row.FindControl("hiddiscamt"), HtmlInputHidden).Value = FormatNumber(0, decimalCount)
                    End If
                    ' Row net is rebuilt as units × rate − discount amount, e.g. 3 × 40.00 − 0.00
                    ' gives 120.00. A blank or non-numeric unit throws, and the catch reports a
                    ' failed save.
                    DirectCast(Row.FindControl("hidNtAmt"), HtmlInputHidden).Value = FormatNumber(CDec(DirectCast(Row.FindControl("hidUnt"), HtmlInputHidden).Value) * CDec(DirectCast(Row.FindControl("hidrte"), HtmlInputHidden).Value) -
                        CDec(DirectCast(Row.FindControl("hiddiscamt"), HtmlInputHidden).Value), decimalCount)
                Next
                ' Totals are recomputed from the corrected rows because the header amounts below
                ' come from them.
                GetAmount()
            End If
            With objBE
                .CMC_CACR = cmbPaymentType.SelectedValue
                .CU_CODE = hidCustomer.Value
                ' General bills carry the typed number as patient number, and staff bills carry
                ' the same input as employee code.
                If cmbtype.SelectedValue = "G" Then
                    .PT_NO = txtPtno.Value.Trim
                Else
                    .EM_CODE = txtPtno.Value.Trim
                End If
                .CMC_NAME = txtpname.Value
                .ST_CODE = hidStCode.Value
                .IP_NO = hidIpno.Value
                ' The bill number is the posted value of txtBill.
                .CM_NO = txtBill.Value
                ' Header amounts come from the hidden totals that GetAmount filled.
                .CMN_GROSS = CDec(hidgross.Value)
                .CMN_DISCOUNT = CDec(hiddiscamt.Value)
                .CMN_NETAMT = CDec(hidnetamt.Value)
                .CMC_TYPE = cmbtype.SelectedValue
                .SC_CODE = hidScCode.Value
                .OU_CODE = Session("OutletCode")

            End With

            DbdetlList = New List(Of DietaryBillingDetlDto)
            With RptBillDetl
                ' One detail per grid row, in grid order; SaveDietryBill numbers them 1, 2, 3 and
                ' so on as cdn_slno.
                For i = 0 To RptBillDetl.Items.Count - 1
                    DbdetlBE = New DietaryBillingDetlDto
                    DbdetlBE.FI_CODE = DirectCast(.Items(i).FindControl("hiditemcodeM"), HtmlInputHidden).Value
                    DbdetlBE.CDN_QTY = DirectCast(.Items(i).FindControl("hidUnt"), HtmlInputHidden).Value
                    DbdetlBE.CDN_RATE = DirectCast(.Items(i).FindControl("hidrte"), HtmlInputHidden).Value
                    DbdetlBE.CDN_DISPER = DirectCast(.Items(i).FindControl("hiddiscprc"), HtmlInputHidden).Value
                    DbdetlBE.CDN_DISAMT = DirectCast(.Items(i).FindControl("hiddiscamt"), HtmlInputHidden).Value
                    DbdetlList.Add(DbdetlBE)
                Next
            End With
            ' SaveDietryBill commits header and items together, or returns False with nothing
            ' stored.
            If objBAL.SaveDietryBill(objBE, DbdetlList) = True Then
                Ptno = Request.QueryString("pt_no")
                DMSlno = Request.QueryString("DMSlNo")
                IpNo = Request.QueryString("IpNo")
                Wardcode = Request.QueryString("RcCode")
                BdCode = Request.QueryString("BedCode")
                SuptimeCode = Request.QueryString("SUPTIME")
                Cscode = Request.QueryString("CsCode")
                Cconsty = Request.QueryString("DBCType")
                Dbilldate = Request.QueryString("DbDate")
                DietType = Request.QueryString("DietType")
                PatName = Request.QueryString("PntName")
                ' These ten values come together only from a diet marking link. In that case the
                ' marking is also recorded as billed; otherwise only the bill is saved.
                If Ptno <> "" And DMSlno <> "" And IpNo <> "" And Wardcode <> "" And BdCode <> "" And SuptimeCode <> "" And Cscode <> "" And Cconsty <> "" And Dbilldate <> "" And PatName <> "" Then

                    Dim objBEmark As DietMarkDto
                    Dim objBElist As List(Of DietMarkDto)
                    objBElist = New List(Of DietMarkDto)
                    objBEmark = New DietMarkDto()
                    objBEmark.DM_SLNO = DMSlno
                    objBEmark.RC_CODE = Wardcode
                    objBEmark.BD_CODE = BdCode
                    objBEmark.DMC_SUPTIME = SuptimeCode
                    objBEmark.CS_CODE = Cscode
                    objBEmark.DMC_CONSUMETYPE = Cconsty
                    ' The billing date text must be in day/month/year form. If it is not,
                    ' TryParseExact leaves Date.MinValue in DMD_DATE, and the result is not
                    ' checked.
                    _genFun.ConvertToDate(Dbilldate, objBEmark.DMD_DATE, "dd/MM/yyyy")
                    objBEmark.DT_CODE = DietType
                    objBEmark.IP_NO = IpNo
                    objBEmark.Pt_NO = Ptno
                    objBEmark.Pt_Name = PatName
                    objBEmark.OU_CODE = Session("Outletcode")
                    ' The hoCode session value becomes the row's ho_code.
                    objBEmark.MultiHospitalCode = HttpContext.Current.Session("hoCode")
                    objBElist.Add(objBEmark)
                    ' This runs in its own transaction after the bill has committed, so False here
                    ' leaves the bill saved while the user sees a failure message.
                    Dim flgcheckd As Boolean = objslBAL.SaveDietMarkListFromBill(objBElist)
                    If flgcheckd = True Then
                        ' The screen is reset and the method exits here, so the reset at the end
                        ' does not run a second time.
                        ClrscrSave()
                        RunScript("Setwindow();", True)
                        RunScript("ShowError1('Info','Data Saved successfully');")
                        Exit Sub
                    Else
                        RunScript("ShowError1('Error','Failed to save');")
                        Exit Sub

                    End If
                Else
                    ' Falls through to the same reset at the end of the method.
                    RunScript("ShowError1('Info','Data Saved successfully');")
                End If
            Else
                RunScript("ShowError1('Error','Failed to save');")
                Exit Sub
            End If
            ClrscrSave()
            RunScript("Setwindow();", True)
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            RunScript("ShowError1('Error','Failed to save');")
        End Try
    End Sub
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        If (cmbPaymentType.SelectedValue = "I" Or cmbPaymentType.SelectedValue = "C") And (txtPtno.Value.Trim = "") Then
            RunScript("ShowError1('Warning','Patient ID cannot be blank');", True)
            txtPtno.Focus()
            RunScript("Setwindow();", True)
        ElseIf (cmbtype.SelectedValue = "S") And (hidCustomer.Value = "") Then
            RunScript("ShowError1('Warning','Please enter a valid client');", True)
            txtCustomer.Focus()
            txtCustomer.Disabled = False
            RunScript("Setwindow();", True)
        ElseIf (cmbtype.SelectedValue = "S") And (txtPtno.Value.Trim = "") Then
            RunScript("ShowError1('Warning','Staff ID cannot be blank');", True)
            txtPtno.Focus()
            RunScript("Setwindow();", True)
        ElseIf RptBillDetl.Items.Count = 0 Then
            RunScript("ShowError1('Warning','Add item into list');", True)
            RunScript("Setwindow();", True)

        Else
            ' Asks the page's script to fetch a new bill number after this response; SaveBill uses
            ' the bill number that was already posted.
            RunScript("GetBillno();", True)
            If cmbtype.SelectedValue = "S" Then
                If LoadStaffDt() Then
                    Dim ObjBis As New DietaryBillingBLL
                    ' The typed client name must match a customer row exactly; the hidden client
                    ' code alone is not enough.
                    If ObjBis.GetCustomer(txtCustomer.Value) <> "" Then
                        SaveBill()
                    Else
                        RunScript("ShowError1('Warning','Please enter a valid client');", True)
                        txtCustomer.Focus()
                        RunScript("Setwindow();", True)
                        Exit Sub
                    End If
                Else
                    RunScript("ShowError1('Info','Invalid staff ID');", True)
                End If
            ElseIf cmbtype.SelectedValue = "G" And (cmbPaymentType.SelectedValue = "I" Or cmbPaymentType.SelectedValue = "C") Then
                ' CheckPtno passes the typed text as it is, without the trimming and upper-casing
                ' that the ajax lookups apply.
                If CheckPtno() Then
                    SaveBill()
                Else
                    RunScript("ShowError1('Info','Patient not admitted');", True)
                End If
            End If
            RunScript("Setwindow();", True)
        End If
    End Sub
    ''' <summary>
    ''' True when the typed patient number has a current admission; a lookup error is logged and
    ''' counts as not admitted.
    ''' </summary>
    Function CheckPtno() As Boolean
        Dim objtran As New DietBookCancelBLL
        Dim dt As DataTable
        Try

            dt = objtran.LoadPatDetails(txtPtno.Value)
            If dt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True when a staff member exists for the typed ID, padded to five characters with leading
    ''' zeros as in loadStaffdetails, e.g. "42" is looked up as "00042".
    ''' </summary>
    Function LoadStaffDt() As Boolean


        Dim objtran As New DietaryBillingBLL
        Dim dt As New DataTable
        Dim StaffNo As String = ""
        Dim StrCondition As String = ""


        Try
            StaffNo = txtPtno.Value.PadLeft(5, "0")
            StrCondition = "em_code='" & StaffNo.Replace("'", "''") & "' "
            dt = objtran.LoadStaff(StrCondition)
            If dt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Applies the user's rights to the grid's entry inputs. The rate and discount boxes are
    ''' disabled first, then enabled for the DTRATEEDIT and DTDISEDIT rights held in module DT, menu
    ''' type S. It also sets RateEdit and DiscEdit, which SaveBill uses to replace values posted
    ''' from locked boxes.
    ''' </summary>
    Private Function LoadSpecificRights() As Boolean
        Dim BAL As MenuBLL = New MenuBLL
        Dim Menu As DataTable = New DataTable
        Dim row As DataRow

        Try
            ' Because everything is disabled first, a user with no matching right keeps all three
            ' boxes locked.
            RunScript("$('[id^=RptBillDetl][id$=_txtRate],[id^=RptBillDetl][id$=_txtDiscAmount],[id^=RptBillDetl][id$=_txtDiscPercentage]').attr('disabled', 'disabled');", True)
            Menu = BAL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "DT", "S", "")
            If Menu.Rows.Count > 0 Then
                For Each row In Menu.Select()
                    ' A null right counts as "". Each row grants at most one of the two rights,
                    ' and a user can get both from separate rows.
                    If IIf(IsDBNull(row("CMENU_UNIQUEID")), "", row("CMENU_UNIQUEID")) = "DTRATEEDIT" Then
                        RunScript("$('[id^=RptBillDetl][id$=_txtRate]').removeAttr('disabled');", True)
                        RateEdit = True
                    Else
                        If IIf(IsDBNull(row("CMENU_UNIQUEID")), "", row("CMENU_UNIQUEID")) = "DTDISEDIT" Then
                            RunScript("$('[id^=RptBillDetl][id$=_txtDiscAmount],[id^=RptBillDetl][id$=_txtDiscPercentage]').removeAttr('disabled');", True)
                            DiscEdit = True
                        End If
                    End If
                Next
            End If
            ' Returns False only after an error, and Page_Load does not use the result.
            Return True
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resets the screen after a save: empty grid, type General, payment Inpatient and a zero
    ''' total, and the page script clears the rest.
    ''' </summary>
    Private Sub ClrscrSave()
        FillRepeater()
        cmbtype.SelectedValue = "G"
        cmbPaymentType.SelectedValue = "I"
        lblTotPayable.InnerText = "0.00"
        RunScript("clrscr();", True)
    End Sub
    ''' <summary>
    ''' Empties the grid and opens a cleared bill search.
    ''' </summary>
    Protected Sub btrptclear_ServerClick(sender As Object, e As EventArgs) Handles btrptclear.ServerClick
        FillRepeater()
        lblTotPayable.InnerText = "0.00"

        RunScript("Setwindow();$('#divbillsearch').show();ClrscrBillSearch(); datepickerset();", True)
    End Sub
    ''' <summary>
    ''' Empties the grid and resets the date to today before the page script clears the loaded bill.
    ''' </summary>
    Protected Sub btnrpt_ServerClick(sender As Object, e As EventArgs) Handles btnrpt.ServerClick
        FillRepeater()
        lblTotPayable.InnerText = "0.00"
        txtdate.Value = DateTime.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        RunScript("Setwindow();clearlodbill();", True)
    End Sub
    ''' <summary>
    ''' Cancels the bill chosen in the search. hdncancelstat "false" means the bill is not yet
    ''' cancelled; the cancel then needs uncollected cash (cmc_collected 'N') and a matching bill
    ''' type, e.g. a collected bill gives "Cash Already Collected".
    ''' </summary>
    Protected Sub btncancel_ServerClick(sender As Object, e As EventArgs) Handles btncancel.ServerClick
        Try
            If hdncancelstat.Value = "false" Then
                Dim objcancel As New DietaryBillingBLL
                Dim Flg As Boolean
                Flg = objcancel.CheckBilled(hdnbillslno.Value)
                If Flg = True Then
                    ' False when the type does not match or the bill is already marked 'C'.
                    Flg = objcancel.CancelBill(hdnbillslno.Value, hdncanceltype.Value)
                    If Flg = True Then
                        RunScript("ShowError1('Info','Bill Cancelled successfully');")
                    Else
                        RunScript("ShowError1('Error','Bill Not Cancelled');")

                    End If
                Else
                    RunScript("ShowError1('Info','Cash Already Collected');")
                End If
            Else
                RunScript("ShowError1('Error','Bill Already Cancelled');")
            End If
            ' Every outcome ends by clicking btnrpt, which clears the grid and resets the date.
            RunScript("Setwindow(); $('#btnrpt').click();", True)
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " &
                                    ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Loads a saved bill's items into the grid for viewing or cancelling. The added columns follow
    ''' the diet marking path: net is rate × units, discounts show as zero because LoadBillCancel
    ''' does not read them, and rows are unsaved and not removed. Staff bills also get staff ID,
    ''' client and payment type.
    ''' </summary>
    Protected Sub btload_ServerClick(sender As Object, e As EventArgs) Handles btload.ServerClick
        Dim objbill As New DietaryBillingBLL
        Dim dt As New DataTable
        Dim clsvarDisc As DataColumn
        Dim clsvarNetAmt As DataColumn
        Dim clsvarRemoved As DataColumn
        Dim clsvarSaved As DataColumn
        ' hdnbillslno holds the bill serial, which LoadBillCancel casts to integer, so non-numeric
        ' text makes the query fail.
        dt = objbill.LoadBillCancel(hdnbillslno.Value)

        clsvarNetAmt = New DataColumn
        With clsvarNetAmt
            .DataType = Type.GetType("System.Decimal")
            .ColumnName = "NetAmt"
            .Expression = "Rate * Units"
        End With
        dt.Columns.Add(clsvarNetAmt)


        clsvarDisc = New DataColumn
        With clsvarDisc
            .DataType = Type.GetType("System.Decimal")
            .ColumnName = "Disc%"
            .DefaultValue = "0.00"
        End With
        dt.Columns.Add(clsvarDisc)


        clsvarDisc = New DataColumn
        With clsvarDisc
            .DataType = Type.GetType("System.Decimal")
            .ColumnName = "DiscAmt"
            .DefaultValue = "0.00"
        End With
        dt.Columns.Add(clsvarDisc)


        clsvarRemoved = New DataColumn
        With clsvarRemoved
            .ColumnName = "Removed"
            .DefaultValue = "0"
        End With
        dt.Columns.Add(clsvarRemoved)

        clsvarSaved = New DataColumn
        With clsvarSaved
            .ColumnName = "Saved"
            .DefaultValue = "0"
        End With
        dt.Columns.Add(clsvarSaved)


        dt.Columns.Add("Edited")

        RptBillDetl.DataSource = dt
        RptBillDetl.DataBind()
        If cmbtype.SelectedValue = "S" Then
            Dim PtDt As New DataTable
            ' The serial is quoted into a condition on canbillmast, with single quotes doubled.
            PtDt = objbill.LoadStaffbill("canbillmast.CMC_SLNO ='" & hdnbillslno.Value.Replace("'", "''") & "'")
            If PtDt.Rows.Count > 0 Then

                txtPtno.Value = PtDt.Rows(0).Item("em_code")
                txtCustomer.Value = PtDt.Rows(0).Item("CUC_NAME")
                cmbPaymentType.SelectedValue = PtDt.Rows(0).Item("CMC_CACR")
            End If
        End If
        ' Totals are recomputed for the loaded rows.
        GetAmount()
        ' The page script then sets the payment dropdown from hdnpaymentype.
        RunScript("Setwindow();setbutton();$('#cmbPaymentType').val($('#hdnpaymentype').val());", True)
    End Sub
End Class
