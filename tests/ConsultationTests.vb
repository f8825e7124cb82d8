''' <summary>
''' Integration tests that run against the database named "clinic" through clsDB. AddReg seeds a
''' patient and a registration with REPLACE, so a test can be run again. Each test works on its own
''' ids, so tests do not disturb one another's rows.
''' </summary>
Public Class ConsultationTests
    ' Longer than 16 bytes, so MariaDB folds it.
    Const Key = "診所 key longer than sixteen bytes"

    Private Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim c As New MySqlCommand(sql)
        For i = 0 To values.Length - 1
            c.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return New DLL_Connection.clsDB(c).DataTable
    End Function

    ''' <summary>A patient and a registration of staff member staffNo (doctor "C-" &amp; staffNo) with id regID.</summary>
    Private Shared Sub AddReg(ByVal regID As String, ByVal staffNo As String, Optional ByVal daysAgo As Integer = 0, Optional ByVal order As Integer = 0, Optional ByVal status As Integer = 1)
        ' The names are stored in the form AES_Decrypt reads: AES_ENCRYPT with Key, then
        ' TO_BASE64. pat_id is the same as regID.
        Query("REPLACE INTO patient VALUES (@p0, TO_BASE64(AES_ENCRYPT('陳大文', @p1)), TO_BASE64(AES_ENCRYPT('Chan Tai Man', @p1)), 'M', 1)", regID, Key)
        ' Placeholders are @p1 daysAgo, @p2 order, @p3 status and @p4 staffNo. For example,
        ' AddReg("T-L3", "S-L1", daysAgo:=1) dates the row yesterday with doctor code "C-S-L1".
        Query("REPLACE INTO registration (reg_id, pat_id, reg_date, reg_status, reg_consult_order, reg_staff_no, reg_cmp_code) " &
              "VALUES (@p0, @p0, CURDATE() - INTERVAL @p1 DAY, @p3, @p2, @p4, CONCAT('C-', @p4))", regID, daysAgo, order, status, staffNo)
        ' Clears temporary statuses left by earlier runs, so GetTempStatus starts with none.
        Query("DELETE FROM reg_temp_status WHERE reg_id = @p0", regID)
    End Sub

    ''' <summary>
    ''' Throws when no registration has that id.
    ''' </summary>
    Private Shared Function Reg(ByVal regID As String) As DataRow
        Return Query("SELECT * FROM registration WHERE reg_id = @p0", regID).Rows(0)
    End Function

    Private Shared Function Grid(ByVal lang As String, Optional ByVal dbType As String = "0") As DataGridView
        Dim g As New DataGridView
        Call New clsucConsultation(lang, 0, dbType).AdducConsultListColumns(g)
        Return g
    End Function

    <Fact>
    Public Sub Columns_FollowLanguageAndDbType()
        ' An unknown language code such as "xx" falls back to the traditional Chinese headers.
        Assert.Equal("狀態", Grid("tc").Columns(0).HeaderText)
        Assert.Equal("状态", Grid("sc").Columns(0).HeaderText)
        Assert.Equal("Status", Grid("en").Columns(0).HeaderText)
        Assert.Equal("狀態", Grid("xx").Columns(0).HeaderText)
        Assert.True(Grid("tc").Columns("pat_chi_name").Visible And Not Grid("tc").Columns("pat_eng_name").Visible)
        Assert.True(Grid("en").Columns("pat_eng_name").Visible And Not Grid("en").Columns("pat_chi_name").Visible)
        ' The arrival time column is hidden for database type "0" and shown for "1".
        Assert.False(Grid("en", "0").Columns("reg_arrive_time").Visible)
        Assert.True(Grid("en", "1").Columns("reg_arrive_time").Visible)
        Assert.All(Grid("sc").Columns.Cast(Of DataGridViewColumn), Sub(c) Assert.Equal(DataGridViewColumnSortMode.NotSortable, c.SortMode))
    End Sub

    <Fact>
    Public Sub RefreshConsultList_OwnQueueToday_NamesDecryptedForType0()
        ' T-L2 belongs to other staff and T-L3 is dated yesterday, so only T-L1 passes both
        ' filters.
        AddReg("T-L1", "S-L1")
        AddReg("T-L2", "S-L2")
        AddReg("T-L3", "S-L1", daysAgo:=1)
        ' With database type "0", the names come back decrypted with Key.
        Dim rows = New clsucConsultation("tc", 0) With {.encryptKey = Key}.RefreshConsultList("S-L1", "", "", 0, "0", "").DataTable.Rows
        Assert.Equal(1, rows.Count)
        Assert.Equal("T-L1", rows(0)("reg_id"))
        Assert.Equal("陳大文", rows(0)("pat_chi_name"))
        Assert.Equal("Chan Tai Man", rows(0)("pat_eng_name"))
        ' The status name comes through the LEFT JOIN on reg_status for AddReg's default status 1.
        Assert.Equal("候診", rows(0)("regStatus_name"))
    End Sub

    <Fact>
    Public Sub RefreshConsultList_ShowAllInQueueOrder_NamesAsStoredForType1()
        AddReg("T-A1", "S-A1", order:=2)
        AddReg("T-A2", "S-A2", order:=1)
        Dim c As New clsucConsultation("tc", 0) With {.encryptKey = Key}
        ' Show-all returns every row of today from all tests, so this extra condition keeps only
        ' this test's rows.
        Dim extra = " AND r.reg_id LIKE 'T-A%'"
        Dim rows = c.RefreshConsultList("S-A1", "", extra, 1, "1", "").DataTable.Rows
        ' reg_consult_order 1 sorts before 2, whatever the id.
        Assert.Equal({"T-A2", "T-A1"}, rows.Cast(Of DataRow).Select(Function(r) r("reg_id")))
        ' With type "1", the name stays as stored, the Base64 ciphertext.
        Assert.Equal(Query("SELECT pat_chi_name FROM patient WHERE pat_id = 'T-A1'").Rows(0)(0), rows(1)("pat_chi_name"))
        ' Authority "1" shows every row even with no staff number, and a doctor code alone selects
        ' that doctor's rows.
        Assert.Equal(2, c.RefreshConsultList("", "", extra, 0, "1", "1").DataTable.Rows.Count)
        Assert.Equal(1, c.RefreshConsultList("", "C-S-A2", extra, 0, "1", "").DataTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub RefreshRptList_ListsReports()
        Query("REPLACE INTO report VALUES (901, 'Test report')")
        Assert.Contains(New clsucConsultation("en", 0).RefreshRptList().Cast(Of DataRowView), Function(r) r("rpt_name") = "Test report")
    End Sub

    <Fact>
    Public Sub GetTempStatus_LastInsertedOr3()
        AddReg("T-T1", "S-T")
        Dim c As New clsucConsultation("tc", 0)
        ' With no temporary status rows, the result is 3.
        Assert.Equal(3, c.GetTempStatus("T-T1"))
        c.insertTempStatus("T-T1", 2)
        c.insertTempStatus("T-T1", 4)
        ' The most recently inserted status wins, as rows are read in temp_id order.
        Assert.Equal(4, c.GetTempStatus("T-T1"))
        ' A failed look-up still gives 3, and is logged.
        Dim log = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
        IO.File.Delete(log)
        ' Renaming the table makes the SELECT fail; Finally restores it even when the assert
        ' fails, so later tests still work.
        Query("RENAME TABLE reg_temp_status TO reg_temp_status_off")
        Try
            Assert.Equal(3, c.GetTempStatus("T-T1"))
        Finally
            Query("RENAME TABLE reg_temp_status_off TO reg_temp_status")
        End Try
        Assert.Contains("reg_temp_status", IO.File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub UpdateStatus_ByQueueControl()
        AddReg("T-U1", "S-U")
        Assert.True(New clsucConsultation("tc", 0).updateStatus("T-U1", "Dr Lee"))
        Dim r = Reg("T-U1")
        Assert.Equal(2, r("reg_status"))
        Assert.Equal("Dr Lee", r("reg_status_by"))
    End Sub

    <Fact>
    Public Sub UpdateStatus_SetsDoctor_AlsoThroughCallersDB()
        AddReg("T-U2", "S-U")
        Dim c As New clsucConsultation("tc", 0)
        Assert.True(c.updateStatus("T-U2", 3, "李醫師", "李医师", "Dr Lee", "C-9", "S-9"))
        Dim r = Reg("T-U2")
        Assert.Equal({"3", "李醫師", "李医师", "Dr Lee", "C-9", "S-9"}, {r("reg_status").ToString, r("reg_cmp_name_tc"), r("reg_cmp_name_sc"), r("reg_cmp_name_en"), r("reg_cmp_code"), r("reg_staff_no")})
        ' With the doctor code and staff number left out, COALESCE(NULLIF) keeps the stored "C-9".
        ' pdb hands in the caller's own clsDB.
        Assert.True(c.updateStatus("T-U2", 2, "a", "b", "c", pdb:=New DLL_Connection.clsDB))
        r = Reg("T-U2")
        Assert.Equal(2, r("reg_status"))
        Assert.Equal("C-9", r("reg_cmp_code"))
    End Sub

    <Fact>
    Public Sub RollbackStatus_OnlyForThatDoctor()
        AddReg("T-R1", "S-R", status:=3)
        Dim c As New clsucConsultation("tc", 0)
        ' The stored code is "C-S-R", so no row matches. The result is still True, because the
        ' statement ran.
        Assert.True(c.RollbackStatus("T-R1", 2, "Dr Lee", "C-other"))
        Assert.Equal(3, Reg("T-R1")("reg_status"))
        Assert.True(c.RollbackStatus("T-R1", 1, "Dr Lee", "C-S-R"))
        Assert.Equal(1, Reg("T-R1")("reg_status"))
    End Sub

    <Fact>
    Public Sub UpdateOrder_WritesConsultOrder()
        AddReg("T-O1", "S-O")
        Assert.True(New clsucConsultation("tc", 0).updateOrder("T-O1", 7))
        Assert.Equal(7, Reg("T-O1")("reg_consult_order"))
    End Sub

    <Fact>
    Public Sub ChkRegistrationStatus_FalseForNoneOr0()
        ' Both a status of 0 and a missing registration give False.
        AddReg("T-C0", "S-C", status:=0)
        AddReg("T-C1", "S-C", status:=2)
        Dim c As New clsucConsultation("tc", 0)
        Assert.False(c.chkRegistrationStatus("T-C0"))
        Assert.True(c.chkRegistrationStatus("T-C1"))
        Assert.False(c.chkRegistrationStatus("T-none"))
    End Sub

    <Fact>
    Public Sub UpdateRegStaffID_HandsToOtherDoctor()
        AddReg("T-S1", "S-S")
        Assert.True(New clsucConsultation("tc", 0).UpdateRegStaffID("T-S1", "S-S2", "陳醫師", "陈医师", "Dr Chan", "C-S2"))
        Dim r = Reg("T-S1")
        Assert.Equal({"S-S2", "陳醫師", "陈医师", "Dr Chan", "C-S2"}, {r("reg_staff_no"), r("reg_cmp_name_tc"), r("reg_cmp_name_sc"), r("reg_cmp_name_en"), r("reg_cmp_code")})
    End Sub

    <Fact>
    Public Sub ChkRegCMP_SameDoctorWithoutPrompt()
        Assert.True(New clsucConsultation("en", 0).chkRegCMP("Dr Lee", "Dr Lee"))
    End Sub

    <Fact>
    Public Sub FailingStatement_ReturnsFalseAndIsLogged()
        AddReg("T-E1", "S-E")
        Dim log = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
        IO.File.Delete(log)
        ' A 51-character staff name makes the UPDATE fail on reg_status_by. RollbackStatus then
        ' returns False and logs the error instead of throwing.
        Assert.False(New clsucConsultation("tc", 0).RollbackStatus("T-E1", 1, New String("x"c, 51)))
        Assert.Contains("reg_status_by", IO.File.ReadAllText(log))
    End Sub
End Class
