Imports MySql.Data.MySqlClient

Namespace pelnodexModCommon

    ''' <summary>
    ''' Settings read from the local baselist table. Each group is bl_gubun = the group's name, each
    ''' member is bl_code = the member's name, the value is bl_myung (Booleans: "1" or "Y").
    ''' </summary>
    Public Module modBaseList

        ''' <summary>
        ''' It starts with the defaults, including four empty PDS entries, and BaseListDataRead
        ''' swaps in a new object rather than editing it. A reference taken earlier keeps the old
        ''' values.
        ''' </summary>
        Public BaseListR As New BaseListSettings

        ''' <summary>Loads BaseListR and BaseListData from the baselist table on myCon.</summary>
        Public Sub BaseListDataRead()
            ' Each key is the trimmed bl_gubun and bl_code joined by a tab, with case ignored.
            ' When two rows share a key after trimming, the later row in ORDER BY order wins.
            Dim rows As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
            Dim pds As New List(Of DataRow)

            Using dt = modCommon.My_SELECT(modCommon.myCon, "SELECT bl_gubun, bl_code, bl_myung, bl_etc1, bl_etc2, bl_etc3 FROM baselist ORDER BY bl_gubun, bl_code", modCommon.WSREC.DBDir)
                For Each row As DataRow In dt.Rows
                    rows(Trim(row("bl_gubun") & "") & vbTab & Trim(row("bl_code") & "")) = row
                    ' PDS rows are also collected in ORDER BY bl_code order, with the group name
                    ' matched case-insensitively. They fill the drug-history list further down.
                    If Trim(row("bl_gubun") & "").ToUpper() = "PDS" Then pds.Add(row)
                Next
            End Using

            ' V returns the trimmed bl_myung, or "" when the row is missing, so an absent setting
            ' and an empty one look the same.
            Dim V = Function(g As String, c As String) As String
                        Dim row As DataRow = Nothing
                        If rows.TryGetValue(g & vbTab & c, row) Then Return Trim(row("bl_myung") & "")
                        Return ""
                    End Function
            Dim B = Function(g As String, c As String) As Boolean
                        Return IsTrue(V(g, c))
                    End Function

            ' Filling a new object and assigning it only at the end means BaseListR is never seen
            ' half-loaded.
            Dim r As New BaseListSettings
            r.실손보험청구.CIcorpName = V("실손보험청구", "CIcorpName")
            r.실손보험청구.ClwaitTime = V("실손보험청구", "ClwaitTime")
            r.실손보험청구.CIport = V("실손보험청구", "CIport")
            r.실손보험청구.CIip = V("실손보험청구", "CIip")
            r.실손보험청구.CIsms = V("실손보험청구", "CIsms")
            r.실손보험청구.CIGWdrive = V("실손보험청구", "CIGWdrive")
            r.마약류투약내역사용여부.NoUse = B("마약류투약내역사용여부", "NoUse")
            r.메세지.경과기록알림미사용 = B("메세지", "경과기록알림미사용")

            ' The four placeholder entries from the constructor are cleared first, so the list
            ' holds the PDS rows in order, followed by padding.
            r.마약류투약내역조회.Clear()
            For Each row In pds
                r.마약류투약내역조회.Add(New BaseListSettings.cls마약류투약내역조회 With {
                    .사업자 = Trim(row("bl_code") & ""),
                    .컴퓨터명 = Trim(row("bl_myung") & ""),
                    .인증키 = Trim(row("bl_etc1") & ""),
                    .IP주소 = Trim(row("bl_etc2") & ""),
                    .Test = Trim(row("bl_etc3") & "")})
            Next
            ' The list is padded to at least four entries but never cut. For example, 2 PDS rows
            ' give 2 filled entries plus 2 empty ones, and 6 rows give 6 entries.
            While r.마약류투약내역조회.Count < 4
                r.마약류투약내역조회.Add(New BaseListSettings.cls마약류투약내역조회)
            End While
            BaseListR = r

            BaseListData.InnoDB사용.InnoDB사용여부 = B("InnoDB사용", "InnoDB사용여부")
            ' The field is set, not InnoDB변환완료, so loading does not write the value straight back
            ' through SaveValue.
            BaseListData.InnoDB사용.Loaded변환완료 = B("InnoDB사용", "InnoDB변환완료")
            BaseListData.KHealth.사용여부 = B("KHealth", "사용여부")
            BaseListData.SocketDaemon.Computer = V("SocketDaemon", "Computer")
            BaseListData.타사데이터변환.타사DUR종료 = B("타사데이터변환", "타사DUR종료")
        End Sub

        ''' <summary>
        ''' Only "1" or "Y"/"y" count as true; "true", "0" and "" are false. Values from V are
        ''' already trimmed.
        ''' </summary>
        Friend Function IsTrue(value As String) As Boolean
            Return value = "1" OrElse String.Equals(value, "Y", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>bl_myung of the row (gubun, code) on myCon, or Nothing when there is no such row.</summary>
        Friend Function ReadValue(gubun As String, code As String) As String
            Dim con = modCommon.myCon
            Const sql = "SELECT bl_myung FROM baselist WHERE bl_gubun = @gubun AND bl_code = @code LIMIT 1"
            Return modCommon.OnDb(con, modCommon.WSREC.DBDir & "", sql, Nothing, CStr(Nothing),
                                  Function()
                                      Using cmd As New MySqlCommand(sql, con)
                                          cmd.Parameters.AddWithValue("@gubun", gubun)
                                          cmd.Parameters.AddWithValue("@code", code)
                                          Dim v = cmd.ExecuteScalar()
                                          ' Scalar returns Nothing when there is no row, which
                                          ' gives Nothing here; a DBNull bl_myung becomes "", so a
                                          ' row with an empty value still counts as existing.
                                          Return If(v Is Nothing, Nothing, v & "")
                                      End Using
                                  End Function)
        End Function

        ''' <summary>Stores one row back (on a connection of its own, as callers may run on another thread).</summary>
        Friend Sub SaveValue(gubun As String, code As String, value As String)
            Using db As New CsMaria(modCommon.WSREC.DBDir)
                ' REPLACE deletes any row that clashes on a unique key and inserts a new one, so
                ' bl_etc1..3 of that row are not carried over.
                Using cmd As New MySqlCommand("REPLACE INTO baselist (bl_gubun, bl_code, bl_myung) VALUES (@gubun, @code, @myung)", db.Conn)
                    cmd.Parameters.AddWithValue("@gubun", gubun)
                    cmd.Parameters.AddWithValue("@code", code)
                    cmd.Parameters.AddWithValue("@myung", value)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Module

    ''' <summary>The object behind BaseListR.</summary>
    Public Class BaseListSettings
        Public Property 실손보험청구 As New cls실손보험청구
        Public Property 마약류투약내역사용여부 As New cls마약류투약내역사용여부
        ''' <summary>
        ''' The four initial entries let indexes 0 to 3 be read before any load.
        ''' </summary>
        Public Property 마약류투약내역조회 As New List(Of cls마약류투약내역조회) From {
            New cls마약류투약내역조회, New cls마약류투약내역조회, New cls마약류투약내역조회, New cls마약류투약내역조회}
        Public Property 메세지 As New cls메세지

        Public Class cls실손보험청구
            Public Property CIcorpName As String = ""
            Public Property ClwaitTime As String = ""
            Public Property CIport As String = ""
            Public Property CIip As String = ""
            Public Property CIsms As String = ""
            Public Property CIGWdrive As String = ""
        End Class

        Public Class cls마약류투약내역사용여부
            Public Property NoUse As Boolean
        End Class

        ''' <summary>One 'PDS' row: 사업자 = bl_code, 컴퓨터명 = bl_myung, 인증키/IP주소/Test = bl_etc1/2/3.</summary>
        Public Class cls마약류투약내역조회
            Public Property 사업자 As String = ""
            Public Property 컴퓨터명 As String = ""
            Public Property IP주소 As String = ""
            Public Property 인증키 As String = ""
            Public Property Test As String = ""
        End Class

        Public Class cls메세지
            Public Property 경과기록알림미사용 As Boolean
        End Class
    End Class

    ''' <summary>baselist groups read through Shared members (also imported as a type).</summary>
    Public Class BaseListData

        Public Class InnoDB사용
            Public Shared Property InnoDB사용여부 As Boolean

            ''' <summary>
            ''' Friend so BaseListDataRead can load the value without triggering the save done by
            ''' the property setter.
            ''' </summary>
            Friend Shared Loaded변환완료 As Boolean

            ''' <summary>Setting it stores the row, so later runs see it.</summary>
            Public Shared Property InnoDB변환완료 As Boolean
                Get
                    Return Loaded변환완료
                End Get
                Set(value As Boolean)
                    ' Memory is updated before the database write. If SaveValue throws, this
                    ' process keeps the new value while the row does not, and every set writes
                    ' again, even an unchanged one.
                    Loaded변환완료 = value
                    modBaseList.SaveValue("InnoDB사용", "InnoDB변환완료", If(value, "1", "0"))
                End Set
            End Property
        End Class

        Public Class KHealth
            Public Shared Property 사용여부 As Boolean
        End Class

        Public Class SocketDaemon
            Private Shared _computer As String = ""
            Public Shared Property Computer As String
                Get
                    Return _computer
                End Get
                Set(value As String)
                    ' Nothing is stored as "", so readers of Computer never get Nothing.
                    _computer = If(value, "")
                End Set
            End Property
        End Class

        Public Class 타사데이터변환
            Public Shared Property 타사DUR종료 As Boolean
        End Class
    End Class

    Public Class clsBaseList
        ''' <summary>True when a baselist row (bl_gubun, bl_code) exists.</summary>
        Public Shared Function Exists(gubun As String, code As String) As Boolean
            ' True for any existing row, even when bl_myung is empty or NULL.
            Return modBaseList.ReadValue(gubun, code) IsNot Nothing
        End Function
    End Class

End Namespace
