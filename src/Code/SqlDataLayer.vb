Namespace Cylaza.Mediware.CAS.SqlDataLayer

    ' Runs SQL on the database of the "Hospital" connection string; values are passed as @p0, @p1, ...
    Public Class SqlHelper

        Public Shared Function Connect() As NpgsqlConnection
            ' Every call makes and opens its own connection; the caller owns it and must dispose
            ' it.
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Hospital").ConnectionString)
            con.Open()
            Return con
        End Function

        Public Shared Function Command(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                ' Parameter names p0, p1, ... match the @p placeholders by index, and Nothing is
                ' sent as DBNull, that is SQL NULL.
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Shared Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Connect()
                ' The connection is disposed once the table is filled, so separate GetTable calls
                ' never share a transaction.
                Call New NpgsqlDataAdapter(Command(con, sql, values)).Fill(dt)
            End Using
            Return dt
        End Function

        Public Shared Function GetValue(ByVal sql As String, ByVal ParamArray values() As Object) As String
            Using con As NpgsqlConnection = Connect()
                ' Only the first column of the first row is kept; no row or a NULL gives "", and
                ' numbers and dates are formatted with the current culture.
                Return Convert.ToString(Command(con, sql, values).ExecuteScalar())
            End Using
        End Function

    End Class

    Public Class OPBillDAL
        Public Function GetLabOutlet(ByVal hocode As String) As DataTable
            ' Lab outlets of the hospital, with the code renamed opc_oucode.
            Return SqlHelper.GetTable("SELECT ou_code AS opc_oucode FROM outlet WHERE mh_code = @p0 AND ouc_type = 'LAB'", hocode)
        End Function
    End Class

    Public Class UserProfileDAL
        Public Function GetUserRightsByUniqueid(ByVal usercode As String, ByVal moduleName As String, ByVal uniqueId As String, ByVal hocode As String) As UserRightsDto
            Dim rights As New UserRightsDto
            Dim dt As DataTable = SqlHelper.GetTable("SELECT ur_add, ur_edit, ur_delete FROM user_rights WHERE us_code = @p0 AND ur_module = @p1 AND cmenu_uniqueid = @p2 AND mh_code = @p3", usercode, moduleName, uniqueId, hocode)
            ' With no rights row every flag stays False; with several, the first row returned is
            ' used.
            If dt.Rows.Count > 0 Then
                rights.Add = dt.Rows(0)("ur_add")
                rights.Edit = dt.Rows(0)("ur_edit")
                rights.Delete = dt.Rows(0)("ur_delete")
            End If
            Return rights
        End Function
    End Class

End Namespace
