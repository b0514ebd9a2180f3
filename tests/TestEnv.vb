Imports System.IO

''' <summary>
''' Starts the core on a fresh SQLite file in a temp folder of its own, logged in as TestUser
''' through the setting dbUserDefault.
''' </summary>
Public Module TestEnv
    Public DataDir As String
    Public DbFile As String

    Public Sub start(Optional ByVal _login As Boolean = True, Optional ByVal _localSettings As String = "dbUserDefault=TestUser")
        DataDir = Path.Combine(Path.GetTempPath(), "syvaFenTest" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(DataDir)
        File.WriteAllText(Path.Combine(DataDir, "syvaFen.settings"), _localSettings)
        DbFile = Path.Combine(DataDir, "syvaFen.sqlite")
        restart(_login)
    End Sub

    ''' <summary>init (and login) again on the same data folder.</summary>
    Public Sub restart(Optional ByVal _login As Boolean = True)
        Environment.SetEnvironmentVariable("CALRATORLIB_DATA", DataDir)
        syvaFen.KnowEnv.init("TestApp", "www.example.org")
        If _login Then syvaFen.KnowEnv.requestLogin(Nothing)
    End Sub

    ''' <summary>Rows of a SELECT on the test database (DbFile), run apart from the core.</summary>
    Public Function rows(ByVal _sql As String) As DataTable
        Dim myTab As New DataTable
        Using myConn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & DbFile & ";Version=3;")
            myConn.Open()
            Using myAdapter As New Mono.Data.Sqlite.SqliteDataAdapter(_sql, myConn)
                myAdapter.Fill(myTab)
            End Using
        End Using
        Return myTab
    End Function

    Public Function count(ByVal _from As String) As Long
        Return CLng(rows("SELECT count(*) AS n FROM " & _from).Rows(0)("n"))
    End Function

    Public Sub setting(ByVal _key As String, ByVal _item As String, ByVal _value As String)
        calratorLib.calratorLibEnvironment.myConfig.setConfigValue(_key, _item, _value)
    End Sub

    ''' <summary>Adds a user row with the given rights (e.g. "usrIsExpert"); returns its id.</summary>
    Public Function addUser(ByVal _name As String, ByVal ParamArray _rights() As String) As Long
        Dim myPairs As New ArrayList({"usrName", _name})
        For Each myRight As String In _rights
            myPairs.AddRange({myRight, True})
        Next
        Dim myDbRow As calratorLib.DbRow = calratorLib.calratorLibEnvironment.myDbRow
        Return myDbRow.rowInsert("Users", myDbRow.buildNameValueListFromPairs("Users", myPairs.ToArray))
    End Function

    ''' <summary>Runs the action, which must throw an exception whose message names the code.</summary>
    Public Function throwsCode(ByVal _code As String, ByVal _action As Action) As Exception
        Dim myEx As Exception = Xunit.Assert.ThrowsAny(Of Exception)(_action)
        Xunit.Assert.Contains("[" & _code & "]", myEx.Message)
        Return myEx
    End Function

    Public Function rtf(ByVal _text As String) As String
        Return "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 " & _text & "\par}"
    End Function
End Module
