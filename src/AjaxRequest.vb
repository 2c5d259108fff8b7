Imports MySqlConnector
Imports Newtonsoft.Json

''' <summary>
''' Answers the requests of the EMR pages' scripts. ReqType=EMR_AntenatalSummary gives the
''' antenatal summary of patient ptno with doctor DoCode as JSON: the doctor's name, the
''' patient's allergies and the visits, newest first, narrowed to one visit by OPN_KEY or to the
''' period from fromdate to todate (yyyy-MM-dd, both days included).
''' </summary>
Public Class AjaxRequest
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Request As HttpRequest = context.Request
        If Request("ReqType") <> "EMR_AntenatalSummary" Then
            context.Response.StatusCode = 400
            Return
        End If
        ' The page's script names the patient ptno, PTNO or PT_NO.
        Dim ptno As String = If(Request("ptno"), Request("PT_NO"))
        Using connection As New MySqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            connection.Open()
            Dim command As MySqlCommand = connection.CreateCommand()
            For Each name As String In {"ptno", "DoCode", "OPN_KEY", "fromdate", "todate"}
                Dim value As String = If(name = "ptno", ptno, Request(name))
                command.Parameters.AddWithValue("@" & name, If(String.IsNullOrEmpty(value), DBNull.Value, CObj(value)))
            Next
            command.CommandText = "SELECT do_name FROM doctor WHERE do_code = @DoCode"
            Dim doctor As Object = command.ExecuteScalar()
            command.CommandText = "SELECT allergy FROM allergy WHERE pt_no = @ptno ORDER BY allergy"
            Dim allergies As New List(Of String)
            Using reader As MySqlDataReader = command.ExecuteReader()
                While reader.Read()
                    allergies.Add(reader.GetString(0))
                End While
            End Using
            command.CommandText = "SELECT opn_key AS OpnKey, DATE_FORMAT(visit_date, '%Y-%m-%d') AS VisitDate," &
                " gestation_weeks AS GestationWeeks, weight_kg AS WeightKg, blood_pressure AS BloodPressure," &
                " fetal_heart_rate AS FetalHeartRate, remarks AS Remarks FROM antenatal_visit" &
                " WHERE pt_no = @ptno AND do_code = @DoCode AND (@OPN_KEY IS NULL OR opn_key = @OPN_KEY)" &
                " AND (@fromdate IS NULL OR visit_date >= @fromdate) AND (@todate IS NULL OR visit_date <= @todate)" &
                " ORDER BY visit_date DESC, opn_key DESC"
            Dim visits As New DataTable()
            visits.Load(command.ExecuteReader())
            context.Response.ContentType = "application/json"
            context.Response.Write(JsonConvert.SerializeObject(New With {.Doctor = doctor, .Allergies = allergies, .Visits = visits}))
        End Using
    End Sub
End Class
