Namespace Passwordstate

    Public Class Common

        ' Sends the browser to the sign-in when the session holds no signed-in user.
        Public Shared Sub QuerySessionStatus(ByVal ReturnPath As String)
            If SignedInUserID = "" Then
                HttpContext.Current.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(ReturnPath))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">body, td, input, select, textarea { font-family: " & ConfigurationManager.AppSettings("FontFamily") &
                "; font-size: " & ConfigurationManager.AppSettings("FontSize") & "; }</style>"
        End Function

        ' Runs the SQL with @p0, @p1, ... bound to the values, and answers the rows that it returns.
        Friend Shared Function Query(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dt As New DataTable
            Using Connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                Using Command As New SqliteCommand(SQL, Connection)
                    For i As Integer = 0 To Values.Length - 1
                        Command.Parameters.AddWithValue("@p" & i, Values(i))
                    Next
                    Connection.Open()
                    Using Adapter As New SqliteDataAdapter(Command)
                        Adapter.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ' A condition on Column that holds for the IDs, which are given as one parameter.
        Friend Shared Function InIDs(ByVal Column As String, ByVal Parameter As String) As String
            Return "instr(',' || " & Parameter & " || ',', ',' || " & Column & " || ',') > 0"
        End Function

        Friend Shared ReadOnly Property SignedInUserID As String
            Get
                Return HttpContext.Current.Session("UserID") & ""
            End Get
        End Property

    End Class

End Namespace
