Namespace Cylaza.Sysatro.CAS.Core
    Public Class DiataryBLL
        ''' <summary>The outlet's canteen parameters (CNN_EDITRATE: 'Y' lets the rate be edited).</summary>
        Public Function LoadParamCanteen(ByVal outletCode As String) As DataTable
            Return DBHelper.GetTable("SELECT cnn_editrate FROM canparam WHERE ou_code = @p0", outletCode)
        End Function
    End Class
End Namespace
