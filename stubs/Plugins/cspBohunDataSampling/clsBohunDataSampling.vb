' Stands in for the maker's cspBohunDataSampling.dll (veterans' data sampling): logs the call and returns True.
Public Class clsBohunDataSampling
    Public Function bohunDataSampling(x As Object) As Boolean
        LogCall("clsBohunDataSampling.bohunDataSampling", x)
        Return True
    End Function
End Class
