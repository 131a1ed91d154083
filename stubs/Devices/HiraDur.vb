' Stands in for the HIRA DUR COM objects (ProgIds HiraDur.Client, HiraDur.Prescription, HiraDur.ResultSet) that galvaVo
' creates with CreateObject and hands to cspHiraDUREngine.dll: plain classes that log their creation.
Imports System.Runtime.InteropServices

Namespace HiraDur
    <ProgId("HiraDur.Client")>
    Public Class Client
        Public Sub New()
            LogCall("HiraDur.Client.New")
        End Sub
    End Class

    <ProgId("HiraDur.Prescription")>
    Public Class Prescription
        Public Sub New()
            LogCall("HiraDur.Prescription.New")
        End Sub
    End Class

    <ProgId("HiraDur.ResultSet")>
    Public Class ResultSet
        Public Sub New()
            LogCall("HiraDur.ResultSet.New")
        End Sub
    End Class
End Namespace
