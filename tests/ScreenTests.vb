''' <summary>
''' Checks the page as first opened: the next advance number, today's date, the three drop-down
''' lists with their placeholder, the hidden settings fields and the save button. The button is
''' shown or hidden by the user's add right, which one test revokes and then restores in Finally.
''' </summary>
Public Class ScreenTests

    <Fact>
    Public Sub OpensWithItsListsSettingsAndRights()
        Dim screen As New Site
        Dim html As String = screen.Open("?Module=OP")
        ' The counter is the highest ar_no plus one, or 1 when the advance table is empty.
        Assert.Equal(Site.Sql("SELECT coalesce(max(ar_no::int), 0) + 1 FROM advance").ToString(), screen.Shown("advno"))
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), screen.Shown("advdate"))
        For Each list As String In {"ddlBankpymt", "ddlSwipe", "DdlAuthority"}
            ' Each list must begin with a "--Select--" option of value 0, followed by at least one
            ' real option.
            Assert.Matches("<select name=""" & list & """[^>]*>\s*<option (?:selected=""selected"" )?value=""0"">--Select--</option>\s*<option value=", html)
        Next
        Assert.Contains("<option value=""B,BP1"">Cheque (own bank)</option>", html)
        Assert.Contains("<option value=""BK2,SW2"">Counter 2 POS</option>", html)
        Assert.Contains("<option value=""DA1"">Medical Superintendent</option>", html)
        Assert.Equal("SW2", screen.Shown("hfswaipeMachineCode"))
        ' The financial year starts in April, so for two-digit year 26 the page shows "2627" from
        ' April onward and "2526" before April.
        Assert.Equal((Date.Today.Year Mod 100 - If(Date.Today.Month < 4, 1, 0)).ToString() & (Date.Today.Year Mod 100 + If(Date.Today.Month < 4, 0, 1)).ToString(), screen.Shown("hdnFinYear"))
        Assert.Equal("2", screen.Shown("hidDecimal"))
        Assert.Equal("Y", screen.Shown("hdncardno"))
        Assert.Equal("", screen.Shown("hdncardname"))
        Assert.Contains("id=""btSave""", html)
    End Sub

    <Fact>
    Public Sub SaveIsHiddenFromAUserWithoutTheAddRight()
        ' This removes the add right from every user row, so it is granted back in Finally.
        Site.Sql("UPDATE user_rights SET ur_add = false")
        Try
            Assert.DoesNotContain("id=""btSave""", New Site().Open("?Module=OP"))
        Finally
            Site.Sql("UPDATE user_rights SET ur_add = true")
        End Try
    End Sub

End Class
