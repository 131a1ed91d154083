Imports pelnodexModCommon
Imports MySql.Data.MySqlClient

Namespace Models
Public Class ComputerRepository

    ''' <summary>
    ''' True when this computer is registered with messages excluded (computer_excludingmessages = '1').
    ''' </summary>
    Public Shared Function NotMessagesComputer() As Boolean
        Using cmd As New MySqlCommand("SELECT COUNT(*) FROM computer WHERE computer_name = @name AND computer_excludingmessages = '1'", myCon)
            cmd.Parameters.AddWithValue("@name", COMNAME & "")
            Return CInt(cmd.ExecuteScalar()) > 0
        End Using
    End Function
End Class
End Namespace
