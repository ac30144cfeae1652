Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Has no members, so passing it sets no filter on HospitalBLL.Retrieve.
    ''' </summary>
    Public Class Criteria
    End Class

    Public Class HospitalDto
        ''' <summary>
        ''' Filled from hospital.mhn_decimal by HospitalBLL.Retrieve.
        ''' </summary>
        Public Property HospitalDecimal As Integer
    End Class

    Public Class HospitalSettingsDto
        Public Property WebImagePath As String
    End Class

    Public Class UserRightsDto
        ''' <summary>
        ''' All three flags stay False unless UserProfileDAL finds a rights row, so a user with no
        ''' row has no rights.
        ''' </summary>
        Public Property Add As Boolean
        Public Property Edit As Boolean
        Public Property Delete As Boolean
    End Class

    ''' <summary>
    ''' SaveAdvanceEntry maps these properties by position onto advance columns; not every property
    ''' is written in every mode, and names don't always match the column, for example AdvReciept
    ''' goes to opc_cardappcode and CCAuthCode to arc_ccauthcode.
    ''' </summary>
    Public Class OPAdvanceDto
        ''' <summary>
        ''' Key of the advance row: written on save and used in the WHERE of edit and cancel.
        ''' </summary>
        Public Property SLNO As String
        Public Property MH_CODE As String
        Public Property PT_NO As String
        Public Property AdvNO As String
        Public Property AdvDate As Date
        Public Property FinYear As String
        Public Property AdvType As String
        Public Property TotAdvAmount As Decimal
        Public Property CashAmount As Decimal
        Public Property CheqAmount As Decimal
        Public Property CardAmount As Decimal
        Public Property AdvRefund As Decimal
        Public Property ARD_SETTLED As Decimal
        Public Property CheqNo As String
        ''' <summary>
        ''' Left at Date.MinValue, this and CardExpDate are stored as NULL.
        ''' </summary>
        Public Property CheqDate As Date
        Public Property Chqref As String
        Public Property Opc_Banktranstype As String
        Public Property Bp_Code As String
        Public Property Bkc_Code As String
        Public Property Bank As String
        Public Property CardNo As String
        Public Property CardName As String
        Public Property AdvReciept As String
        Public Property CardExpDate As Date
        Public Property ARC_SWBKCODE As String
        Public Property Sw_Code As String
        Public Property AdvDescription As String
        Public Property US_CODE As String
        Public Property CN_CODE As String
        Public Property BL_CODE As String
        Public Property OU_CODE As String
        Public Property OPC_IPCNCODE As String
        Public Property OPC_BLCNCODE As String
        Public Property OPC_PHCNCODE As String
        Public Property Ip_No As String
        Public Property OPC_OP As String
        Public Property OPC_IP As String
        Public Property OPC_BILL As String
        Public Property OPC_PHARM As String
        Public Property Opc_Other As String
        Public Property CCAuthCode As String
        ''' <summary>
        ''' Written only by a cancel, together with ARC_CANREMARKS and ARC_CANUSCODE; once set, the
        ''' advance can no longer be updated.
        ''' </summary>
        Public Property Cancel As String
        Public Property ARC_CANREMARKS As String
        Public Property ARC_CANUSCODE As String
    End Class

    ''' <summary>
    ''' Written to applog by SaveAdvanceEntry on edit and cancel; the transaction history lists an
    ''' entry only when APC_DOCNO holds the advance number, apc_mhcode its hospital code and
    ''' APC_TYPE is 'ADVANCE'.
    ''' </summary>
    Public Class ApplogDto
        Public Property APC_MODULE As String
        Public Property APC_DOCNO As String
        Public Property APD_DOCDATE As Date
        Public Property APC_TYPE As String
        Public Property APC_BEFORE As String
        Public Property APC_ACTION As String
        Public Property APC_AFTER As String
        Public Property PT_NO As String
        Public Property US_CODE As String
        Public Property APC_REASON As String
        Public Property CREATED_US_CODE As String
        Public Property apc_mhcode As String
        ''' <summary>
        ''' Also copied into the advance row as arc_machine when a new advance is saved, as is
        ''' APC_MODULEFROM into arc_modulefrom.
        ''' </summary>
        Public Property APC_MACHINE As String
        Public Property APC_OSUSER As String
        Public Property APC_MODULEFROM As String
    End Class

End Namespace
