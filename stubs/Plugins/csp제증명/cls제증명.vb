' Stands in for the maker's csp제증명.dll (certificate distribution): logs the call.
Public Class cls제증명
    Public Sub CertificationDistribution()
        LogCall("cls제증명.CertificationDistribution")
    End Sub
End Class
