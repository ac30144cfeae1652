''' <summary>
''' Tests saving an advance through the page by posting the form to the save target with chosen
''' fields. Each test then checks the warning or success text in the returned HTML and the row
''' written to the advance table. Site.Open runs first so the page's hidden fields are captured, and
''' Post overrides only the fields named. Tests that change hospital settings restore them in
''' Finally, because every test shares one database and Site.vb turns off parallel test runs.
''' </summary>
Public Class SaveTests

    Private Const Saved As String = "Advance saved successfully. Do you want to print?"

    Private Shared Function Row(ByVal serial As String, ByVal columns As String) As String
        ' concat_ws joins the columns with '|', so one ExecuteScalar returns a whole row as a
        ' single comparable string; the column list is spliced into the SQL text, while the serial
        ' is bound as @p0.
        Return Site.Sql("SELECT concat_ws('|', " & columns & ") FROM advance WHERE ar_slno = @p0", serial)
    End Function

    <Fact>
    Public Sub ACashAdvanceIsSavedWithTheNextSerialAndTheFormClears()
        Dim screen As New Site
        screen.Open("?Module=OP")
        Dim patient As Dictionary(Of String, Object) = screen.PageMethod("GetPatient", "{paramData: {ptno: '101', hocode: '01'}}")
        ' Taken before the save; it is DBNull when the table holds no advance yet.
        Dim last As Object = Site.Sql("SELECT max(ar_slno) FROM advance")
        screen.Post("btnadvsav", "txtPatientID=" & patient("ptno"), "hidPtno=" & patient("ptno"), "hidIpNo=" & patient("IpNo"), "txtCashAmt=500", "hdnedit=S", "hdfCheck=OP")
        Assert.Contains(Saved, screen.Html)
        Dim serial As String = screen.Shown("hdnarslno")
        ' With no earlier row the serial is "01", then the two-digit year, then "000001";
        ' otherwise the part after the first two characters is incremented, e.g. "0126000041"
        ' gives "01" & 26000042.
        Assert.Equal(If(IsDBNull(last), "01" & Date.Now.ToString("yy") & "000001", "01" & (CLng(last.Substring(2)) + 1)), serial)
        ' A cash-only advance puts the amount in both the total and cash columns, with zero cheque
        ' and card amounts.
        Assert.Equal("0000000101|500.00|500.00|0.00|0.00|OPC1|BL01|LAB01|CASH1|Y|Y|Y|Y|N", Row(serial, "pt_no, arn_amount, arn_cash, arn_cheque, arn_card, cn_code, bl_code, ou_code, us_code, opc_op, opc_ip, opc_bill, opc_pharm, opc_other"))
        Assert.Equal("", screen.Shown("txtPatientID"))
        ' After a save the counter on the cleared form shows the saved row's ar_no plus one.
        Assert.Equal((CInt(Row(serial, "ar_no")) + 1).ToString(), screen.Shown("advno"))
    End Sub

    <Fact>
    Public Sub AChequeAdvanceTakesTheBankOfItsPaymentType()
        Dim screen As New Site
        screen.Open("?Module=OP")
        ' Posting with ddlBankpymt as the target reloads the bank list for the chosen "type,code"
        ' value; the row later shows that pair split into opc_banktranstype and bp_code.
        screen.Post("ddlBankpymt", "txtPatientID=0000000102", "hidPtno=0000000102", "ddlBankpymt=B,BP1")
        Assert.Contains("<option value=""BK2"">Federal Bank</option>", screen.Html)
        screen.Post("btnadvsav", "txtChequeDDAmt=1200", "txtInstrumentNo=CHQ9", "txtDateOnInstrument=14/12/2026", "ddlBank=BK2", "hdnedit=S", "hdfCheck=OP")
        ' The dd/MM/yyyy instrument date comes back from PostgreSQL in ISO form.
        Assert.Equal("1200.00|CHQ9|2026-12-14|B|BP1|BK2", Row(screen.Shown("hdnarslno"), "arn_cheque, arc_chequno, arc_cheqdate, opc_banktranstype, bp_code, bkc_code"))
        screen.Post("ddlBankpymt", "txtPatientID=0000000102", "hidPtno=0000000102", "ddlBankpymt=D,BP2")
        Assert.DoesNotContain("name=""ddlBank""", screen.Html)
        screen.Post("btnadvsav", "txtChequeDDAmt=800", "txtInstrumentNo=DD4", "txtDateOnInstrument=13/12/2026", "txtBankName=Canara Bank", "hdnedit=S", "hdfCheck=OP")
        ' concat_ws drops NULLs, so four values for five columns means bkc_code is NULL and the
        ' typed bank name is stored in arc_bank instead.
        Assert.Equal("800.00|D|BP2|Canara Bank", Row(screen.Shown("hdnarslno"), "arn_cheque, opc_banktranstype, bp_code, bkc_code, arc_bank"))
    End Sub

    <Fact>
    Public Sub ACardAdvanceTakesTheDefaultSwipeMachine()
        Dim screen As New Site
        screen.Open("?Module=OP")
        ' The default machine code is read from a hidden field, and the page method answers its
        ' Bkc_Code, which the row stores in arc_swbkcode beside sw_code.
        Dim machine As Object = screen.PageMethod("GetSwipeMachine", "{paramData: {SwCode: '" & screen.Shown("hfswaipeMachineCode") & "'}}")("Bkc_Code")
        screen.Post("btnadvsav", "txtPatientID=0000000101", "hidPtno=0000000101", "txtCardAmt=300", "ddlSwipe=" & machine, "txtCardNo=4321", "txtReceiptNo=R77", "txtCardExpDate=31/12/2028", "hdnedit=S", "hdfCheck=OP")
        Assert.Contains(Saved, screen.Html)
        Assert.Equal("300.00|4321|R77|2028-12-31|BK2|SW2", Row(screen.Shown("hdnarslno"), "arn_card, opc_cardno, opc_cardappcode, opd_expdate, arc_swbkcode, sw_code"))
    End Sub

    <Theory>
    <InlineData("txtCashAmt=0", "Enter advance amount")>
    <InlineData("txtChequeDDAmt=100", "Select payment type")>
    <InlineData("txtChequeDDAmt=100|ddlBankpymt=D,BP2", "Enter ref #/instrument #")>
    <InlineData("txtChequeDDAmt=100|ddlBankpymt=D,BP2|txtInstrumentNo=C1", "Enter date")>
    <InlineData("txtChequeDDAmt=100|ddlBankpymt=B,BP1|txtInstrumentNo=C1|txtDateOnInstrument=01/12/2026", "Select bank")>
    <InlineData("txtCardAmt=100", "Select swipping machine")>
    <InlineData("txtCashAmt=10|txtDescription=", "Enter description")>
    <InlineData("txtCashAmt=10|hidPtno=0000000102", "Patient id different from selected")>
    <InlineData("txtCashAmt=250000|txtPatientID=0000000103|hidPtno=0000000103|hidIpNo=IP26000001", "Cash limit of 200000.00 exceeded for IP IP26000001")>
    Public Sub AnIncompleteAdvanceIsRefusedAndNothingIsWritten(ByVal fields As String, ByVal message As String)
        Dim screen As New Site
        screen.Open("?Module=OP")
        Dim count As Object = Site.Sql("SELECT count(*) FROM advance")
        ' Every case starts from a valid patient and appends its '|'-separated fields; Post
        ' assigns them in order, so a later hidPtno replaces the earlier one and produces the
        ' mismatch case.
        screen.Post("btnadvsav", {"txtPatientID=0000000101", "hidPtno=0000000101", "hdnedit=S", "hdfCheck=OP"}.Concat(fields.Split("|"c)).ToArray())
        ' Only the start of the message is matched.
        Assert.Contains("ShowError('Warning','" & message, screen.Html)
        ' An unchanged row count shows the refused save wrote nothing.
        Assert.Equal(count, Site.Sql("SELECT count(*) FROM advance"))
    End Sub

    <Fact>
    Public Sub WhereTheHospitalAsksForThemTheCashShiftAndDigitalBillApply()
        ' These settings apply hospital-wide, so they are switched back off in Finally.
        Site.Sql("UPDATE hospital SET mhc_usercashshift = 'Y', mhc_digitalbill = 'Y'")
        Try
            Dim screen As New Site
            screen.Open("?Module=OP")
            Dim fields As String() = {"txtPatientID=0000000101", "hidPtno=0000000101", "hidPtname=Arun Kumar", "hidMobile=9847000101", "txtCashAmt=40", "hdnedit=S", "hdfCheck=OP"}
            screen.Post("btnadvsav", fields)
            Assert.Contains("ShowError('Warning','No cash shift is open for this user')", screen.Html)
            ' Adds a shift for the user code seen on saved rows, starting an hour ago with a NULL
            ' end, so the same post is accepted on the retry.
            Site.Sql("INSERT INTO user_shift VALUES ('01', 'CASH1', now() - interval '1 hour', NULL)")
            screen.Post("btnadvsav", fields)
            ' The digital-bill dialog receives the patient number, name and mobile that were
            ' posted in the hidden fields.
            Assert.Contains("ShowPrintDialogDigitalBill('0000000101','Arun Kumar','9847000101','')", screen.Html)
        Finally
            Site.Sql("UPDATE hospital SET mhc_usercashshift = 'N', mhc_digitalbill = 'N'; DELETE FROM user_shift")
        End Try
    End Sub

End Class
