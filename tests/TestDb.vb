' Test helpers: rows in the test database, the page's parameters and a signed-in request.
Public Module TestDb

    Public Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Reset()
        Exec("TRUNCATE ins_request, eclaim_file, bill_line, held_claim, rejection, doctor, hospital, setting, app_user, dashboard_setting")
        Exec("INSERT INTO setting VALUES ('CURRENCY', 'AED'), ('HOC', 'HO1')")
    End Sub

    ''' <summary>
    ''' The page method's paramData, from name/value pairs.
    ''' </summary>
    Public Function Params(ByVal ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            result(pairs(i)) = pairs(i + 1)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Sets HttpContext.Current to a request of the page with the query string, and a session with
    ''' the user signed in when userCode is not Nothing.
    ''' </summary>
    Public Sub Request(ByVal query As String, Optional ByVal userCode As String = Nothing, Optional ByVal hoCode As String = "HO1")
        ' Outside a web server Mono's System.Web would answer ConfigurationManager from machine.config
        ' alone; the tests' own config system (Tests.dll.config) is put back once System.Web is up.
        Dim field = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Static testConfig As Object = field.GetValue(Nothing)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        Dim context As New HttpContext(New Hosting.SimpleWorkerRequest("InsDashBoard.aspx", query, New StringWriter()))
        Dim session As New SessionState.HttpSessionStateContainer("test", New SessionState.SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionState.SessionStateMode.InProc, False)
        SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, session)
        If userCode IsNot Nothing Then
            context.Session("UserCode") = userCode
            context.Session("HoCode") = hoCode
        End If
        HttpContext.Current = context
        field.SetValue(Nothing, testConfig)
    End Sub

    ''' <summary>
    ''' The value of the chart's set with that name; Nothing when there is none. Throws when the
    ''' chart is not one well-formed graph element.
    ''' </summary>
    Public Function SetValue(ByVal xml As String, ByVal name As String) As String
        Dim found = XElement.Parse(xml).Elements("set").FirstOrDefault(Function(s) CStr(s.Attribute("name")) = name)
        Return If(found Is Nothing, Nothing, CStr(found.Attribute("value")))
    End Function

End Module
