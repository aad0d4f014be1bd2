Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Records which diet markings a saved canteen bill covers, so that a later GetBilled check on
    ''' the same marking, diet type and supply time answers "Y".
    ''' </summary>
    Public Class DietMarkBLL
        ''' <summary>Records the diet markings as billed (dietmarkbill), all or none.</summary>
        Public Function SaveDietMarkListFromBill(ByVal marks As List(Of DietMarkDto)) As Boolean
            ' Any failure while connecting, inserting or committing is written to the error log
            ' and reaches the caller only as False.
            Try
                ' The connection and transaction are disposed together, so if an insert throws
                ' before Commit the transaction ends uncommitted and no row of the list is kept.
                Using con As NpgsqlConnection = DBHelper.Connect(), tran As NpgsqlTransaction = con.BeginTransaction()
                    For Each m As DietMarkDto In marks
                        ' The thirteen values bind to @p0 through @p12 in column order, so a new
                        ' column needs a placeholder and a value at the same position.
                        DBHelper.Execute(con, tran, "INSERT INTO dietmarkbill (dm_slno, rc_code, bd_code, dmc_suptime, cs_code, dmc_consumetype, dmd_date, " &
                                         "dt_code, ip_no, pt_no, pt_name, ou_code, ho_code) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)",
                                         m.DM_SLNO, m.RC_CODE, m.BD_CODE, m.DMC_SUPTIME, m.CS_CODE, m.DMC_CONSUMETYPE, m.DMD_DATE,
                                         m.DT_CODE, m.IP_NO, m.Pt_NO, m.Pt_Name, m.OU_CODE, m.MultiHospitalCode)
                    Next
                    ' Reached only after every insert succeeded; an empty list commits nothing and
                    ' still returns True.
                    tran.Commit()
                End Using
                Return True
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("SaveDietMarkListFromBill: " & ex.Message, ex)
                Return False
            End Try
        End Function
    End Class
End Namespace
