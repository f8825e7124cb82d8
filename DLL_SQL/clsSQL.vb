''' <summary>
''' The statements of the consultation queue. Each value is bound as a parameter @p0, @p1, ... in
''' the order it is passed.
''' </summary>
Public Class clsSQL
    Private Function Cmd(ByVal sql As String, ByVal ParamArray values() As Object) As MySqlCommand
        Dim c As New MySqlCommand(sql)
        For i = 0 To values.Length - 1
            c.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return c
    End Function

    ''' <summary>
    ''' Today's queue in queue order: the rows of staff sStaffNo or doctor sCMPCode, or every row when
    ''' iShowAll is 1 or the staff group's authority is "1". sqlExtra is added to the WHERE clause as
    ''' given and may use the key as @p4 (for example to search the encrypted names).
    ''' </summary>
    Public Function ucConsultation_RefreshList(ByVal sStaffNo As String, ByVal sCMPCode As String, ByVal sqlExtra As String, ByVal iShowAll As Integer, ByVal encryptKey As String, ByVal psStaffGrp_Auth As String) As MySqlCommand
        Return Cmd("SELECT s.regStatus_name, r.reg_id, p.pat_id, p.pat_chi_name, p.pat_eng_name, r.reg_arrive_time," &
                   " r.reg_cmp_name_tc AS reg_cmp_name, p.pat_consult_count, r.reg_cmp_code, p.pat_sex, r.reg_consult_order" &
                   " FROM registration r JOIN patient p ON p.pat_id = r.pat_id LEFT JOIN reg_status s ON s.regStatus_id = r.reg_status" &
                   " WHERE r.reg_date = CURDATE() AND (@p2 = 1 OR @p3 = '1' OR r.reg_staff_no = @p0 OR r.reg_cmp_code = @p1) " &
                   sqlExtra & " ORDER BY r.reg_consult_order, r.reg_id", sStaffNo, sCMPCode, iShowAll, psStaffGrp_Auth, encryptKey)
    End Function

    Public Function ucConsultation_RefreshRptList() As MySqlCommand
        Return Cmd("SELECT rpt_id, rpt_name FROM report ORDER BY rpt_id")
    End Function

    Public Function ucConsultation_GetTempStatus(ByVal sRegNo As String) As MySqlCommand
        Return Cmd("SELECT regStatus_id FROM reg_temp_status WHERE reg_id = @p0 ORDER BY temp_id", sRegNo)
    End Function

    Public Function ucConsultation_InsertStatus(ByVal sRegNo As String, ByVal iStatusID As Integer) As MySqlCommand
        Return Cmd("INSERT INTO reg_temp_status (reg_id, regStatus_id) VALUES (@p0, @p1)", sRegNo, iStatusID)
    End Function

    ''' <summary>The queue control takes the patient in: status 2 (in consultation), by that staff member.</summary>
    Public Function ucConsultation_UpdateStatus(ByVal sRegNo As String, ByVal sStaffName As String) As MySqlCommand
        Return Cmd("UPDATE registration SET reg_status = 2, reg_status_by = @p1 WHERE reg_id = @p0", sRegNo, sStaffName)
    End Function

    ''' <summary>Sets the status and the consulting doctor; an empty CMP code or staff number keeps the one stored.</summary>
    Public Function frmConsultation_UpdateStatus(ByVal sRegNo As String, ByVal iStatusID As Integer, ByVal sStaffName_tc As String, ByVal sStaffName_sc As String, ByVal sStaffName_en As String, ByVal sCMPCode As String, ByVal sStaff_no As String) As MySqlCommand
        Return Cmd("UPDATE registration SET reg_status = @p1, reg_cmp_name_tc = @p2, reg_cmp_name_sc = @p3, reg_cmp_name_en = @p4," &
                   " reg_cmp_code = COALESCE(NULLIF(@p5, ''), reg_cmp_code), reg_staff_no = COALESCE(NULLIF(@p6, ''), reg_staff_no)" &
                   " WHERE reg_id = @p0", sRegNo, iStatusID, sStaffName_tc, sStaffName_sc, sStaffName_en, sCMPCode, sStaff_no)
    End Function

    ''' <summary>Puts the registration back to iStatusID; with a CMP code, only when it is that doctor's.</summary>
    Public Function frmConsultation_RollBackStatus(ByVal sRegNo As String, ByVal iStatusID As Integer, ByVal sStaffName As String, ByVal sCMPCode As String) As MySqlCommand
        Return Cmd("UPDATE registration SET reg_status = @p1, reg_status_by = @p2 WHERE reg_id = @p0 AND (@p3 = '' OR reg_cmp_code = @p3)",
                   sRegNo, iStatusID, sStaffName, sCMPCode)
    End Function

    Public Function ucRegistration_updateOrder(ByVal psRegID As String, ByVal psColumn As String, ByVal pValue As Object) As MySqlCommand
        Return Cmd("UPDATE registration SET `" & psColumn.Replace("`", "``") & "` = @p1 WHERE reg_id = @p0", psRegID, pValue)
    End Function

    Public Function ChkRegistrationStatus(ByVal regID As String) As MySqlCommand
        Return Cmd("SELECT reg_status FROM registration WHERE reg_id = @p0", regID)
    End Function

    Public Function UpdateRegStaffID(ByVal regID As String, ByVal psStaffID As String, ByVal psStaffName_tc As String, ByVal psStaffName_sc As String, ByVal psStaffName_en As String, ByVal psCMPCode As String) As MySqlCommand
        Return Cmd("UPDATE registration SET reg_staff_no = @p1, reg_cmp_name_tc = @p2, reg_cmp_name_sc = @p3, reg_cmp_name_en = @p4, reg_cmp_code = @p5 WHERE reg_id = @p0",
                   regID, psStaffID, psStaffName_tc, psStaffName_sc, psStaffName_en, psCMPCode)
    End Function
End Class
