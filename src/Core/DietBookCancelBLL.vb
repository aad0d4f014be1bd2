Namespace Cylaza.Sysatro.CAS.Core
    Public Class DietBookCancelBLL
        ''' <summary>Name and IP number of a patient who is admitted now; no row when not admitted.</summary>
        Public Function LoadPatDetails(ByVal ptNo As String) As DataTable
            Return DBHelper.GetTable("SELECT p.ptc_ptname, a.ip_no FROM patient p JOIN admission a ON a.pt_no = p.pt_no " &
                                     "WHERE p.pt_no = @p0 AND a.ipd_disdate IS NULL", ptNo)
        End Function
    End Class
End Namespace
