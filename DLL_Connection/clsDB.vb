''' <summary>
''' Runs statements on the database named by the connection string "clinic" in the calling
''' program's config file. Failures are thrown to the caller.
''' </summary>
Public Class clsDB
    Public ReadOnly Property DataTable As New System.Data.DataTable

    Public ReadOnly Property DataView As System.Data.DataView
        Get
            Return DataTable.DefaultView
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>Runs the statement at once and keeps its rows in DataTable.</summary>
    Public Sub New(ByVal cmd As MySqlCommand)
        Using cn = Open(cmd)
            Call New MySqlDataAdapter(cmd).Fill(DataTable)
        End Using
    End Sub

    ''' <summary>True when the statement ran.</summary>
    Public Function bExNonQuery(ByVal cmd As MySqlCommand) As Boolean
        Using cn = Open(cmd)
            cmd.ExecuteNonQuery()
        End Using
        Return True
    End Function

    Private Function Open(ByVal cmd As MySqlCommand) As MySqlConnection
        cmd.Connection = New MySqlConnection(ConfigurationManager.ConnectionStrings("clinic").ConnectionString)
        cmd.Connection.Open()
        Return cmd.Connection
    End Function
End Class
