Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' This holds the outpatient consultation logic.
    ''' </summary>
    Public Class OpConsultBLL

        ''' <summary>
        ''' This tells whether the consultation of that visit, patient and doctor is still open.
        ''' </summary>
        Public Function IsEditable(ByVal VisitNo As String, ByVal PatientNo As String, ByVal DoctorCode As String) As Boolean
            Using oConn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("HIS").ConnectionString),
                  oCmd As New NpgsqlCommand("SELECT COUNT(*) FROM op_consult WHERE visit_no = @visit_no AND pt_no = @pt_no" &
                                            " AND do_code = @do_code AND NOT closed", oConn)
                oCmd.Parameters.AddWithValue("visit_no", VisitNo)
                oCmd.Parameters.AddWithValue("pt_no", PatientNo)
                oCmd.Parameters.AddWithValue("do_code", DoctorCode)
                oConn.Open()
                Return CLng(oCmd.ExecuteScalar()) > 0
            End Using
        End Function
    End Class
End Namespace
