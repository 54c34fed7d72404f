Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' In-patient discharge requests and the times of their discharge steps, from the
    ''' discharge_request table.
    ''' </summary>
    Public Class IPAdmissionBLL

        ''' <summary>
        ''' The discharge requests of hospital vHoCode made on the day of vDate, one row a request,
        ''' each step column NULL while that step is pending.
        ''' </summary>
        Public Function GetDischargeStatus(ByVal vHoCode As String, ByVal vDate As Date) As DataTable
            Dim dt As New DataTable()
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Dim cmd As New NpgsqlCommand("SELECT * FROM discharge_request WHERE ho_code = @hocode AND req_date >= @fromdate AND req_date < @todate", con)
                cmd.Parameters.AddWithValue("hocode", vHoCode)
                cmd.Parameters.AddWithValue("fromdate", vDate.Date)
                cmd.Parameters.AddWithValue("todate", vDate.Date.AddDays(1))
                Dim da As New NpgsqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class
End Namespace
