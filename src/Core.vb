Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Commands on the database that web.config's connection string "CAS" names
    ''' </summary>
    Friend Module Database

        Function Connect() As NpgsqlConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
        End Function

        Function Command(ByVal con As NpgsqlConnection, ByVal strSql As String, ByVal ParamArray values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(strSql, con)
            For Each value As Object In values
                cmd.Parameters.AddWithValue(If(value, DBNull.Value))
            Next
            Return cmd
        End Function

        Function Query(ByVal strSql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dtDataTable As New DataTable
            Using con As NpgsqlConnection = Connect(), adapter As New NpgsqlDataAdapter(Command(con, strSql, values))
                adapter.Fill(dtDataTable)
            End Using
            Return dtDataTable
        End Function

    End Module

    Public Class OpConsultBLL

        ''' <summary>
        ''' The consultation of a visit, patient and doctor, or Nothing where there is none
        ''' </summary>
        Public Function GetOpConsultation(ByVal strVisitNo As String, ByVal strPatientNo As String, ByVal strDoctorCode As String, ByVal strFlag As String) As OpConsultDto
            Dim dtDataTable As DataTable = Query("SELECT opn_key FROM op_consultation WHERE visit_no = $1 AND pt_no = $2 AND do_code = $3", strVisitNo, strPatientNo, strDoctorCode)
            If dtDataTable.Rows.Count = 0 Then Return Nothing
            Return New OpConsultDto With {.OpnKey = CLng(dtDataTable.Rows(0)("opn_key"))}
        End Function

    End Class

    Public Class PrescriptionBLL

        ''' <summary>
        ''' ER medicines of a consultation: strPending "Y" those not given yet, "N" those given
        ''' </summary>
        Public Function LoadGivenERMedication(ByVal lngOpnKey As Long, ByVal strPending As String, ByVal strOption1 As String, ByVal strOption2 As String) As DataTable
            Return Query("SELECT sl_no AS ""SlNo"", medicine AS ""Medicine"", to_char(given_time, 'DD/MM/YYYY HH12:MI AM') AS ""GivenTime""," &
                         " given_by AS ""GivenBY"", checked_by AS ""CheckedBy"" FROM er_medication" &
                         " WHERE opn_key = $1 AND (given_time IS NULL) = ($2 = 'Y') ORDER BY sl_no", lngOpnKey, strPending)
        End Function

        ''' <summary>
        ''' Stores given time, given by, checked by and user code of each row in one transaction
        ''' </summary>
        Public Sub SaveERGivenMedication(ByVal objERMedicationList As List(Of ERMedicationDto), ByVal strOption As String)
            Using con As NpgsqlConnection = Connect()
                con.Open()
                Using tx As NpgsqlTransaction = con.BeginTransaction()
                    For Each objDto As ERMedicationDto In objERMedicationList
                        Command(con, "UPDATE er_medication SET given_time = $1, given_by = $2, checked_by = $3, us_code = $4 WHERE sl_no = $5 AND opn_key = $6",
                                If(objDto.GivenTime = Nothing, Nothing, CObj(objDto.GivenTime)), objDto.GivenBY, objDto.CheckedBy, objDto.USCode, objDto.SlNo, objDto.OpnKey).ExecuteNonQuery()
                    Next
                    tx.Commit()
                End Using
            End Using
        End Sub

    End Class

    Public Class UserProfileBLL

        ''' <summary>
        ''' Runs a condition on the user profiles (aliased A)
        ''' </summary>
        Public Function GetDatatable(ByVal strCondition As String) As DataTable
            Return Query("SELECT A.us_short_name AS ""UserShortName"" FROM user_profile A WHERE " & strCondition)
        End Function

    End Class

    Public Class GenFunction

        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strOption1 As String, ByVal strOption2 As String)
            IO.File.AppendAllText(Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile")),
                                  Date.Now.ToString("yyyy-MM-dd HH:mm:ss ") & strMessage & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Runs the script in the browser after a full or partial postback, each call under its own key
        ''' </summary>
        Public Sub RunScript(ByVal objPage As Page, ByVal strScript As String, ByVal blnOption As Boolean)
            ScriptManager.RegisterStartupScript(objPage, objPage.GetType(), Guid.NewGuid().ToString(), strScript, True)
        End Sub

        Public Sub ConvertToDate(ByVal strText As String, ByRef dtValue As Date, ByVal strFormat As String)
            dtValue = Date.ParseExact(strText, strFormat, Globalization.CultureInfo.InvariantCulture)
        End Sub

    End Class

End Namespace
