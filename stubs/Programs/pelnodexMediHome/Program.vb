' Stands in for the maker's Medihome gateway pelnodexMediHome.exe (insurance-claim receiver): runs under its own process
' name (OwnName.vb), logs its arguments to the stand-ins' log and keeps running until it is ended, as the gateway does.
Module Program
    Sub Main(args As String())
        If Not RunsAs("pelnodexMediHome") Then Return
        LogCall("Main", args)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
