Namespace pelnodexModCommon

    ''' <summary>
    ''' Workstation and clinic-wide settings (modCommon.WSREC). setupRead fills it: the SetupNNN fields from the setup
    ''' table (su_kwamok '00', su_no NNN), the others from SuClient.ini ([0002] and [WSREC]).
    ''' </summary>
    Public Class WSRECType
        Public DBDir As String = ""
        Public DBEtc As String = ""
        Public JinryoDir As String = "jinryo"
        Public MisDir As String = "han"

        ' SuClient.ini [WSREC]
        Public Local As String = ""
        Public HanbangYn As Boolean
        Public Jaboyn As Boolean
        Public ttsYn As Boolean
        Public NursePrt As String = ""
        Public VitalPrt As String = ""
        Public PacsComplete As Boolean
        Public MedihomeUsePC As String = ""
        Public MedihomePCgubun As String = ""

        ' setup table, su_kwamok '00', su_no = the number with three digits
        Public Setup19 As String = ""
        Public Setup59 As String = ""
        Public Setup64 As String = ""
        Public Setup122 As String = ""
        Public Setup137 As String = ""
        Public Setup141 As String = ""
        Public Setup146 As String = ""
        Public Setup147 As String = ""
        Public Setup178 As String = ""
        Public Setup179 As String = ""
        Public Setup180 As String = ""
        Public Setup181 As String = ""
        Public Setup216 As String = ""
        Public Setup217 As String = ""
        Public Setup219 As String = ""
        Public Setup220 As String = ""
        Public Setup221 As String = ""
        Public Setup222 As String = ""
        Public Setup237 As String = ""
    End Class

    ''' <summary>
    ''' Settings of one business site (modCommon.WKSREC(1..4)), from the setup table rows with su_kwamok '01'..'04':
    ''' kSetupN = su_no Format(N, "000"); the named fields = su_no equal to the field name.
    ''' </summary>
    Public Class WKSRECType
        Public Yoyangno As String = ""
        Public SangHo As String = ""
        Public SaupNo As String = ""
        Public Daepyo As String = ""
        Public SYoyangNo As String = ""
        Public TelNo As String = ""
        Public FaxNo As String = ""
        Public EmailAddr As String = ""
        Public PostNo As String = ""
        Public Address As String = ""
        Public JaboJongbyul As String = ""
        Public Boho As String = ""
        Public EdiAcceptID As String = ""
        Public ChungName As String = ""
        Public ChungJuminNo As String = ""
        Public kSetup3 As String = ""
        Public kSetup4 As String = ""
        Public kSetup5 As String = ""
        Public kSetup9 As String = ""
        Public kSetup10 As String = ""
        Public kSetup11 As String = ""
        Public kSetup12 As String = ""
        Public kSetup13 As String = ""
        Public kSetup14 As String = ""
        Public kSetup18 As String = ""
        Public kSetup19 As String = ""
        Public kSetup20 As String = ""
        Public kSetup21 As String = ""
        Public kSetup22 As String = ""
        Public kSetup26 As String = ""
    End Class

End Namespace
