Namespace Cylaza.Sysatro.CAS.Domain

    'The outpatient consultation, stored in the table of OpConsult.sql.
    Public Class OpConsultBLL

        ''' <summary>
        ''' The three keys are always copied into the result, and OpnKey and SpecialComments are
        ''' filled only from the first matching row; with no match OpnKey stays 0 and the comment
        ''' stays empty.
        ''' </summary>
        Public Function GetOpConsultation(ByVal sVisitSlNo As String, ByVal sPatientNo As String, ByVal sDoctorCode As String, ByVal sFlag As String) As OpConsultDto
            Dim oDtoOpConsult As New OpConsultDto With {.VisitSlNo = sVisitSlNo, .PatientNo = sPatientNo, .DoctorCode = sDoctorCode}
            Dim dt As DataTable = Query("SELECT opn_key, special_comments FROM op_consult WHERE visit_sl_no = @p0 AND patient_no = @p1 AND doctor_code = @p2", sVisitSlNo, sPatientNo, sDoctorCode)
            If dt.Rows.Count > 0 Then
                oDtoOpConsult.OpnKey = dt.Rows(0)("opn_key")
                ' A NULL comment in the database becomes an empty string, so callers never receive
                ' DBNull.
                oDtoOpConsult.SpecialComments = If(TypeOf dt.Rows(0)("special_comments") Is DBNull, "", dt.Rows(0)("special_comments"))
            End If
            Return oDtoOpConsult
        End Function

        ''' <summary>
        ''' The generated key comes back through RETURNING and is written onto the same DTO that is
        ''' returned. special_comments is not inserted here, so storing the text takes a later
        ''' Update.
        ''' </summary>
        Public Function Save(ByVal oDtoOpConsult As OpConsultDto) As OpConsultDto
            oDtoOpConsult.OpnKey = Query("INSERT INTO op_consult (visit_sl_no, patient_no, doctor_code, visit_date, user_code) VALUES (@p0, @p1, @p2, @p3, @p4) RETURNING opn_key",
                oDtoOpConsult.VisitSlNo, oDtoOpConsult.PatientNo, oDtoOpConsult.DoctorCode, oDtoOpConsult.VisitDate, oDtoOpConsult.UserCode).Rows(0)(0)
            Return oDtoOpConsult
        End Function

        Public Sub Update(ByVal oDtoOpConsult As OpConsultDto)
            ' Only OpnKey selects the row, so the DTO needs a key from GetOpConsultation or Save;
            ' a key that matches no row changes nothing and raises no error.
            Query("UPDATE op_consult SET special_comments = @p0 WHERE opn_key = @p1", oDtoOpConsult.SpecialComments, oDtoOpConsult.OpnKey)
        End Sub

        'False once the rest of the hospital system has closed the consultation.
        Public Function IsEditable(ByVal sVisitNo As String, ByVal sPtNo As String, ByVal sDoCode As String) As Boolean
            ' The result is True when no closed row exists, and that includes no row at all, so a
            ' consultation not yet saved counts as editable.
            Return Query("SELECT 1 FROM op_consult WHERE visit_sl_no = @p0 AND patient_no = @p1 AND doctor_code = @p2 AND closed", sVisitNo, sPtNo, sDoCode).Rows.Count = 0
        End Function

        Private Function Query(ByVal sSql As String, ByVal ParamArray oValues() As Object) As DataTable
            Dim dt As New DataTable
            Using cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
                Dim cmd As New NpgsqlCommand(sSql, cn)
                For i As Integer = 0 To oValues.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, oValues(i))
                Next
                Dim da As New NpgsqlDataAdapter(cmd)
                ' Fill opens the connection, runs the statement, INSERT and UPDATE included, and
                ' loads any rows it returns into dt.
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class

End Namespace
