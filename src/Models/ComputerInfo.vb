' Holds a computer name and the value of the max_version column, both read from the current row of
' a data reader.
Imports System.Data

Imports pelnodexModCommon.Models

Namespace Models
Public Class ComputerInfo
    Public Property ComName As String
    Public Property Version As String

    Public Sub New(dr As IDataReader)
        ComName = ConvenientLib.Common.Extensions.DataReaderExtensions.Get(Of String)(dr, "puc_computername")
        Version = ConvenientLib.Common.Extensions.DataReaderExtensions.Get(Of String)(dr, "max_version")
    End Sub
End Class
End Namespace
