Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Reads and the save for closing OP visits. Each read is a single query through
    ''' DataAccess.GetDataTable; the save writes visitclose rows on its own connection and
    ''' transaction.
    ''' </summary>
    Public Class OPVisitCloseBLL

        ''' <summary>The database's current date, dd/MM/yyyy.</summary>
        Public Function GetDate() As String
            ' Rows(0) always exists, because a SELECT without FROM returns exactly one row.
            ' Formatting in SQL makes the date follow the database's clock.
            Return DataAccess.GetDataTable("SELECT to_char(current_date, 'DD/MM/YYYY')").Rows(0)(0).ToString()
        End Function

        ''' <summary>
        ''' The open visits (no close entry yet) that match criteriaVisit (alias VISITKEY) and have detail
        ''' rows that match criteriaVisitClose (alias Visitmast). Both criteria go into the SQL as given.
        ''' </summary>
        Public Function GetVisitList(ByVal criteriaVisit As String, ByVal criteriaVisitClose As String) As DataTable
            ' Both criteria are placed in the text unquoted, so each must be a complete boolean
            ' expression; an empty one leaves "WHERE  AND" and the query fails. The NOT EXISTS
            ' hides any visit that already has a visitclose row, so a saved visit drops out of the
            ' next list.
            Return DataAccess.GetDataTable(
                "SELECT to_char(VISITKEY.vsd_date, 'DD/MM/YYYY') AS visitdate, VISITKEY.vsd_date AS visittime, VISITKEY.pt_no," &
                " patient.pt_photo AS ptphoto, salutation.sac_alias, patient.ptc_ptname, doctor.do_name AS docname," &
                " VISITKEY.vsc_slno, VISITKEY.do_code, VISITKEY.remarks" &
                " FROM visitkey VISITKEY JOIN patient ON patient.pt_no = VISITKEY.pt_no" &
                " LEFT JOIN salutation ON salutation.sa_code = patient.sa_code" &
                " JOIN doctor ON doctor.do_code = VISITKEY.do_code" &
                " WHERE " & criteriaVisit &
                " AND EXISTS (SELECT 1 FROM visitmast Visitmast WHERE Visitmast.vsc_slno = VISITKEY.vsc_slno AND " & criteriaVisitClose & ")" &
                " AND NOT EXISTS (SELECT 1 FROM visitclose WHERE visitclose.vsc_slno = VISITKEY.vsc_slno)" &
                " ORDER BY VISITKEY.vsd_date, VISITKEY.vsc_slno")
        End Function

        ''' <summary>The visit's uncollected bills of that doctor.</summary>
        Public Function GetOPBills(ByVal vscslno As String, ByVal docode As String, ByVal billType As String) As DataTable
            ' Only bills with collected = 'N' are returned, so an empty table means no bill of
            ' that doctor blocks the close. The second column's name keeps its single quotes, so
            ' readers must ask for it with them.
            Return DataAccess.GetDataTable(
                "SELECT do_code, ' OP Bills '::text AS ""'OPBILLS'"" FROM opbill" &
                " WHERE vsc_slno = @p0 AND do_code = @p1 AND collected = 'N' ORDER BY rp_no", vscslno, docode)
        End Function

        ''' <summary>The visit's uncollected bills.</summary>
        Public Function GetBillDetails(ByVal vscslno As String, ByVal ptno As String) As DataTable
            ' The left join to users keeps a bill whose user is missing, with usc_name NULL. The
            ' inner join to patient drops a bill whose patient row is missing.
            Return DataAccess.GetDataTable(
                "SELECT opbill.pt_no, patient.ptc_ptname AS pt_ptname, opbill.rp_type AS type, opbill.rp_no, opbill.rpd_date," &
                " opbill.counter, opbill.netamt, opbill.insured, users.usc_name" &
                " FROM opbill JOIN patient ON patient.pt_no = opbill.pt_no LEFT JOIN users ON users.us_code = opbill.us_code" &
                " WHERE opbill.vsc_slno = @p0 AND opbill.pt_no = @p1 AND opbill.collected = 'N' ORDER BY opbill.rpd_date, opbill.rp_no", vscslno, ptno)
        End Function

        ''' <summary>
        ''' One row per receipt of any bill of the visit, collected or not. The bill's rp_no links
        ''' each receipt to the visit.
        ''' </summary>
        Public Function GetRecieptDetails(ByVal vscslno As String) As DataTable
            Return DataAccess.GetDataTable(
                "SELECT opreceipt.rpc_cnt, opreceipt.rpc_code, opreceipt.rpc_slno FROM opreceipt" &
                " JOIN opbill ON opbill.rp_no = opreceipt.rp_no WHERE opbill.vsc_slno = @p0 ORDER BY opreceipt.rpc_slno", vscslno)
        End Function

        ''' <summary>The serial of the visit's latest detail row.</summary>
        Public Function GetVisitDetails(ByVal vscslno As String) As String
            ' Rows(0) throws when the visit has no visitmast row. When two rows share the latest
            ' date, the higher vsd_slno wins.
            Return DataAccess.GetDataTable(
                "SELECT vsd_slno FROM visitmast WHERE vsc_slno = @p0 ORDER BY vsd_date DESC, vsd_slno DESC LIMIT 1", vscslno).
                Rows(0)(0).ToString()
        End Function

        ''' <summary>Writes the entries in one transaction; False, and the failure logged, when it fails.</summary>
        Public Function SaveVisitCloseEntry(ByVal entries As List(Of OPVisitCloseDto), ByVal mode As String) As Boolean
            Try
                ' Disposing an uncommitted transaction rolls it back. So when one insert fails,
                ' the catch sees the exception and none of this call's rows stay.
                Using con As NpgsqlConnection = DataAccess.OpenConnection(), trans As NpgsqlTransaction = con.BeginTransaction()
                    For Each entry As OPVisitCloseDto In entries
                        ' The arguments fill @p0 to @p15 in the order of the column list, and a
                        ' Nothing property is stored as NULL. CLOSEDDATE must read as
                        ' day/month/year, then 12-hour time with AM or PM, to pass to_timestamp.
                        Using cmd As NpgsqlCommand = DataAccess.NewCommand(con,
                            "INSERT INTO visitclose (mh_code, vsc_slno, vsd_slno, pt_no, do_code, rpc_cnt, rpc_code, rpc_slno," &
                            " opc_slno_cash, opc_slno_credit, rs_code, remarks, bill_status, closed_uscode, closed_date, ip)" &
                            " VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13," &
                            " to_timestamp(@p14, 'DD/MM/YYYY HH12:MI:SS AM'), @p15)",
                            entry.MHCODE, entry.VSCSLNOUNIQ, entry.VISITDTLSLNO, entry.PAT_id, entry.DOCODE, entry.RPCCNT,
                            entry.RPCCODE, entry.RPCSLNO, entry.OPCSLNOCASH, entry.OPCSLNOCEDIT, entry.REASON, entry.REMARKS,
                            entry.BillStatus, entry.CLOSEDUSCODE, entry.CLOSEDDATE, entry.IP)
                            ' A command on a connection with an open transaction must be enlisted
                            ' in it explicitly before it runs.
                            cmd.Transaction = trans
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    ' Commit happens only after every insert has succeeded. An empty list commits
                    ' nothing and still returns True.
                    trans.Commit()
                End Using
                Return True
            Catch ex As Exception
                Dim _GenFun As New GenFunction
                ' The current method's name is taken through reflection so the log line tells
                ' which save failed.
                _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message, ex, "", "")
                Return False
            End Try
        End Function

    End Class
End Namespace
