' Stand-in for the Oracle client and the Oracle server: each call hands on to Npgsql
' and the machine's PostgreSQL (started by stubs/db.sh).
Imports Npgsql

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Friend mcnnPg As New NpgsqlConnection
        Private mstrConnect As String = ""

        ' "Data Source=HOST:PORT/SERVICE;User Id=USER;Password=PW" -> Npgsql keywords
        Public Property ConnectionString As String
            Get
                Return mstrConnect
            End Get
            Set(value As String)
                mstrConnect = value
                Dim sb As New NpgsqlConnectionStringBuilder
                For Each strPart As String In value.Split(";"c)
                    Dim intEq As Integer = strPart.IndexOf("="c)
                    If intEq < 0 Then Continue For
                    Dim strKey As String = strPart.Substring(0, intEq).Trim().ToLower()
                    Dim strVal As String = strPart.Substring(intEq + 1).Trim()
                    ' Any key other than these three is dropped silently here, whereas
                    ' System.Data.OracleClient throws an ArgumentException for a keyword it does
                    ' not support.
                    Select Case strKey
                        Case "data source"
                            Dim intSl As Integer = strVal.IndexOf("/"c)
                            If intSl >= 0 Then
                                sb.Database = strVal.Substring(intSl + 1)
                                strVal = strVal.Substring(0, intSl)
                            End If
                            Dim intCo As Integer = strVal.IndexOf(":"c)
                            If intCo >= 0 Then
                                sb.Port = CInt(strVal.Substring(intCo + 1))
                                strVal = strVal.Substring(0, intCo)
                            End If
                            sb.Host = strVal
                        Case "user id"
                            sb.Username = strVal
                        Case "password"
                            sb.Password = strVal
                    End Select
                Next
                mcnnPg.ConnectionString = sb.ConnectionString
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnnPg.State
            End Get
        End Property

        Public Sub Open()
            mcnnPg.Open()
        End Sub

        Public Sub Close()
            mcnnPg.Close()
        End Sub
    End Class

    Public Class OracleParameter
        Friend mprmPg As NpgsqlParameter
    End Class

    Public Class OracleParameterCollection
        Friend mcmdPg As NpgsqlCommand

        Public Function AddWithValue(name As String, value As Object) As OracleParameter
            Return New OracleParameter With {.mprmPg = mcmdPg.Parameters.AddWithValue(name, value)}
        End Function
    End Class

    Public Class OracleCommand
        Friend mcmdPg As NpgsqlCommand
        Private mprmList As New OracleParameterCollection

        Public Sub New(commandText As String, connection As OracleConnection)
            mcmdPg = New NpgsqlCommand(commandText, connection.mcnnPg)
            mprmList.mcmdPg = mcmdPg
        End Sub

        Public Property CommandText As String
            Get
                Return mcmdPg.CommandText
            End Get
            Set(value As String)
                mcmdPg.CommandText = value
            End Set
        End Property

        Public ReadOnly Property Parameters As OracleParameterCollection
            Get
                Return mprmList
            End Get
        End Property

        Public Function ExecuteScalar() As Object
            Return mcmdPg.ExecuteScalar()
        End Function
    End Class

    Public Class OracleDataAdapter
        Private mcmdSel As OracleCommand

        Public Sub New(selectCommand As OracleCommand)
            mcmdSel = selectCommand
        End Sub

        Public Function Fill(table As DataTable) As Integer
            Return New NpgsqlDataAdapter(mcmdSel.mcmdPg).Fill(table)
        End Function
    End Class

End Namespace
