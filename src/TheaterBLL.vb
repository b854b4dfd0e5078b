''' <summary>
''' Reads the theatre switch settings for one hospital: the seven MHC_HOSPITALPARAM columns for the
''' given code are loaded through a parameterised query into a DataTable. The table is empty when no
''' row matches, and the connection closes at End Using.
''' </summary>
Public Class TheaterBLL
    Public Function GetsurgreqparmList(ByVal hoCode As String) As DataTable
        Dim dt As New DataTable
        Using con As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("Theatre").ConnectionString)
            Dim cmd As New Npgsql.NpgsqlCommand("SELECT MHC_THEATENABLEPATIENTREG, MHC_THEATANAESTREQ, MHC_THEATDIAGREQ, MHC_THEATPAYTYPE, MHC_THALLOWNONCONFIRMSURGREQ, MHC_THSREQADMNTYPE, MHC_THSREQOTHERDETAILS FROM MHC_HOSPITALPARAM WHERE MHC_HOCODE = @hoCode", con)
            cmd.Parameters.AddWithValue("hoCode", hoCode)
            con.Open()
            dt.Load(cmd.ExecuteReader())
        End Using
        Return dt
    End Function
End Class
