Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Conditions of a retrieve; the page passes them empty.</summary>
    Public Class Criteria
        Inherits Dictionary(Of String, Object)
    End Class
End Namespace
