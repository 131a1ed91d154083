' Stands in for the maker's pelnodexSetupRead.dll: reads the per-site settings again (modCommon.setupRead) and returns WKSREC.
Imports MySql.Data.MySqlClient
Imports pelnodexModCommon

Public Class clsSetupread
    Public Function saupsetupRead(con As MySqlConnection, basePath As String, flag As Boolean, text As String) As WKSRECType()
        LogCall("clsSetupread.saupsetupRead", con, basePath, flag, text)
        modCommon.setupRead()
        Return modCommon.WKSREC
    End Function
End Class
