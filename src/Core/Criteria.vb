Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Conditions of a retrieve: column name and the value it must equal.</summary>
    Public Class Criteria
        Inherits Dictionary(Of String, Object)
    End Class
End Namespace
