''' <summary>
''' Tests the advance screen through Site: each test gets a new instance whose initialisers save a
''' fresh 700 cash advance for patient 0000000101, and Change reopens that advance by serial and
''' posts the save button with a mode and field values. Results are checked on the rendered page or
''' page method answers and directly in the advance and applog tables. Tests that alter the shared
''' user_rights and cash_close tables restore them in Finally, so later tests start from full rights
''' and no cash close.
''' </summary>
Public Class AdvanceTests

    Private ReadOnly screen As New Site
    Private ReadOnly serial As String = screen.SaveCash("0000000101", "700")

    Private Function Change(ByVal mode As String, ByVal ParamArray fields() As String) As String
        screen.Open("?Module=OP&arslno=" & serial)
        ' hdnedit carries the mode, "E" edit or "D" cancel; the reason and authority DA1 reach the
        ' audit row and arc_ccauthcode.
        Return screen.Post("btnadvsav", {"hdnedit=" & mode, "hdfCheck=OP", "hdnreason=Amount corrected", "hdnauthcode=DA1"}.Concat(fields).ToArray())
    End Function

    <Fact>
    Public Sub ASavedAdvanceOpensAsSavedWithItsHistory()
        screen.Open("?Module=OP&arslno=" & serial)
        Assert.Equal("0000000101|Mr. Arun Kumar|700.00|700.00|E", String.Join("|", screen.Shown("txtPatientID"), screen.Shown("ptname"), screen.Shown("txtCashAmt"), screen.Shown("advtotal"), screen.Shown("hdnedit")))
        Assert.Equal("Amount Received Towards Advance", screen.Shown("txtDescription"))
        Site.Sql("UPDATE advance SET arn_refund = 200 WHERE ar_slno = @p0", serial)
        Dim history As Dictionary(Of String, Object) = screen.PageMethod("GetTransHistory", "{_Ppno: '0', _AnLckReq: 'IP', _ScreenCode: '0', _ArSlno: '" & serial & "', _decimalCount: '2', _Module: 'OP', _MhCode: '01'}")
        Dim row As Dictionary(Of String, Object) = history("TransHistoryDetails")(0)
        ' The refund set directly in the table flows through GetTransHistory: 700 - 200 - 0
        ' settled leaves 500.00.
        Assert.Equal("700.00|200.00|500.00", String.Join("|", row("BILL_AMOUNT"), row("RECEIPT_AMOUNT"), row("BALANCE")))
    End Sub

    <Fact>
    Public Sub AnEditUpdatesTheAdvanceAndWritesTheAuditRow()
        Assert.Contains("Data updated successfully", Change("E", "txtCashAmt=900", "txtDescription=Advance for surgery"))
        Assert.Equal("900.00|Advance for surgery|DA1", Site.Sql("SELECT concat_ws('|', arn_amount, arc_description, arc_ccauthcode) FROM advance WHERE ar_slno = @p0", serial))
        ' The audit row stores before and after as payment type and amount, and the reason with
        ' the authority appended.
        Assert.Equal("CASH 700.00|CASH 900.00|Amount corrected Authority: DA1", Site.Sql("SELECT concat_ws('|', apc_before, apc_after, apc_reason) FROM applog l JOIN advance a ON a.ar_no = l.apc_docno WHERE a.ar_slno = @p0", serial))
    End Sub

    <Fact>
    Public Sub AnEditInIPKeepsTheIPOutletAndTakesTheSecurityDepositChoice()
        screen.Open("?Module=IP&arslno=" & serial)
        Assert.Contains("Data updated successfully", screen.Post("btnadvsav", "hdnedit=E", "hdfCheck=IP", "hdnreason=Deposit", "hdnauthcode=DA1", "chkOther=on"))
        Assert.Equal("IPW01|Y", Site.Sql("SELECT concat_ws('|', ou_code, opc_other) FROM advance WHERE ar_slno = @p0", serial))
    End Sub

    <Fact>
    Public Sub WithoutTheRightsAnEditOrCancelPostedAnywayChangesNothing()
        Site.Sql("UPDATE user_rights SET ur_edit = false, ur_delete = false")
        Try
            Assert.Contains("No rights for this action", Change("E", "txtCashAmt=900"))
            Assert.Contains("No rights for this action", Change("D"))
            ' Checks the table as well as the message, so the refusal must happen on the server
            ' even for a post made without rights.
            Assert.Equal("700.00|", Site.Sql("SELECT concat_ws('|', arn_amount, coalesce(arc_cancel, '')) FROM advance WHERE ar_slno = @p0", serial))
        Finally
            Site.Sql("UPDATE user_rights SET ur_edit = true, ur_delete = true")
        End Try
    End Sub

    <Fact>
    Public Sub ACancelMarksTheAdvanceCancelledAndItCannotBeChangedAgain()
        Assert.Contains("Data cancelled successfully", Change("D"))
        Assert.Equal("C|Amount corrected|CASH1", Site.Sql("SELECT concat_ws('|', arc_cancel, arc_canremarks, arc_canuscode) FROM advance WHERE ar_slno = @p0", serial))
        Assert.Contains("Advance already cancelled. Cannot edit", Change("E", "txtCashAmt=900"))
        Assert.Contains("Advance already cancelled'", Change("D"))
        Assert.Equal("Cancelled", screen.Shown("lblCancel"))
        Assert.Matches("<button id=""btSave""[^>]* disabled=""disabled""", screen.Html)
    End Sub

    <Fact>
    Public Sub AnAdvanceWithARefundIsNotEdited()
        ' A settled amount alone, with no refund, is enough to block the edit.
        Site.Sql("UPDATE advance SET ard_settled = 100 WHERE ar_slno = @p0", serial)
        Assert.Contains("Refund/settlement found against advance", Change("E", "txtCashAmt=900"))
        Assert.Equal("700.00", Site.Sql("SELECT arn_amount::text FROM advance WHERE ar_slno = @p0", serial))
    End Sub

    <Theory>
    <InlineData("E", "Cannot edit. Cash close is done")>
    <InlineData("D", "Cancel not possible. Cash close is done")>
    Public Sub AnAdvanceAfterItsCashCloseIsNotChanged(ByVal mode As String, ByVal message As String)
        ' A close for OP on counter OPC1 by user CASH1, stamped now, falls after the advance's
        ' date, so the day-close count sees it for both edit and cancel.
        Site.Sql("INSERT INTO cash_close VALUES ('OP', 'OPC1', 'CASH1', now())")
        Try
            Assert.Contains(message, Change(mode, "txtCashAmt=900"))
            Assert.Equal("700.00|", Site.Sql("SELECT concat_ws('|', arn_amount, coalesce(arc_cancel, '')) FROM advance WHERE ar_slno = @p0", serial))
        Finally
            Site.Sql("DELETE FROM cash_close")
        End Try
    End Sub

End Class
