''' <summary>
''' Checks the GetPatient page method on the OP screen: a short typed id comes back as the full
''' ten-digit number with name, age, address, photo and any open admission, while unknown, deceased
''' and blocked patients answer ptno "0" with a message and no details. A block that only warns
''' still selects the patient, and returning from the patient search looks the patient up.
''' </summary>
Public Class PatientTests

    Private Shared Function Lookup(ByVal ptno As String) As Dictionary(Of String, Object)
        Dim screen As New Site
        screen.Open("?Module=OP")
        Return screen.PageMethod("GetPatient", "{paramData: {ptno: '" & ptno & "', hocode: '01'}}")
    End Function

    <Fact>
    Public Sub ATypedIdShowsThePatient()
        Dim patient As Dictionary(Of String, Object) = Lookup("101")
        Assert.Equal("0000000101", patient("ptno"))
        ' An empty IpNo means this patient has no open admission.
        Assert.Equal("Arun Kumar|Male|45Y 2M |9847000101|", String.Join("|", patient("name"), patient("gender"), patient("age"), patient("mobile"), patient("IpNo")))
        Assert.Matches("^12 Lake Road,\s+Kochi$", patient("address"))
        ' The photo path ends in the PatientPhoto folder with the stored image name.
        Assert.EndsWith("PatientPhoto\p101.png", patient("photo"))
        Assert.Equal("", patient("PMsg"))
    End Sub

    <Fact>
    Public Sub AnAdmittedPatientCarriesTheIpNumber()
        Assert.Equal("IP26000001", Lookup("103")("IpNo"))
    End Sub

    <Theory>
    <InlineData("999", "")>
    <InlineData("104", "Patient expired.")>
    <InlineData("105", "Patient blocked. Unpaid dues of earlier bill")>
    Public Sub ARefusedPatientIsNotSelected(ByVal ptno As String, ByVal message As String)
        Dim patient As Dictionary(Of String, Object) = Lookup(ptno)
        Assert.Equal("0", patient("ptno"))
        Assert.Equal(message, patient("PMsg"))
        Assert.False(patient.ContainsKey("name"))
    End Sub

    <Fact>
    Public Sub AWarningOnlyBlockSelectsThePatientWithTheWarning()
        Dim patient As Dictionary(Of String, Object) = Lookup("106")
        Assert.Equal("0000000106", patient("ptno"))
        Assert.Equal("Verify identity before billing", patient("PMsg"))
    End Sub

    <Fact>
    Public Sub BackFromPatientSearchThePatientIsLookedUp()
        Dim screen As New Site
        Assert.Contains("Patientinfo();", screen.Open("?Module=OP&from=Patientsearch&ptno=0000000102"))
        Assert.Equal("0000000102", screen.Shown("txtPatientID"))
    End Sub

End Class
