Namespace Cylaza.Sysatro.CAS.Domain
    Public Class HospitalDto
        ''' <summary>
        ''' Filled from hospital.mh_decimal through Convert.ToInt32 in HospitalBLL.Retrieve.
        ''' </summary>
        Public Property HospitalDecimal As Integer
    End Class
End Namespace
