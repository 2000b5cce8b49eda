Imports System.Configuration
Imports Npgsql
Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Reads and upserts rows of central_line_patients through Npgsql, opening a new connection for
    ''' each call.
    ''' </summary>
    Public Class CentralLinePatientsBLL

        ''' <summary>
        ''' Read when an instance is built, so a missing "CAS" connection string fails at
        ''' construction, not at the first query.
        ''' </summary>
        Private ReadOnly _connectionString As String = ConfigurationManager.ConnectionStrings("CAS").ConnectionString

        ''' <summary>
        ''' Returns one patient's entries for one admission and caller in serial_no order; with no
        ''' match it returns an empty table that still has the selected columns.
        ''' </summary>
        Public Function LoadCentralLinePatientDetails(ByVal ptNo As String, ByVal ipNo As String, ByVal callFrom As String) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(_connectionString)
                con.Open()
                ' The aliases are quoted so PostgreSQL keeps their case. Only the removal date is
                ' turned into text, in the same layout as "dd/MM/yyyy hh:mm:ss tt", so 10 Dec 2026
                ' 09:00 reads "10/12/2026 09:00:00 AM". A NULL becomes '', so an empty string
                ' means the line was not removed.
                Using cmd As New NpgsqlCommand("SELECT serial_no AS ""ItemSlno"", insert_date AS ""InsertDate"", " &
                                               "COALESCE(to_char(removal_date, 'DD/MM/YYYY HH12:MI:SS AM'), '') AS ""RemovalDate"", cancelled AS ""Cancelled"" " &
                                               "FROM central_line_patients WHERE pt_no = @PtNo AND ip_no = @IpNo AND call_from = @CallFrom ORDER BY serial_no", con)
                    cmd.Parameters.AddWithValue("@PtNo", ptNo)
                    cmd.Parameters.AddWithValue("@IpNo", ipNo)
                    cmd.Parameters.AddWithValue("@CallFrom", callFrom)
                    dt.Load(cmd.ExecuteReader())
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' The header gives the patient, admission, caller and codes written on every row, and each
        ''' entry gives a serial number and dates. Rows are matched on (pt_no, ip_no, call_from,
        ''' serial_no), so saving a serial that already exists updates its dates and codes instead
        ''' of adding a row. Stored rows missing from entries are left alone, and an empty list
        ''' commits nothing and returns True.
        ''' </summary>
        Public Function SaveCentralLinePatientDetails(ByVal header As CentralLinePatientsDto, ByVal entries As List(Of CentralLinePatientsDto)) As Boolean
            Try
                Using con As New NpgsqlConnection(_connectionString)
                    con.Open()
                    ' All inserts share this transaction, so a failure partway leaves none of this
                    ' call's rows saved.
                    Using tran As NpgsqlTransaction = con.BeginTransaction()
                        For Each entry As CentralLinePatientsDto In entries
                            Using cmd As New NpgsqlCommand("INSERT INTO central_line_patients (pt_no, ip_no, call_from, serial_no, insert_date, removal_date, mh_code, us_code, do_code) " &
                                                           "VALUES (@PtNo, @IpNo, @CallFrom, @SerialNo, @InsertDate, @RemoveDate, @MhCode, @UsCode, @DoCode) " &
                                                           "ON CONFLICT (pt_no, ip_no, call_from, serial_no) DO UPDATE SET insert_date = EXCLUDED.insert_date, removal_date = EXCLUDED.removal_date, " &
                                                           "mh_code = EXCLUDED.mh_code, us_code = EXCLUDED.us_code, do_code = EXCLUDED.do_code", con, tran)
                                cmd.Parameters.AddWithValue("@PtNo", header.PtNo)
                                cmd.Parameters.AddWithValue("@IpNo", header.IpNo)
                                ' A Nothing caller or code is sent as DBNull, while PtNo and IpNo
                                ' are passed as given.
                                cmd.Parameters.AddWithValue("@CallFrom", If(header.CallFrom, DBNull.Value))
                                cmd.Parameters.AddWithValue("@SerialNo", entry.SerialNo)
                                cmd.Parameters.AddWithValue("@InsertDate", entry.InsertDate)
                                ' The MinValue sentinel becomes NULL, which
                                ' LoadCentralLinePatientDetails then returns as ''.
                                cmd.Parameters.AddWithValue("@RemoveDate", If(entry.RemoveDate = DateTime.MinValue, DBNull.Value, CObj(entry.RemoveDate)))
                                cmd.Parameters.AddWithValue("@MhCode", If(header.MhCode, DBNull.Value))
                                cmd.Parameters.AddWithValue("@UsCode", If(header.UsCode, DBNull.Value))
                                cmd.Parameters.AddWithValue("@DoCode", If(header.DoCode, DBNull.Value))
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        ' Commits only after every entry has run; if Using disposes the
                        ' transaction before this, it rolls back.
                        tran.Commit()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Dim genFun As New GenFunction
                ' The exception is logged with this method's name and not rethrown, so callers
                ' learn of a failure only from the False result.
                genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message, ex, "", "")
                Return False
            End Try
        End Function

    End Class

End Namespace
