Namespace Cylaza.Mediware.CAS.Core

    Public Class OPAdvanceBLL

        ' Payment types and swipe machines are listed as "transtype,code" and "bankcode,swipecode": the page splits them.
        Public Function GetBankPaymentDetails() As DataTable
            ' PostgreSQL || yields NULL when either part is NULL, so a row missing one code has no
            ' value to split.
            Return SqlHelper.GetTable("SELECT bpc_paytypes, bpc_transtype || ',' || bp_code AS bp_code FROM bank_paytype ORDER BY bpc_paytypes")
        End Function

        Public Function GetSwipemachines() As DataTable
            Return SqlHelper.GetTable("SELECT swc_desc, bkc_code || ',' || sw_code AS bkc_code FROM swipe_machine ORDER BY swc_desc")
        End Function

        Public Function GetDefaultSwipemachine(ByVal swcode As String) As String
            ' Gives the same "bankcode,swipecode" text as the list, so the result can select the
            ' matching item; "" when the code is unknown.
            Return SqlHelper.GetValue("SELECT bkc_code || ',' || sw_code FROM swipe_machine WHERE sw_code = @p0", swcode)
        End Function

        Public Function GetBankDetails() As DataTable
            Return SqlHelper.GetTable("SELECT bkc_desc, bkc_code FROM bank ORDER BY bkc_desc")
        End Function

        Public Function GetAdvDate() As Date
            ' The date comes from the database server's clock, not the web server's.
            Return SqlHelper.GetTable("SELECT current_date").Rows(0)(0)
        End Function

        Public Function GetHON_FMONTH() As Integer
            Return SqlHelper.GetValue("SELECT hon_fmonth FROM hospital ORDER BY mh_code LIMIT 1")
        End Function

        Public Function GetAdvNo(ByVal hocode As String) As String
            ' ar_no is cast to int for the maximum, so numbering is numeric: with 9 and 10 stored
            ' the next is 11, and a hospital with no advances starts at 1.
            Return SqlHelper.GetValue("SELECT coalesce(max(ar_no::int), 0) + 1 FROM advance WHERE mh_code = @p0", hocode)
        End Function

        Public Function GetAdvSlNo(ByVal hocode As String) As String
            ' Returns the highest serial stored for the hospital, or "" when it has none.
            Return SqlHelper.GetValue("SELECT max(ar_slno) FROM advance WHERE mh_code = @p0", hocode)
        End Function

        Public Function GetMandatoryFieldList(ByVal screen As String) As DataTable
            Return SqlHelper.GetTable("SELECT mdc_field FROM mandatory_field WHERE mdc_screen = @p0", screen)
        End Function

        Public Function GetDiscountAuthority(ByVal usercode As String) As DataTable
            Return SqlHelper.GetTable("SELECT dac_desc, da_code FROM discount_authority WHERE us_code = @p0 ORDER BY dac_desc", usercode)
        End Function

        Public Function GetPatientInfo(ByVal ptno As String, ByVal hocode As String) As DataTable
            ' coalesce turns a missing photo name into '' so the caller gets text rather than
            ' DBNull.
            Return SqlHelper.GetTable("SELECT coalesce(ptc_patientimagename, '') AS ptphoto, ptc_ptname, ptc_sex, ptn_yearage, ptn_monthage, ptn_dayage, ptc_loadd1, ptc_loadd2, ptc_loadd3, ptc_loadd4, ptc_mobile FROM patient WHERE pt_no = @p0 AND mh_code = @p1", ptno, hocode)
        End Function

        Public Function AdvanceDetails(ByVal arslno As String) As DataTable
            ' The bank payment and swipe columns are joined into the same "a,b" text as the lists
            ' from GetBankPaymentDetails and GetSwipemachines, so the saved choice can be selected
            ' again.
            Return SqlHelper.GetTable("SELECT a.pt_no, p.sac_alias, p.ptc_ptname, p.ptn_yearage, p.ptn_monthage, p.ptn_dayage, p.ptc_loadd1, p.ptc_loadd2, p.ptc_loadd3, p.ptc_loadd4, p.ptc_sex, p.ptc_mobile, p.ptc_patientimagename, " &
                "a.ar_no, a.ard_date, a.arn_amount, a.arn_refund, a.ard_settled, a.arc_cancel, a.us_code, a.arc_finyear, a.arn_cheque, a.arc_chequno, a.arc_cheqdate, a.arc_ref, a.opc_banktranstype || ',' || a.bp_code AS bp_code, a.opc_banktranstype, a.bkc_code, a.arc_bank, " &
                "a.arn_card, a.opc_cardno, a.opc_cardname, a.opc_cardappcode, a.opd_expdate, a.arc_swbkcode || ',' || a.sw_code AS sw_code, a.arn_cash, a.arc_description, a.opc_op, a.opc_ip, a.opc_bill, a.opc_pharm, a.opc_other FROM advance a JOIN patient p ON p.pt_no = a.pt_no WHERE a.ar_slno = @p0", arslno)
        End Function

        ' Count of cash closes made after the advance, on its day, by its user (and, for OP, its counter).
        Public Function GetOPdayclose(ByVal arslno As String, ByVal opcounter As String, ByVal usercode As String, ByVal day As Date) As String
            ' The join condition only picks the advance by serial; a close counts when it is for
            ' OP, the counter and the user, falls on day and is at or after the advance date, so a
            ' count above "0" means the advance's cash was already closed.
            Return SqlHelper.GetValue("SELECT count(*) FROM cash_close c JOIN advance a ON a.ar_slno = @p0 WHERE c.cc_module = 'OP' AND c.cn_code = @p1 AND c.us_code = @p2 AND c.ccd_closedat::date = @p3 AND c.ccd_closedat >= a.ard_date", arslno, opcounter, usercode, day)
        End Function

        Public Function GetBLPHdayclose(ByVal arslno As String, ByVal usercode As String, ByVal day As Date) As String
            ' Same count for every module other than OP, without a counter condition.
            Return SqlHelper.GetValue("SELECT count(*) FROM cash_close c JOIN advance a ON a.ar_slno = @p0 WHERE c.cc_module <> 'OP' AND c.us_code = @p1 AND c.ccd_closedat::date = @p2 AND c.ccd_closedat >= a.ard_date", arslno, usercode, day)
        End Function

        Public Function GetAdvanceHistory(ByVal ptno As String) As DataTable
            ' Dates are returned as DD/MM/YYYY text, rows oldest serial first.
            Return SqlHelper.GetTable("SELECT ar_slno, ar_no, to_char(ard_date, 'DD/MM/YYYY') AS ard_date, arn_amount, arn_refund FROM advance WHERE pt_no = @p0 ORDER BY ar_slno", ptno)
        End Function

        ' The advance with its refund and balance, amounts to the hospital's decimals, and the audit rows of its edits and cancel.
        Public Function GetTransHistory(ByVal arslno As String, ByVal decimals As Integer) As DataSet
            Dim ds As New DataSet
            ' Amounts are rounded to decimals and cast to text so trailing zeros survive: with 700
            ' paid, 200 refunded, 0 settled and decimals 2, ARN_REFUND and RECEIPT_AMOUNT are
            ' "200.00" and BALANCE "500.00".
            ds.Tables.Add(SqlHelper.GetTable("SELECT ar_slno AS ""AR_SLNO"", ar_no AS ""AR_NO"", to_char(ard_date, 'DD/MM/YYYY') AS ""ARD_DATE"", round(arn_amount, @p1)::text AS ""ARN_AMOUNT"", round(arn_refund + ard_settled, @p1)::text AS ""ARN_REFUND"", " &
                "round(arn_amount - arn_refund - ard_settled, @p1)::text AS ""BALANCE"", ar_slno AS ""ReceiptSlNo"", 'A' AS ""OW_TYPE"", round(arn_amount, @p1)::text AS ""BILL_AMOUNT"", round(arn_refund + ard_settled, @p1)::text AS ""RECEIPT_AMOUNT"" FROM advance WHERE ar_slno = @p0", arslno, decimals))
            ' Audit rows are matched by document number and hospital code rather than by serial,
            ' only those typed 'ADVANCE', oldest first; this table is added second, after the
            ' advance.
            ds.Tables.Add(SqlHelper.GetTable("SELECT to_char(l.apd_created, 'DD/MM/YYYY HH24:MI') AS ""APD_CREATED"", l.apc_before AS ""APC_BEFORE"", l.apc_after AS ""APC_AFTER"", l.apc_reason AS ""APC_REASON"" FROM applog l JOIN advance a ON l.apc_docno = a.ar_no AND l.apc_mhcode = a.mh_code WHERE a.ar_slno = @p0 AND l.apc_type = 'ADVANCE' ORDER BY l.apd_created", arslno))
            Return ds
        End Function

        ' Mode "S" writes a new advance, "E" updates it, "D" cancels it; "E" and "D" write the audit row.
        ' Answers the advance's serial, "" when nothing was written.
        Public Function SaveAdvanceEntry(ByVal adv As OPAdvanceDto, ByVal log As ApplogDto, ByVal mode As String) As String
            Dim columns As String
            Dim values As Object()
            Try
                If mode = "S" Then
                    ' Columns and values line up by position and each value becomes @p at its
                    ' index, so adding a column means adding its value at the same place.
                    columns = "ar_slno,mh_code,pt_no,ar_no,ard_date,arc_finyear,arc_type,arn_amount,arn_cash,arn_cheque,arn_card,arn_refund,ard_settled,arc_chequno,arc_cheqdate,arc_ref,opc_banktranstype,bp_code,bkc_code,arc_bank,opc_cardno,opc_cardname,opc_cardappcode,opd_expdate,arc_swbkcode,sw_code,arc_description,us_code,cn_code,bl_code,ou_code,opc_ipcncode,opc_blcncode,opc_phcncode,ip_no,opc_op,opc_ip,opc_bill,opc_pharm,opc_other,arc_machine,arc_modulefrom"
                    values = {adv.SLNO, adv.MH_CODE, adv.PT_NO, adv.AdvNO, adv.AdvDate, adv.FinYear, adv.AdvType, adv.TotAdvAmount, adv.CashAmount, adv.CheqAmount, adv.CardAmount, adv.AdvRefund, adv.ARD_SETTLED, adv.CheqNo, DateOrNull(adv.CheqDate), adv.Chqref, adv.Opc_Banktranstype, adv.Bp_Code, adv.Bkc_Code, adv.Bank, adv.CardNo, adv.CardName, adv.AdvReciept, DateOrNull(adv.CardExpDate), adv.ARC_SWBKCODE, adv.Sw_Code, adv.AdvDescription, adv.US_CODE, adv.CN_CODE, adv.BL_CODE, adv.OU_CODE, adv.OPC_IPCNCODE, adv.OPC_BLCNCODE, adv.OPC_PHCNCODE, adv.Ip_No, adv.OPC_OP, adv.OPC_IP, adv.OPC_BILL, adv.OPC_PHARM, adv.Opc_Other, log.APC_MACHINE, log.APC_MODULEFROM}
                ElseIf mode = "E" Then
                    ' Edit leaves hospital, date, user, refund and settlement untouched; the
                    ' serial is appended after the last column value for the WHERE clause.
                    columns = "pt_no,ar_no,arn_amount,arn_cash,arn_cheque,arn_card,arc_chequno,arc_cheqdate,arc_ref,opc_banktranstype,bp_code,bkc_code,arc_bank,opc_cardno,opc_cardname,opc_cardappcode,opd_expdate,arc_swbkcode,sw_code,arc_description,cn_code,ou_code,opc_ipcncode,opc_blcncode,opc_phcncode,ip_no,opc_op,opc_ip,opc_bill,opc_pharm,opc_other,arc_ccauthcode"
                    values = {adv.PT_NO, adv.AdvNO, adv.TotAdvAmount, adv.CashAmount, adv.CheqAmount, adv.CardAmount, adv.CheqNo, DateOrNull(adv.CheqDate), adv.Chqref, adv.Opc_Banktranstype, adv.Bp_Code, adv.Bkc_Code, adv.Bank, adv.CardNo, adv.CardName, adv.AdvReciept, DateOrNull(adv.CardExpDate), adv.ARC_SWBKCODE, adv.Sw_Code, adv.AdvDescription, adv.CN_CODE, adv.OU_CODE, adv.OPC_IPCNCODE, adv.OPC_BLCNCODE, adv.OPC_PHCNCODE, adv.Ip_No, adv.OPC_OP, adv.OPC_IP, adv.OPC_BILL, adv.OPC_PHARM, adv.Opc_Other, adv.CCAuthCode, adv.SLNO}
                Else
                    columns = "arc_cancel,arc_canremarks,arc_canuscode,arc_ccauthcode,ip_no"
                    values = {adv.Cancel, adv.ARC_CANREMARKS, adv.ARC_CANUSCODE, adv.CCAuthCode, adv.Ip_No, adv.SLNO}
                End If
                Dim names As String() = columns.Split(","c)
                ' Both statements run on this one connection inside its transaction, so the
                ' advance change and its audit row are kept or discarded together.
                Using con As NpgsqlConnection = SqlHelper.Connect(), tx As NpgsqlTransaction = con.BeginTransaction()
                    Dim sql As String
                    If mode = "S" Then
                        sql = "INSERT INTO advance (" & columns & ") VALUES (" & String.Join(",", names.Select(Function(c, i) "@p" & i)) & ")"
                    Else
                        ' The extra serial value takes the index after the columns: a cancel has 5
                        ' columns, @p0 to @p4, and the serial is @p5; the arc_cancel test stops
                        ' any change to a cancelled advance.
                        sql = "UPDATE advance SET " & String.Join(",", names.Select(Function(c, i) c & " = @p" & i)) & " WHERE ar_slno = @p" & names.Length & " AND arc_cancel IS NULL"
                    End If
                    If SqlHelper.Command(con, sql, values).ExecuteNonQuery() = 0 Then
                        ' No row affected means the serial is unknown or already cancelled;
                        ' returning here leaves the Using without Commit, and no audit row is
                        ' written.
                        Return ""
                    End If
                    If mode <> "S" Then
                        SqlHelper.Command(con, "INSERT INTO applog (apc_module,apc_docno,apd_docdate,apc_type,apc_before,apc_action,apc_after,pt_no,us_code,apc_reason,created_us_code,apc_mhcode,apc_machine,apc_osuser,apc_modulefrom) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14)",
                            {log.APC_MODULE, log.APC_DOCNO, log.APD_DOCDATE, log.APC_TYPE, log.APC_BEFORE, log.APC_ACTION, log.APC_AFTER, log.PT_NO, log.US_CODE, log.APC_REASON, log.CREATED_US_CODE, log.apc_mhcode, log.APC_MACHINE, log.APC_OSUSER, log.APC_MODULEFROM}).ExecuteNonQuery()
                    End If
                    ' Until this commit, an exception from either statement discards both when the
                    ' transaction is disposed.
                    tx.Commit()
                End Using
                ' The serial returned is the one the caller put in adv, not one made by the
                ' database.
                Return adv.SLNO
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("Method : SaveAdvanceEntry, Exception: " & ex.Message, ex)
                ' Failures are logged and answer "" just like a no-row update, so callers cannot
                ' tell the two apart.
                Return ""
            End Try
        End Function

        Private Shared Function DateOrNull(ByVal value As Date) As Object
            ' Date.MinValue marks an unset date; Nothing becomes DBNull in SqlHelper.Command, so
            ' the column is stored as NULL.
            Return If(value = Date.MinValue, Nothing, CObj(value))
        End Function

    End Class

End Namespace
