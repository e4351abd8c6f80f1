Namespace Cylaza.Sysatro.CAS.Core
    Public Class PatientBLL

        ''' <summary>The typed patient number in its stored form: digits left-padded with zeros to 10.</summary>
        Public Function PatientNumberConvert(ByVal ptno As String) As String
            If ptno.Length < 10 AndAlso ptno.All(AddressOf Char.IsDigit) Then
                Return ptno.PadLeft(10, "0"c)
            End If
            Return ptno
        End Function

    End Class
End Namespace
