' Stand-in for the maker's application framework "calratorLib" (called "klvLib" by the program),
' which is not to be had. It does the real work the project's code asks of it, on SQLite through
' Mono.Data.Sqlite: settings, strings, logging, tables, rows, long texts and the user login.

Imports System.IO

''' <summary>
''' Starts the framework: reads the local settings file of the data folder, opens (or creates) the
''' SQLite database with all tables and fills calratorLibEnvironment.
''' </summary>
Public Class calratorLibController

    Public Enum loggerType
        sqlTable = 1
    End Enum

    Public Enum DbRowInitType
        testForNeededVersionUpdate = 1
    End Enum

    Public Sub New(ByVal _mainForm As Form, ByVal _loggerType As loggerType, ByVal _configKeys As ArrayList,
                   ByVal _options As ConfigOptions, ByVal _appName As String, ByVal _appWWW As String,
                   ByVal _dbInitType As DbRowInitType, ByVal _createDb As Boolean,
                   ByVal _metaData As ArrayList, ByVal _userMeta As SortedList)
        calratorLibEnvironment.myAppName = _appName
        calratorLibEnvironment.myRes = New ResourceMgr
        Dim myDataDir As String = calratorLibEnvironment.dataDirectory(_appName)
        Directory.CreateDirectory(myDataDir)
        calratorLibEnvironment.myConfig = New Config(_configKeys, Path.Combine(myDataDir, _appName & ".settings"))

        Dim myDbPath As String = calratorLibEnvironment.myConfig.getConfigValueString("dbPath")
        If myDbPath = "" Then myDbPath = myDataDir
        Dim myDbName As String = calratorLibEnvironment.myConfig.getConfigValueString("dbName")
        If myDbName = "" Then myDbName = _appName & ".sqlite"
        Dim myDbRow As New DbRow(Path.Combine(myDbPath, myDbName), _metaData, _userMeta)
        calratorLibEnvironment.myDbRow = myDbRow
        calratorLibEnvironment.myConfig.myDbRow = myDbRow
        calratorLibEnvironment.myLogger = New Logger(myDbRow)
        calratorLibEnvironment.myDbLongTextEngine = New DbLongTextEngine(myDbRow)
    End Sub

    Public Sub New(ByVal _loggerType As loggerType, ByVal _configKeys As ArrayList,
                   ByVal _options As ConfigOptions, ByVal _appName As String, ByVal _appWWW As String,
                   ByVal _dbInitType As DbRowInitType, ByVal _createDb As Boolean,
                   ByVal _metaData As ArrayList, ByVal _userMeta As SortedList)
        Me.New(Nothing, _loggerType, _configKeys, _options, _appName, _appWWW, _dbInitType, _createDb, _metaData, _userMeta)
    End Sub

End Class

''' <summary>
''' The framework's environment, filled by calratorLibController.
''' </summary>
Public Class calratorLibEnvironment
    Public Shared myRes As ResourceMgr = Nothing
    Public Shared myConfig As Config = Nothing
    Public Shared myLogger As Logger = Nothing
    Public Shared myDbRow As DbRow = Nothing
    Public Shared myDbLongTextEngine As DbLongTextEngine = Nothing
    Public Shared myAppName As String = ""

    ''' <summary>
    ''' The data folder: the environment variable CALRATORLIB_DATA, else the application's folder
    ''' below the user's application data.
    ''' </summary>
    Friend Shared Function dataDirectory(ByVal _appName As String) As String
        Dim myDir As String = Environment.GetEnvironmentVariable("CALRATORLIB_DATA")
        If myDir <> "" Then Return myDir
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _appName)
    End Function

    Private Shared ReadOnly Property appAssemblyVersion() As Version
        Get
            Dim myAsm As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            If myAsm Is Nothing Then myAsm = Reflection.Assembly.GetExecutingAssembly()
            Return myAsm.GetName().Version
        End Get
    End Property

    ''' <summary>e.g. "1.2"</summary>
    Public Shared ReadOnly Property appVersion() As String
        Get
            Return appAssemblyVersion.ToString(2)
        End Get
    End Property

    ''' <summary>e.g. "1.2.0.0"</summary>
    Public Shared ReadOnly Property appVersionFull() As String
        Get
            Return appAssemblyVersion.ToString()
        End Get
    End Property
End Class

''' <summary>The stand-in takes no options.</summary>
Public Class ConfigOptions
    Public Sub New(ByVal _readOnly As Boolean)
    End Sub
End Class

''' <summary>
''' Writes messages into the log table.
''' </summary>
Public Class Logger
    Public Enum logSeverity
        logDebugInfo = 0
        info = 1
    End Enum

    Public Enum logClass
        files = 1
        logGui = 2
    End Enum

    Private myDbRow As DbRow

    Friend Sub New(ByVal _dbRow As DbRow)
        myDbRow = _dbRow
    End Sub

    Public Sub logMsg(ByVal _severity As logSeverity, ByVal _class As logClass, ByVal _msg As String)
        myDbRow.rowInsert("Log", myDbRow.buildNameValueListFromPairs("Log", "logStamp", Now, "logSeverity", _severity.ToString,
                                                                     "logClass", _class.ToString, "logText", _msg))
    End Sub
End Class

''' <summary>
''' Exception identified by a resource code with up to five format parameters. Its message is the
''' formatted text followed by the code in brackets.
''' </summary>
Public Class AppException
    Inherits Exception

    Public Sub New(ByVal _resCode As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing, Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing, Optional ByVal _par5 As String = Nothing)
        MyBase.New(formatMessage(_resCode, _par1, _par2, _par3, _par4, _par5))
    End Sub

    Public Sub New(ByVal _innerException As Exception, ByVal _resCode As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing, Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing, Optional ByVal _par5 As String = Nothing)
        MyBase.New(formatMessage(_resCode, _par1, _par2, _par3, _par4, _par5), _innerException)
    End Sub

    Private Shared Function formatMessage(ByVal _resCode As String, ByVal _par1 As String, ByVal _par2 As String, ByVal _par3 As String, ByVal _par4 As String, ByVal _par5 As String) As String
        Dim myRes As ResourceMgr = calratorLibEnvironment.myRes
        If myRes Is Nothing Then myRes = New ResourceMgr
        Return myRes.resGetString(_resCode, _par1, _par2, _par3, _par4, _par5) & " [" & _resCode & "]"
    End Function

    ''' <summary>
    ''' True if the exception or one of its inner exceptions is of the given type.
    ''' </summary>
    Public Shared Function hasReason(ByVal _ex As Exception, ByVal _reason As Type) As Boolean
        While _ex IsNot Nothing
            If _reason.IsInstanceOfType(_ex) Then Return True
            _ex = _ex.InnerException
        End While
        Return False
    End Function
End Class

''' <summary>
''' A row was changed or deleted by someone else since it was read.
''' </summary>
Public Class DbExceptionRowChanged
    Inherits AppException

    Public Sub New(ByVal _table As String, ByVal _id As String)
        MyBase.New("##errRowChanged", _table, _id)
    End Sub
End Class
