Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' Loads the system settings that pages read from the session, once per session.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal pagePath As String)
            Dim session = HttpContext.Current.Session
            ' PassiveNode doubles as the sign that the settings are loaded. Once it holds any
            ' value, DBNull included, later calls skip the query, so a change to [SystemSettings]
            ' is seen only by a new session.
            If session("PassiveNode") Is Nothing Then
                Dim settings = Query("SELECT [PassiveNode], [BadPasswordStrengthIndicator], [UseRegExMatchingBadPasswords] FROM [SystemSettings]")
                For Each column As DataColumn In settings.Columns
                    ' Each selected column is copied into the session under its own column name,
                    ' from the first row only. A [SystemSettings] table with no rows makes Rows(0)
                    ' throw.
                    session(column.ColumnName) = settings.Rows(0)(column)
                Next
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & Environment.NewLine &
                "body { font-family: Arial, sans-serif; font-size: 12px; }" & Environment.NewLine &
                ".stLink2 { color: #1f5fa8; font-weight: bold; margin-right: 12px; }" & Environment.NewLine &
                ".stLink2_Disabled { color: #a0a0a0; font-weight: bold; margin-right: 12px; }" & Environment.NewLine & "</style>"
        End Function

        ''' <summary>
        ''' Runs one T-SQL statement against the site's database, with values bound to @p0, @p1, ...
        ''' </summary>
        Friend Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using conn As New SqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                Dim cmd As New SqlCommand(sql, conn)
                For i = 0 To values.Length - 1
                    ' Parameters are named by position: the first value after sql binds to @p0,
                    ' the second to @p1, and so on. A Nothing value is sent as DBNull.Value, which
                    ' is SQL NULL, and AddWithValue infers each SQL type from the value's .NET
                    ' type.
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                Using adapter As New SqlDataAdapter(cmd)
                    ' Fill opens and closes the connection itself. A statement with no result set,
                    ' such as an INSERT, leaves the returned table empty.
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

    End Class

End Namespace
