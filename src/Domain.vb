Imports System.Configuration
Imports Mono.Data.Sqlite
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Every BLL query goes through this module: each call opens its own connection from the Portal
    ''' connection string, and the Using block closes both the command and the connection when it
    ''' exits.
    ''' </summary>
    Friend Module Db
        ' Runs the query with the criteria as its WHERE clause, one parameter per value.
        Function Fill(ByVal sql As String, ByVal criteria As Criteria, Optional ByVal orderBy As String = "") As DataTable
            Using cn As New SqliteConnection(ConfigurationManager.ConnectionStrings("Portal").ConnectionString), cmd As SqliteCommand = cn.CreateCommand()
                For i As Integer = 0 To criteria.Conditions.Count - 1
                    Dim c As Object() = criteria.Conditions(i)
                    ' Field and operator are written into the SQL text, but each value becomes a
                    ' numbered parameter. For example, conditions (A,=,x,AND) and (B,>=,y,OR) give
                    ' " WHERE A = @p0 OR B >= @p1". The first condition's join word is never used,
                    ' and empty criteria leave the query without a WHERE clause, so every row is
                    ' returned.
                    sql &= If(i = 0, " WHERE ", " " & c(3) & " ") & c(0) & " " & c(1) & " @p" & i
                    ' Each parameter name reuses the loop index, so it matches the placeholder
                    ' written into the clause just above.
                    cmd.Parameters.AddWithValue("@p" & i, c(2))
                Next
                ' The order clause is appended as given, so callers include its leading space, as
                ' the payment history query does with " ORDER BY".
                cmd.CommandText = sql & orderBy
                Dim dt As New DataTable
                cn.Open()
                ' Load reads every row before the Using block disposes the connection, so the
                ' returned table no longer depends on it.
                dt.Load(cmd.ExecuteReader())
                Return dt
            End Using
        End Function
    End Module

    Public Class HospitalBLL
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            ' Criteria fields are placed unqualified into a single-table query, so they must be
            ' column names of Hospital.
            Return Fill("SELECT HospitalCode, CentralHospital FROM Hospital", criteria).AsEnumerable().Select(Function(r) New HospitalDto With {.HospitalCode = r("HospitalCode"), .CentralHospital = r("CentralHospital")}).ToList()
        End Function
    End Class

    Public Class MultiHospitalBLL
        Public Function RetrieveAsDt(ByVal criteria As Criteria) As DataTable
            Return Fill("SELECT MH_Code, MultiHospitalName FROM MultiHospital", criteria)
        End Function
    End Class

    Public Class PortalUserBLL
        Public Function GetLinkedPatients(ByVal portalUserCode As String) As DataTable
            Dim criteria As New Criteria
            ' An empty join word becomes AND. The column has no table prefix, so it must resolve
            ' unambiguously across the two joined tables.
            criteria.Add("PPC_USERCODE", "=", portalUserCode, "")
            ' Inner join: a link whose PT_NO has no Patient row is left out. PPN_ACTIVE is
            ' returned but not filtered on here.
            Return Fill("SELECT pp.PT_NO, p.PTC_PTNAME AS PatientName, pp.PPN_ACTIVE FROM PortalPatient pp JOIN Patient p ON p.PT_NO = pp.PT_NO", criteria)
        End Function
    End Class

    Public Class OnlinePaymentBLL
        ' Status is "All", "Success" (status S) or "Failed" (any other status); an empty patient no or type takes all.
        Public Function GetPaymentHistory(ByVal portalUserCode As String, ByVal patientNo As String, ByVal hospitalCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal transType As String, ByVal status As String) As DataTable
            Dim criteria As New Criteria
            ' User and hospital are always filtered, so one call never mixes hospitals.
            criteria.Add("o.OPC_USERCODE", "=", portalUserCode, "")
            criteria.Add("o.MH_CODE", "=", hospitalCode, "")
            ' date() drops the time part of OPD_DATE and the bounds are yyyy-MM-dd text, so both
            ' ends are inclusive. A payment at 23:59 on toDate still matches.
            criteria.Add("date(o.OPD_DATE)", ">=", fromDate.ToString("yyyy-MM-dd"), "")
            criteria.Add("date(o.OPD_DATE)", "<=", toDate.ToString("yyyy-MM-dd"), "")
            If patientNo <> "" Then criteria.Add("o.PT_NO", "=", patientNo, "")
            If transType <> "" Then criteria.Add("o.OPC_TRANSTYPE", "=", transType, "")
            If status = "Success" Then criteria.Add("o.OPC_PAYMENTSTATUS", "=", "S", "")
            ' IFNULL makes a NULL status count as failed, because NULL <> 'S' is not true in SQL.
            ' "All" or any other status text adds no condition.
            If status = "Failed" Then criteria.Add("IFNULL(o.OPC_PAYMENTSTATUS, '')", "<>", "S", "")
            ' LEFT JOIN keeps payments with no matching patient; their name comes back as NULL.
            ' Rows are returned newest first.
            Return Fill("SELECT o.*, p.PTC_PTNAME FROM OnlinePayment o LEFT JOIN Patient p ON p.PT_NO = o.PT_NO", criteria, " ORDER BY o.OPD_DATE DESC")
        End Function
    End Class

End Namespace
