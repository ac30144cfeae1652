''' <summary>
''' Checks the transaction history button: it lists every advance of a patient in serial order with
''' formatted amounts, and warns when no patient is selected.
''' </summary>
Public Class HistoryTests

    <Fact>
    Public Sub TheButtonListsAllThePatientsAdvances()
        ' A time-based ten-character number gives a new patient each run, so only the three
        ' advances saved here are listed.
        Dim ptno As String = "09" & Date.Now.ToString("HHmmssff")
        Site.Sql("INSERT INTO patient (pt_no, mh_code, sac_alias, ptc_ptname, ptc_sex) VALUES (@p0, '01', 'MR', 'History Test', 'M')", ptno)
        Dim screen As New Site
        Dim serials As String() = {screen.SaveCash(ptno, "100"), screen.SaveCash(ptno, "200.5"), screen.SaveCash(ptno, "300")}
        Assert.Contains("$('#btnTransHistory').attr('style','height: 30px;')", screen.Open("?Module=OP&arslno=" & serials(0)))
        screen.Post("btnTransHistory")
        Assert.Contains("ShowTransHistoryDialog();", screen.Html)
        Assert.Equal(serials, Regex.Matches(screen.Html, "imgExpandHistory"" [^>]*data-arslno='(\d+)'").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray())
        ' 200.5 is shown with two decimals and followed by a refund of 0.00.
        Assert.Matches("200\.50\s*</td>\s*<td style=""text-align: right;"">\s*0\.00", screen.Html)
    End Sub

    <Fact>
    Public Sub WithoutAPatientTheButtonWarns()
        Dim screen As New Site
        screen.Open("?Module=OP")
        Assert.Contains("ShowError('Warning','Select patient')", screen.Post("btnTransHistory"))
    End Sub

End Class
