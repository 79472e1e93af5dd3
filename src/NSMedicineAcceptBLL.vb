Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' This holds the logic of the medicine requests that nursing stations raise and the pharmacy
    ''' bills against.
    ''' </summary>
    Public Class NSMedicineAcceptBLL

        ''' <summary>
        ''' This returns one row per requested item and bill batch, with each filter that is given.
        ''' Date.MinValue is no bound and the To date takes in its whole day. "Billed" keeps the billed
        ''' lines and dates them on the bill; "Requested" keeps every item and dates it on the request.
        ''' Status 1 keeps the items not yet accepted. Rows of one item, patient and bill come together.
        ''' </summary>
        Public Function GetResults(ByVal PatientNo As String, ByVal PatientName As String, ByVal SearchType As String,
                                   ByVal FromDate As Date, ByVal ToDate As Date, ByVal NursingStation As String,
                                   ByVal UserCode As String, ByVal Status As String) As DataTable
            Dim dt As New DataTable
            Dim sDateColumn As String = If(SearchType = "Billed", "b.bill_date", "r.req_date")
            Dim sSql As New Text.StringBuilder(
                "SELECT r.req_no, r.req_date, r.pt_no, p.pt_name, r.it_code, i.it_name, r.req_qty, b.bill_qty, b.bmc_slno," &
                " b.bill_date, r.ns_code, r.user_code, CASE WHEN b.accepted THEN 'Accepted' ELSE 'Pending' END AS req_status" &
                " FROM ns_med_request r JOIN patient p ON p.pt_no = r.pt_no JOIN item i ON i.it_code = r.it_code" &
                " LEFT JOIN ph_bill_line b ON b.req_no = r.req_no AND b.it_code = r.it_code WHERE TRUE")
            Using oConn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("HIS").ConnectionString),
                  oCmd As New NpgsqlCommand("", oConn)
                If PatientNo <> "" Then AddFilter(oCmd, sSql, "r.pt_no = @pt_no", "pt_no", PatientNo)
                ' The page doubles each ' in the name, as for SQL text; a parameter takes it plain.
                If PatientName <> "" Then AddFilter(oCmd, sSql, "strpos(lower(p.pt_name), lower(@pt_name)) > 0", "pt_name", PatientName.Replace("''", "'"))
                If NursingStation <> "" Then AddFilter(oCmd, sSql, "r.ns_code = @ns_code", "ns_code", NursingStation)
                If UserCode <> "" Then AddFilter(oCmd, sSql, "r.user_code = @user_code", "user_code", UserCode)
                If FromDate <> Date.MinValue Then AddFilter(oCmd, sSql, sDateColumn & " >= @from_date", "from_date", FromDate)
                If ToDate <> Date.MinValue Then AddFilter(oCmd, sSql, sDateColumn & " < @to_date", "to_date", ToDate.AddDays(1))
                If SearchType = "Billed" Then sSql.Append(" AND b.bmc_slno IS NOT NULL")
                If Status = "1" Then sSql.Append(" AND NOT COALESCE(b.accepted, FALSE)")
                sSql.Append(" ORDER BY r.pt_no, r.req_no, r.it_code, b.bmc_slno, b.batch_no")
                oCmd.CommandText = sSql.ToString
                Using oAdapter As New NpgsqlDataAdapter(oCmd)
                    oAdapter.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        Private Sub AddFilter(ByVal oCmd As NpgsqlCommand, ByVal sSql As Text.StringBuilder, ByVal Condition As String,
                              ByVal ParameterName As String, ByVal Value As Object)
            sSql.Append(" AND " & Condition)
            oCmd.Parameters.AddWithValue(ParameterName, Value)
        End Sub
    End Class
End Namespace
