Imports System.Globalization
Imports System.IO.MemoryMappedFiles
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text

Namespace ConvenientLib.Networks

    Public Class NetworkUtils
        ''' <summary>The first IPv4 address of this machine that is not loopback, or Nothing.</summary>
        Public Shared Function GetLocalIpAddress() As IPAddress
            Return Dns.GetHostAddresses(Dns.GetHostName()).FirstOrDefault(
                Function(a) a.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(a))
        End Function
    End Class

End Namespace

Namespace ConvenientLib.Common.MemoryMapped

    Public Class MemoryMappedEx
        ''' <summary>
        ''' The UTF-8 text (up to the first NUL) held in the named shared memory; "" when there is none
        ''' or it cannot be opened (named shared memory may be unsupported, e.g. under Mono).
        ''' </summary>
        Public Shared Function ReadText(mapName As String) As String
            Try
                Using mmf = MemoryMappedFile.OpenExisting(mapName, MemoryMappedFileRights.Read),
                      view = mmf.CreateViewStream(0, 0, MemoryMappedFileAccess.Read)
                    Dim bytes As New List(Of Byte)
                    Dim b = view.ReadByte()
                    While b > 0
                        bytes.Add(CByte(b))
                        b = view.ReadByte()
                    End While
                    Return Encoding.UTF8.GetString(bytes.ToArray())
                End Using
            Catch
                Return ""
            End Try
        End Function
    End Class

End Namespace

Namespace ConvenientLib.Common.Extensions

    Public Class DataReaderExtensions
        ''' <summary>The column's value as T (default of T for DBNull).</summary>
        Public Shared Function [Get](Of T)(reader As IDataReader, column As String) As T
            Return CType(Sqls.DataReaderEx.ConvertTo(reader(column), GetType(T)), T)
        End Function
    End Class

End Namespace

Namespace ConvenientLib.Common.Sqls

    Public Class DataReaderEx
        ''' <summary>
        ''' Sets each writable property of target whose name (case ignored) is a column's name, or the
        ''' name after its table prefix (ad_auto → auto). Columns without a property are skipped.
        ''' </summary>
        Public Shared Sub SetProperties(target As Object, reader As IDataReader)
            Dim flags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
            For i = 0 To reader.FieldCount - 1
                Dim name = reader.GetName(i)
                Dim prop = target.GetType().GetProperty(name, flags)
                If prop Is Nothing AndAlso name.Contains("_") Then
                    prop = target.GetType().GetProperty(name.Substring(name.IndexOf("_"c) + 1), flags)
                End If
                If prop Is Nothing OrElse Not prop.CanWrite OrElse reader.IsDBNull(i) Then Continue For
                Try
                    prop.SetValue(target, ConvertTo(reader.GetValue(i), prop.PropertyType))
                Catch
                    ' A value that does not convert (e.g. "" into a number) leaves the default.
                End Try
            Next
        End Sub

        Friend Shared Function ConvertTo(value As Object, type As Type) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Dim target = If(Nullable.GetUnderlyingType(type), type)
            If target.IsInstanceOfType(value) Then Return value
            Return Convert.ChangeType(value, target, CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace

Namespace ConvenientLib.Common.Utils

    Public Class LogUtils
        ''' <summary>Appends a time-stamped line to the program folder's log file (modCommon.ErrLog2).</summary>
        Public Shared Sub Save(text As String)
            pelnodexModCommon.modCommon.ErrLog2(text, False)
        End Sub
    End Class

End Namespace
