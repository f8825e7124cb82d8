' Backs a consultation list screen. It lays out a language-specific registration grid, loads the
' list and decrypts its name fields, reads and writes registration status, consult order and
' registering staff, and asks the user to confirm when the registering staff differs. The
' constructor fixes the language and database type that later calls branch on, and encryptKey must
' be set before RefreshConsultList. The db field is shared: RefreshConsultList, RefreshRptList,
' GetTempStatusID and insertTempStatus replace it, and the update methods without a pdb argument
' run on whichever instance was stored last, so call order decides which one they use.
Imports System.Drawing
Imports System.Windows.Forms

Public Class clsucConsultation
    Protected GV As New DLL_Others.clsOther
    Protected EL As New DLL_Error_Log.clsErrorLog
    Dim clsSQL As New DLL_SQL.clsSQL
    ''' <summary>
    ''' Starts as a default instance and is overwritten by each query method listed above;
    ''' chkRegistrationStatus uses its own instance instead.
    ''' </summary>
    Dim db As New DLL_Connection.clsDB
    ''' <summary>
    ''' RefreshConsultList passes this both to the list SQL builder and to AES_Decrypt, so callers
    ''' set it before that call.
    ''' </summary>
    Public encryptKey As String = ""
    Dim cSelectForeColor As System.Drawing.Color = Color.LightSalmon
    Dim dbType As String
    ''' <summary>
    ''' Chooses grid headers and prompt text; any value other than tc, sc or en falls back to the
    ''' traditional Chinese texts.
    ''' </summary>
    Dim msLang As String = "tc"
    Dim miGuard As Integer = 0

    ''' <summary>
    ''' psDBType defaults to "0" and is kept as text; AdducConsultListColumns later compares it with
    ''' the number 1.
    ''' </summary>
    Public Sub New(ByVal psLang As String, ByVal piGuard As Integer, Optional psDBType As String = "0")
        Try
            msLang = psLang
            miGuard = piGuard
            dbType = psDBType
        Catch ex As Exception
            EL.errLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Adds eleven columns in the same field order for every language; only header text, widths and
    ''' the True/False flags on the two name columns differ.
    ''' </summary>
    Public Sub AdducConsultListColumns(ByVal pgrdConsultList As DataGridView)
        Select Case msLang
            Case "tc"
                GV.addColumn(pgrdConsultList, "狀態", "regStatus_name", 60, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "登記編號", "reg_id", 145, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "病人編號", "pat_id", 125, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "病人姓名", "pat_chi_name", 185, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "英文姓名", "pat_eng_name", 185, 0, False, True, 1)
                ' The sixth argument is the result of dbType = 1, so with the default "0" it is
                ' False and with "1" it is True; this column's setting follows the database type
                ' given to the constructor.
                GV.addColumn(pgrdConsultList, "掛號(到診)", "reg_arrive_time", 120, 0, dbType = 1, True, 1)
                GV.addColumn(pgrdConsultList, "登記醫師", "reg_cmp_name", 120, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "診次", "pat_consult_count", 65, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "CMPID", "reg_cmp_code", 65, 0, False, True, 1)
                ' pat_sex and reg_consult_order get width 0 and False in every language;
                ' reg_consult_order is the field that updateOrder writes.
                GV.addColumn(pgrdConsultList, "SEX", "pat_sex", 0, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "", "reg_consult_order", 0, 0, False, True, 1)

            Case "sc"
                GV.addColumn(pgrdConsultList, "状态", "regStatus_name", 80, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "登记编号", "reg_id", 125, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "病人编号", "pat_id", 125, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "中文姓名", "pat_chi_name", 185, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "英文姓名", "pat_eng_name", 175, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "挂号(到诊)", "reg_arrive_time", 120, 0, dbType = 1, True, 1)
                GV.addColumn(pgrdConsultList, "登记医师", "reg_cmp_name", 120, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "诊次", "pat_consult_count", 65, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "CMPID", "reg_cmp_code", 65, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "SEX", "pat_sex", 0, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "", "reg_consult_order", 0, 0, False, True, 1)

            Case "en"
                GV.addColumn(pgrdConsultList, "Status", "regStatus_name", 80, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "Registration ID", "reg_id", 125, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "Patient ID", "pat_id", 125, 0, True, True, 1)
                ' English swaps the name flags: pat_chi_name gets False and pat_eng_name gets
                ' True, and both columns are headed Patient Name.
                GV.addColumn(pgrdConsultList, "Patient Name", "pat_chi_name", 185, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "Patient Name", "pat_eng_name", 185, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "Arrival Time", "reg_arrive_time", 120, 0, dbType = 1, True, 1)
                GV.addColumn(pgrdConsultList, "CMP", "reg_cmp_name", 120, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "Visited", "pat_consult_count", 70, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "CMPID", "reg_cmp_code", 65, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "SEX", "pat_sex", 0, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "", "reg_consult_order", 0, 0, False, True, 1)

            ' The fallback repeats the tc headers but uses the sc/en widths, 80 for status and 125
            ' for registration ID, instead of tc's 60 and 145.
            Case Else
                GV.addColumn(pgrdConsultList, "狀態", "regStatus_name", 80, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "登記編號", "reg_id", 125, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "病人編號", "pat_id", 125, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "病人姓名", "pat_chi_name", 185, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "英文姓名", "pat_eng_name", 185, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "掛號(到診)", "reg_arrive_time", 120, 0, dbType = 1, True, 1)
                GV.addColumn(pgrdConsultList, "登記醫師", "reg_cmp_name", 120, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "診次", "pat_consult_count", 65, 0, True, True, 1)
                GV.addColumn(pgrdConsultList, "CMPID", "reg_cmp_code", 65, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "SEX", "pat_sex", 0, 0, False, True, 1)
                GV.addColumn(pgrdConsultList, "", "reg_consult_order", 0, 0, False, True, 1)
        End Select
        ' Runs after all additions, so every column the grid holds at this point becomes
        ' NotSortable.
        For Each c As DataGridViewColumn In pgrdConsultList.Columns
            c.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    ''' <summary>
    ''' Builds the list SQL from staff, CMP code, extra filter, show-all flag, key and group
    ''' authority, then stores the new instance in the shared db and returns it. Exceptions are not
    ''' caught here.
    ''' </summary>
    Public Function RefreshConsultList(ByVal sStaffNo As String, ByVal sCMPCode As String, ByVal sqlExtra As String, ByVal iShowAll As Integer, ByVal psDBtype As String, ByVal psStaffGrp_Auth As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.ucConsultation_RefreshList(sStaffNo, sCMPCode, sqlExtra, iShowAll, encryptKey, psStaffGrp_Auth))

        ' psDBtype is a string matched against 0, so "0" selects decryption; any other type
        ' returns the names exactly as loaded.
        Select Case psDBtype
            Case 0
                ' Decrypts both name fields in place, row by row. For 3 rows that is 6 AES_Decrypt
                ' calls, and the returned DataTable already holds the decrypted values.
                For i = 0 To db.DataTable.Rows.Count - 1
                    db.DataTable.Rows(i).Item("pat_chi_name") = GV.AES_Decrypt(db.DataTable.Rows(i).Item("pat_chi_name"), encryptKey)
                    db.DataTable.Rows(i).Item("pat_eng_name") = GV.AES_Decrypt(db.DataTable.Rows(i).Item("pat_eng_name"), encryptKey)
                Next
            Case Else

        End Select

        Return db
    End Function

    ''' <summary>
    ''' Also replaces the shared db. On failure the error is logged and Nothing is returned, so
    ''' callers must test for it.
    ''' </summary>
    Public Function RefreshRptList() As DataView
        Try
            db = New DLL_Connection.clsDB(clsSQL.ucConsultation_RefreshRptList)
            Return db.DataView
        Catch ex As Exception
            EL.errLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces the shared db with the status query for one registration and returns it without
    ''' catching errors.
    ''' </summary>
    Public Function GetTempStatusID(ByVal sRegNo As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.ucConsultation_GetTempStatus(sRegNo))
        Return db
    End Function

    ''' <summary>
    ''' Reads regStatus_id from the last row of the view, so when several status rows exist the
    ''' final one in view order wins. No rows, or any error, gives 3.
    ''' </summary>
    Public Function GetTempStatus(ByVal psRegNo As String) As Integer
        Try
            Dim pdb As DLL_Connection.clsDB = GetTempStatusID(psRegNo)
            If pdb.DataView.Count > 0 Then
                Return pdb.DataView.Item(pdb.DataView.Count - 1).Item("regStatus_id")
            Else
                Return 3
            End If

        Catch ex As Exception
            EL.errLog(ex)
            Return 3
        End Try



    End Function

    ''' <summary>
    ''' Executes on the shared db. A failure is logged and reported as False.
    ''' </summary>
    Public Function updateStatus(ByVal sRegNo As String, ByVal sStaffName As String) As Boolean
        Try
            Return db.bExNonQuery(clsSQL.ucConsultation_UpdateStatus(sRegNo, sStaffName))
        Catch ex As Exception
            EL.errLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces the shared db, so later update calls without pdb run through the instance returned
    ''' here.
    ''' </summary>
    Public Function insertTempStatus(ByVal sRegNo As String, ByVal iStatusID As Integer) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.ucConsultation_InsertStatus(sRegNo, iStatusID))
        Return db
    End Function

    ''' <summary>
    ''' If pdb is given, the same SQL runs on that instance instead of the shared field. CMP code
    ''' and staff number default to empty strings.
    ''' </summary>
    Public Function updateStatus(ByVal sRegNo As String, ByVal iStatusID As Integer, ByVal sStaffName_tc As String, ByVal sStaffName_sc As String, ByVal sStaffName_en As String, Optional sCMPCode As String = "", Optional ByVal sStaff_no As String = "", Optional ByVal pdb As DLL_Connection.clsDB = Nothing) As Boolean
        Try
            If pdb Is Nothing Then
                Return db.bExNonQuery(clsSQL.frmConsultation_UpdateStatus(sRegNo, iStatusID, sStaffName_tc, sStaffName_sc, sStaffName_en, sCMPCode, sStaff_no))
            Else
                Return pdb.bExNonQuery(clsSQL.frmConsultation_UpdateStatus(sRegNo, iStatusID, sStaffName_tc, sStaffName_sc, sStaffName_en, sCMPCode, sStaff_no))
            End If

        Catch ex As Exception
            EL.errLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when bExNonQuery succeeds; an exception is logged and gives False.
    ''' </summary>
    Public Function RollbackStatus(ByVal sRegNo As String, ByVal iStatusID As Integer, ByVal sStaffName As String, Optional sCMPCode As String = "") As Boolean
        Try
            If Not db.bExNonQuery(clsSQL.frmConsultation_RollBackStatus(sRegNo, iStatusID, sStaffName, sCMPCode)) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            EL.errLog(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Stores piConsultOrder in reg_consult_order for the registration through the shared db. For
    ''' example, order 2 sets that field to 2.
    ''' </summary>
    Public Function updateOrder(ByVal psRegID As String, ByVal piConsultOrder As Integer) As Boolean
        Try
            If Not db.bExNonQuery(clsSQL.ucRegistration_updateOrder(psRegID, "reg_consult_order", piConsultOrder)) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            EL.errLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' If the names are equal, it returns True without a prompt. Otherwise it asks in the current
    ''' language, and DefaultButton2 makes No the default, so accepting the default returns False.
    ''' The comparison is exact, so any difference in case or spacing still prompts.
    ''' </summary>
    Public Function chkRegCMP(ByVal psRegStaffName As String, ByVal psStaffName As String) As Boolean
        Try
            If Not psRegStaffName = psStaffName Then
                Dim msg As String = ""
                Dim caption As String = ""
                Select Case msLang
                    Case "tc"
                        msg = "與已選擇的病人的登記醫師不同, 是否繼續?"
                        caption = "提示"
                    Case "sc"
                        msg = "与已选择的病人的登记医师不同, 是否继续?"
                        caption = "提示"
                    Case "en"
                        msg = "Different CMP from registration, continue?"
                        caption = "Information"
                    Case Else
                        msg = "與已選擇的病人的登記醫師不同, 是否繼續?"
                        caption = "提示"
                End Select
                Dim dlgResult As MsgBoxResult = MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, caption)
                If dlgResult = MsgBoxResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            EL.errLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the first row counts: reg_status 0 gives False and any other value gives True. No rows
    ''' also gives False. Errors are not caught.
    ''' </summary>
    Public Function chkRegistrationStatus(regID As String) As Boolean
        Dim pdb As New DLL_Connection.clsDB(clsSQL.ChkRegistrationStatus(regID))
        If pdb.DataTable.Rows.Count > 0 Then
            If pdb.DataTable.Rows(0).Item("reg_status") = 0 Then
                Return False
            Else
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs on the shared db without a Try, so an exception reaches the caller instead of being
    ''' logged.
    ''' </summary>
    Public Function UpdateRegStaffID(regID As String, psStaffID As String, psStaffName_tc As String, psStaffName_sc As String, psStaffName_en As String, psCMPCode As String) As Boolean
        Return db.bExNonQuery(clsSQL.UpdateRegStaffID(regID, psStaffID, psStaffName_tc, psStaffName_sc, psStaffName_en, psCMPCode))
    End Function

End Class
