Imports MySql.Data.MySqlClient
Imports pelnodexModCommon

''' <summary>
''' The versions the vendor's server lists (cpm.versionlist) against this computer's installed version, the highest
''' puc_version of its proupdateclient rows. vl_test is '' for a release, else the computers that get it as a test update.
''' </summary>
Public Class VersionListRepository

    Public Shared ReadOnly Property IsUpdateExists As Boolean
        Get
            Return NewerVersionCount(" AND vl_test = ''") > 0
        End Get
    End Property

    Public Shared ReadOnly Property CPMTestUpChk As Boolean
        Get
            Return NewerVersionCount(" AND FIND_IN_SET(@computer, vl_test) > 0") > 0
        End Get
    End Property

    Private Shared Function NewerVersionCount(filter As String) As Integer
        Dim version As String = ""
        Using cmd As New MySqlCommand("SELECT IFNULL(MAX(puc_version), '') FROM proupdateclient WHERE puc_computername = @computer AND puc_version < 'V29000000'", myCon)
            cmd.Parameters.AddWithValue("@computer", My.Computer.Name)
            version = cmd.ExecuteScalar() & ""
        End Using

        Dim sCon As MySqlConnection = Nothing
        If ServerConnectMariaDB(sCon) <> "Y" Then Return 0
        Using sCon
            Using cmd As New MySqlCommand("SELECT COUNT(*) FROM versionlist WHERE vl_version > @version" & filter, sCon)
                cmd.Parameters.AddWithValue("@version", version)
                cmd.Parameters.AddWithValue("@computer", My.Computer.Name)
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function
End Class
