Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A canteen bill's header (canbillmast).</summary>
    Public Class DietaryBillingDto
        Public Property CMC_CACR As String
        Public Property CU_CODE As String
        Public Property PT_NO As String
        ''' <summary>
        ''' Filled on staff bills; the tests find a saved staff bill by em_code 00102 together with
        ''' its client code C02 in cu_code.
        ''' </summary>
        Public Property EM_CODE As String
        Public Property CMC_NAME As String
        Public Property ST_CODE As String
        Public Property IP_NO As String
        Public Property CM_NO As String
        ''' <summary>
        ''' Gross, discount and net are kept as decimals; in the tests a bill of TEA 2 x 8.00 and
        ''' COFFEE 1 x 10.00 shows a net of 26.00.
        ''' </summary>
        Public Property CMN_GROSS As Decimal
        Public Property CMN_DISCOUNT As Decimal
        Public Property CMN_NETAMT As Decimal
        ''' <summary>
        ''' G for a patient bill and S for a staff bill, as the cmbtype values in the tests use it.
        ''' </summary>
        Public Property CMC_TYPE As String
        Public Property SC_CODE As String
        Public Property OU_CODE As String
    End Class

    ''' <summary>One item of a canteen bill (canbilldetl).</summary>
    Public Class DietaryBillingDetlDto
        Public Property FI_CODE As String
        Public Property CDN_QTY As Decimal
        Public Property CDN_RATE As Decimal
        Public Property CDN_DISPER As Decimal
        Public Property CDN_DISAMT As Decimal
    End Class

    ''' <summary>A diet marking that a bill has paid for (dietmarkbill).</summary>
    Public Class DietMarkDto
        ''' <summary>
        ''' The marking's serial, kept as text; a serial already found in dietmarkbill makes a
        ''' second save of that marking answer Diet Already Billed.
        ''' </summary>
        Public Property DM_SLNO As String
        Public Property RC_CODE As String
        Public Property BD_CODE As String
        Public Property DMC_SUPTIME As String
        Public Property CS_CODE As String
        Public Property DMC_CONSUMETYPE As String
        Public Property DMD_DATE As Date
        Public Property DT_CODE As String
        Public Property IP_NO As String
        Public Property Pt_NO As String
        Public Property Pt_Name As String
        Public Property OU_CODE As String
        Public Property MultiHospitalCode As String
    End Class
End Namespace
