Namespace pelnodexModels.Cs2002

    ''' <summary>A proupdateclient row (puc_date → Date).</summary>
    Public Class ProUpdateClient
        Public Property [Date] As Date
    End Class

    ''' <summary>A doctor row (doctor_saup → Saup).</summary>
    Public Class Doctor
        Public Property Saup As String
    End Class

    ''' <summary>An ak row (ak_auto → Auto, ak_jrauto → JrAuto, …).</summary>
    Public Class Ak
        Public Property Auto As Double
        Public Property JrAuto As Double
        Public Property JyAuto As Double
        Public Property Saup As String
        Public Property Weibgu As String
        Public Property Chart As String
        Public Property Yuhyung As String
        Public Property Jinchal As String
        Public Property Ymd As String
        Public Property Dup As String
        Public Property LinkNumber As String
    End Class

    ''' <summary>An iView_Report row (columns named as the properties).</summary>
    Public Class Iview_Report
        Public Property AccessionNumber As String
        Public Property Reading As String
        Public Property Conclusion As String
        Public Property DoctorName As String
        Public Property UpdateDate As String
    End Class

End Namespace
