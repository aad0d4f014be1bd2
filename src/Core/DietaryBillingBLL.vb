Imports System.Web
Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>The canteen bills (canbillmast, canbilldetl) and the masters that the billing screen reads.</summary>
    Public Class DietaryBillingBLL
        ''' <summary>Staff with their category and client; condition is the page's SQL, empty for all.</summary>
        Public Function LoadStaff(ByVal condition As String) As DataTable
            Return DBHelper.GetTable("SELECT * FROM (SELECT s.em_code, s.stc_name, s.stc_alias, s.st_code, s.sc_code, c.scc_desc, s.cu_code, u.cuc_name " &
                                     "FROM staff s JOIN staffcategory c ON c.sc_code = s.sc_code LEFT JOIN customer u ON u.cu_code = s.cu_code) st" &
                                     DBHelper.Where(condition) & " ORDER BY em_code")
        End Function

        ''' <summary>The next bill number.</summary>
        Public Function GetBillno() As String
            Return DBHelper.GetTable("SELECT COALESCE(MAX(CAST(cm_no AS integer)), 0) + 1 FROM canbillmast").Rows(0)(0).ToString
        End Function

        ''' <summary>Bills with the name of the user who billed; condition is the page's SQL, orderBy an ORDER BY list (empty: newest first).</summary>
        Public Function LoadBill(ByVal condition As String, ByVal orderBy As String) As DataTable
            Return DBHelper.GetTable("SELECT * FROM (SELECT b.cmc_slno, to_char(b.cmd_date, 'DD/MM/YYYY') AS cmddate, b.cmd_date, b.cm_no, b.cmc_type, b.cmc_cacr, " &
                                     "b.pt_no, b.cmc_name, b.cmn_netamt, u.usc_name, b.cmc_cancel FROM canbillmast b LEFT JOIN users u ON u.us_code = b.us_code) bl" &
                                     DBHelper.Where(condition) & " ORDER BY " & IIf(String.IsNullOrWhiteSpace(orderBy), "cmc_slno DESC", orderBy))
        End Function

        ''' <summary>An item's rate: for staff (type S) the rate of their category, else the inpatient rate when an IP number is given, else the cash rate.</summary>
        Public Function GetItemRate(ByVal fiCode As String, ByVal type As String, ByVal scCode As String, ByVal ipNo As String) As DataTable
            If type = "S" Then
                Return DBHelper.GetTable("SELECT fin_rate AS itemrate FROM staffrate WHERE fi_code = @p0 AND sc_code = @p1", fiCode, scCode)
            End If
            Return DBHelper.GetTable("SELECT CASE WHEN @p1 <> '' THEN COALESCE(fin_iprate, fin_rate) ELSE fin_rate END AS itemrate " &
                                     "FROM fooditem WHERE fi_code = @p0", fiCode, If(ipNo, ""))
        End Function

        ''' <summary>The food items whose name holds the text.</summary>
        Public Function LoadItems(ByVal itemName As String) As DataTable
            Return DBHelper.GetTable("SELECT fi_code, fic_name FROM fooditem WHERE strpos(upper(fic_name), upper(@p0)) > 0 ORDER BY fic_name", If(itemName, ""))
        End Function

        ''' <summary>The items of a diet marking for one course and consumption type, at the inpatient rate; condition is added SQL, empty for none.</summary>
        Public Function GetItemListMarking(ByVal dmSlno As String, ByVal csCode As String, ByVal consumeType As String, ByVal condition As String) As DataTable
            Return DBHelper.GetTable("SELECT row_number() OVER (ORDER BY d.fi_code) AS slno, f.fic_name AS item, d.fi_code AS itemcode, d.dmn_qty AS units, " &
                                     "COALESCE(f.fin_iprate, f.fin_rate) AS rate, row_number() OVER (ORDER BY d.fi_code) AS itemslno " &
                                     "FROM dietmark m JOIN dietmarkdetl d ON d.dm_slno = m.dm_slno JOIN fooditem f ON f.fi_code = d.fi_code " &
                                     "WHERE m.dm_slno = @p0 AND m.cs_code = @p1 AND m.dmc_consumetype = @p2" &
                                     DBHelper.Where(condition, "AND") & " ORDER BY d.fi_code", dmSlno, csCode, consumeType)
        End Function

        ''' <summary>The items of a saved bill.</summary>
        Public Function LoadBillCancel(ByVal cmcSlno As String) As DataTable
            Return DBHelper.GetTable("SELECT d.cdn_slno AS slno, f.fic_name AS item, d.fi_code AS itemcode, d.cdn_qty AS units, d.cdn_rate AS rate, d.cdn_slno AS itemslno " &
                                     "FROM canbilldetl d JOIN fooditem f ON f.fi_code = d.fi_code WHERE d.cmc_slno = CAST(@p0 AS integer) ORDER BY d.cdn_slno", cmcSlno)
        End Function

        ''' <summary>Saves a bill and its items in one transaction, billed by the signed-in user today.</summary>
        Public Function SaveDietryBill(ByVal bill As DietaryBillingDto, ByVal items As List(Of DietaryBillingDetlDto)) As Boolean
            Try
                Using con As NpgsqlConnection = DBHelper.Connect(), tran As NpgsqlTransaction = con.BeginTransaction()
                    Dim slno As Integer = DBHelper.Command(con, tran, "INSERT INTO canbillmast (cm_no, cmd_date, cmc_type, cmc_cacr, pt_no, em_code, cmc_name, st_code, ip_no, " &
                                                           "cu_code, sc_code, ou_code, cmn_gross, cmn_discount, cmn_netamt, us_code) VALUES (@p0, now(), @p1, @p2, @p3, @p4, @p5, @p6, @p7, " &
                                                           "@p8, @p9, @p10, @p11, @p12, @p13, @p14) RETURNING cmc_slno",
                                                           bill.CM_NO, bill.CMC_TYPE, bill.CMC_CACR, bill.PT_NO, bill.EM_CODE, bill.CMC_NAME, bill.ST_CODE, bill.IP_NO, bill.CU_CODE,
                                                           bill.SC_CODE, bill.OU_CODE, bill.CMN_GROSS, bill.CMN_DISCOUNT, bill.CMN_NETAMT, HttpContext.Current.Session("UserCode")).ExecuteScalar()
                    For i As Integer = 0 To items.Count - 1
                        DBHelper.Execute(con, tran, "INSERT INTO canbilldetl (cmc_slno, cdn_slno, fi_code, cdn_qty, cdn_rate, cdn_disper, cdn_disamt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                                         slno, i + 1, items(i).FI_CODE, items(i).CDN_QTY, items(i).CDN_RATE, items(i).CDN_DISPER, items(i).CDN_DISAMT)
                    Next
                    tran.Commit()
                End Using
                Return True
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("SaveDietryBill: " & ex.Message, ex)
                Return False
            End Try
        End Function

        ''' <summary>A client's code by its name, "" when unknown.</summary>
        Public Function GetCustomer(ByVal clientName As String) As String
            Dim dt As DataTable = DBHelper.GetTable("SELECT cu_code FROM customer WHERE cuc_name = @p0", clientName)
            Return If(dt.Rows.Count > 0, dt.Rows(0)(0).ToString, "")
        End Function

        ''' <summary>True while the bill may be cancelled: its cash is not collected.</summary>
        Public Function CheckBilled(ByVal cmcSlno As String) As Boolean
            Return DBHelper.GetTable("SELECT 1 FROM canbillmast WHERE cmc_slno = CAST(@p0 AS integer) AND cmc_collected = 'N'", cmcSlno).Rows.Count > 0
        End Function

        ''' <summary>Cancels a bill of the given type (G or S); True when cancelled.</summary>
        Public Function CancelBill(ByVal cmcSlno As String, ByVal cancelType As String) As Boolean
            Using con As NpgsqlConnection = DBHelper.Connect()
                Return DBHelper.Execute(con, Nothing, "UPDATE canbillmast SET cmc_cancel = 'C' WHERE cmc_slno = CAST(@p0 AS integer) AND cmc_type = @p1 AND cmc_cancel <> 'C'",
                                        cmcSlno, cancelType) > 0
            End Using
        End Function

        ''' <summary>Staff ID, client and payment type of bills; condition is the page's SQL on canbillmast.</summary>
        Public Function LoadStaffbill(ByVal condition As String) As DataTable
            Return DBHelper.GetTable("SELECT canbillmast.em_code, c.cuc_name, canbillmast.cmc_cacr FROM canbillmast LEFT JOIN customer c ON c.cu_code = canbillmast.cu_code" &
                                     DBHelper.Where(condition))
        End Function

        ''' <summary>"Y" when the diet marking of that diet and supply time is billed, else "N".</summary>
        Public Function GetBilled(ByVal dmSlno As String, ByVal dietType As String, ByVal supTime As String) As String
            Return IIf(DBHelper.GetTable("SELECT 1 FROM dietmarkbill WHERE dm_slno = @p0 AND dt_code = @p1 AND dmc_suptime = @p2", dmSlno, dietType, supTime).Rows.Count > 0, "Y", "N")
        End Function
    End Class
End Namespace
