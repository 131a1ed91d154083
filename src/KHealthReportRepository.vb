Imports pelnodexModCommon

''' <summary>
''' A reading report for the K-Health sender (pelnodexKHealth.exe), which sends the rows of khealthreport.
''' </summary>
Public Class KHealthReportModel
    Public Property OrganizationId As String
    Public Property PatientId As String
    Public Property AccessionNumber As String
    Public Property ReportDoctor As String
    Public Property ReportDate As String
    Public Property ReportTime As String
    Public Property ReportStatus As String
    Public Property Conclusion As String
End Class

Public Class KHealthReportRepository

    Public Shared Sub Save(model As KHealthReportModel)
        Dim sql = "
REPLACE INTO khealthreport (kh_organizationid, kh_patientid, kh_accessionnumber, kh_reportdoctor, kh_reportdate, kh_reporttime, kh_reportstatus, kh_conclusion)
VALUES (@OrganizationId, @PatientId, @AccessionNumber, @ReportDoctor, @ReportDate, @ReportTime, @ReportStatus, @Conclusion)"
        ' PacsSave hands the conclusion escaped for a quoted SQL literal (SqlStr); the parameter takes the text itself.
        model.Conclusion = Text.RegularExpressions.Regex.Replace(model.Conclusion, "\\(.)", "$1", Text.RegularExpressions.RegexOptions.Singleline)
        modCommon.DpExecute(myCon, sql, model, WSREC.DBDir)
    End Sub
End Class
