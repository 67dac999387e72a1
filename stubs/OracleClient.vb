' 置換部品: Oracle.DataAccess.Client の代用品。
' Oracle サーバーの代わりに PostgreSQL を使い、呼ばれる部分だけを Npgsql へ中継する。
Imports Npgsql

Namespace Global.Oracle.DataAccess.Client

    Public Class OracleConnection
        Implements IDisposable
        Friend mcnn As NpgsqlConnection

        Public Sub New()
        End Sub

        ' 「User Id=…;Password=…;Data Source=host:port/dbname」を Npgsql の形に直す
        Public Sub New(ByVal strConnect As String)
            Dim b As New NpgsqlConnectionStringBuilder
            For Each strPart As String In strConnect.Split(";"c)
                Dim i As Integer = strPart.IndexOf("="c)
                If i < 0 Then Continue For
                Dim strVal As String = strPart.Substring(i + 1).Trim
                Select Case strPart.Substring(0, i).Trim.ToUpper
                    Case "USER ID" : b.Username = strVal
                    Case "PASSWORD" : b.Password = strVal
                    Case "DATA SOURCE"
                        Dim strHost As String = strVal
                        If strHost.Contains("/") Then
                            b.Database = strHost.Substring(strHost.IndexOf("/"c) + 1)
                            strHost = strHost.Substring(0, strHost.IndexOf("/"c))
                        End If
                        If strHost.Contains(":") Then
                            b.Port = CInt(strHost.Substring(strHost.IndexOf(":"c) + 1))
                            strHost = strHost.Substring(0, strHost.IndexOf(":"c))
                        End If
                        b.Host = strHost
                End Select
            Next
            mcnn = New NpgsqlConnection(b.ConnectionString)
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                If mcnn Is Nothing Then Return ConnectionState.Closed
                Return mcnn.State
            End Get
        End Property

        ''' <summary>
        ''' Opening an instance made with the parameterless constructor fails here with a null
        ''' reference, since mcnn stays Nothing; ODP.NET throws InvalidOperationException when no
        ''' connection string is set.
        ''' </summary>
        Public Sub Open()
            mcnn.Open()
        End Sub

        Public Sub Close()
            If mcnn IsNot Nothing Then mcnn.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Friend mcmd As NpgsqlCommand

        ' 「:name」の name で値を渡す
        Public Sub Add(ByVal strName As String, ByVal objValue As Object)
            ' Values bind by name once the leading colon is stripped, whereas ODP.NET binds by
            ' position unless BindByName is set.
            mcmd.Parameters.AddWithValue(strName.TrimStart(":"c), objValue)
        End Sub
    End Class

    Public Class OracleCommand
        Friend mcmd As NpgsqlCommand
        Public ReadOnly Parameters As New OracleParameterCollection

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            mcmd = New NpgsqlCommand(strSQL, cnn.mcnn)
            Parameters.mcmd = mcmd
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return mcmd.ExecuteNonQuery()
        End Function
    End Class

    Public Class OracleDataAdapter
        Private mcmd As OracleCommand

        Public Sub New(ByVal cmd As OracleCommand)
            mcmd = cmd
        End Sub

        Public Function Fill(ByVal dtb As DataTable) As Integer
            Using da As New NpgsqlDataAdapter(mcmd.mcmd)
                Return da.Fill(dtb)
            End Using
        End Function
    End Class

End Namespace
