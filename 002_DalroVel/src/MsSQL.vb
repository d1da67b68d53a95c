Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO

''' <summary>
''' Gives one object for working with a SQL Server database through any of three ADO.NET providers
''' (SqlClient, OleDb and Odbc). It keeps one long-lived connection per provider and a shared
''' connection string built from the psDB_ driver, server, port, database, login and timeout fields.
''' The constructors load those settings or take them as arguments, then call OpenDB. In desktop
''' models, a failed open can lead to a configuration dialog and a second attempt. Each provider
''' region repeats the same helpers: readers, scalars, paged fills, dictionary-driven Insert and
''' Update, and backups that switch xp_cmdshell on through sp_configure and restore it afterwards.
''' Errors in these helpers go to poEx, so callers get False, Nothing or a default value rather than
''' an exception.
''' </summary>
Public Class MsSQL
    ''' <summary>
    ''' Caption passed to poEx.ShowMsg for the message boxes raised by the backup routines.
    ''' </summary>
    Private psTitle As String = "Qualanix Database Class"
    ''' <summary>
    ''' Helper used across the class: Show reports caught exceptions, ShowMsg raises message boxes,
    ''' SaveEvent writes debug SQL, and AppModel, FmtPath, FmtDateTime and FolderExist supply the
    ''' model name, path tidying, timestamps and folder checks.
    ''' </summary>
    Private poEx As New QualanixException("DB")
    ''' <summary>
    ''' Public copy of the configuration path. The first constructor overwrites this default with
    ''' the value returned by FmtDBConfigFile, so after construction it holds the formatted path
    ''' rather than the raw argument.
    ''' </summary>
    Public ConfigFile As String = "db.config"
    ''' <summary>
    ''' Result of the last open or close attempt on this object. OpenDB clears it before trying and
    ''' sets it after a provider Open returns; CloseDB clears it; ReOpenDB sets it after
    ''' reconnecting a caller's connection. The constructors read it to decide whether to retry.
    ''' </summary>
    Public ConnStatus As Boolean = False
    ''' <summary>
    ''' One connection object per provider is created with the instance and reused. OpenDB only
    ''' reassigns ConnectionString and reopens it, so code holding a reference to these fields keeps
    ''' seeing the same instance across reconnects.
    ''' </summary>
    Public ConnectionSqlClient As New SqlConnection
    Public ConnectionOleDb As New OleDbConnection
    Public ConnectionOdbc As New OdbcConnection
    Public AccessDBFile As String = ""
    ''' <summary>
    ''' Driver names expected in psDB_Driver. OpenDB and CloseDB compare them after ToUpper, so case
    ''' does not matter. SqlClient, SqlLocalDB and SqlExpress use ConnectionSqlClient; OleDb and
    ''' Access use ConnectionOleDb; Odbc uses ConnectionOdbc. None, the empty name, makes OpenDB
    ''' leave ConnStatus False.
    ''' </summary>
    Structure DatabaseDriver
        Public Const None As String = ""
        Public Const SqlClient As String = "SqlClient"
        Public Const SqlLocalDB As String = "SqlLocalDB"
        Public Const SqlExpress As String = "SqlExpress"
        Public Const OleDb As String = "OleDb"
        Public Const Odbc As String = "Odbc"
        Public Const [Access] As String = "Access"
    End Structure
    ''' <summary>
    ''' Builds the object from a configuration file. bDB_LockDriver and sDB_DriverList are stored in
    ''' pbDB_LockDriver and psDB_DriverList and are not used further in this constructor; their
    ''' defaults list every driver named in DatabaseDriver except None.
    ''' </summary>
    Public Sub New(Optional ByVal sConfigFile As String = "db.config", Optional ByVal bOpenDB As Boolean = True, Optional ByVal bShowConfigForm As Boolean = True, Optional ByVal bDB_LockDriver As Boolean = False, Optional ByVal sDB_DriverList As String = "SqlClient;SqlLocalDB;SqlExpress;OleDb;Odbc;Access")
        Try
            ' The model name decides below whether a failed connection may open the configuration
            ' dialog; web-style models skip it.
            psModel = poEx.AppModel()
            pbDB_LockDriver = bDB_LockDriver
            psDB_DriverList = sDB_DriverList
            ' FmtDBConfigFile normalises the given name, and the result goes into both
            ' psDB_ConfigFile and the public ConfigFile field.
            psDB_ConfigFile = FmtDBConfigFile(sConfigFile)
            ConfigFile = psDB_ConfigFile
            ' A default configuration file is written only when the path is local and the file is
            ' missing. A remote or existing file is left untouched before GetDatabaseInfo reads
            ' the settings.
            If IsLocalFile(psDB_ConfigFile) Then
                If Not File.Exists(psDB_ConfigFile) Then
                    CreateMsDBConfigFile(psDB_ConfigFile, True)
                End If
            End If
            ' GetDatabaseInfo runs before OpenDB because OpenDB takes its connection string from
            ' psDB_ConnectionString and its provider from psDB_Driver.
            GetDatabaseInfo()
            If bOpenDB Then
                OpenDB()
                If Not ConnStatus Then
                    ' ToUpper makes the model match case-insensitively. "bs", "B/S" and "web" skip
                    ' recovery and leave ConnStatus False; any other model may try the dialog and
                    ' then a rebuilt connection string.
                    Select Case psModel.ToUpper()
                        Case "BS", "B/S", "WEB"
                        Case Else
                            If bShowConfigForm Then
                                ' ShowConfigForm(True) already calls OpenDB after the dialog
                                ' closes. The lines after it then rebuild the connection string
                                ' and open once more, so the final ConnStatus reflects the rebuilt
                                ' string.
                                ShowConfigForm(True)
                            End If
                            ' Rebuilding from the psDB_ fields carries any change those fields
                            ' received during the dialog into the connection string. When
                            ' bShowConfigForm is False, the same fields are simply used a second
                            ' time.
                            psDB_ConnectionString = GetConnectionStringA(psDB_Driver, psDB_ServerName, psDB_ServerPort, psDB_DatabaseName, psDB_UID, psDB_PWD, psDB_ConnectionTimeout, pbDB_NTAuthentication, psDB_MultipleActiveResultSets)
                            OpenDB()
                    End Select
                End If
            End If
        Catch ex As Exception
            ' Any exception from the steps above ends up here. The instance is still created, and
            ' ConnStatus shows whether a connection was made.
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "创建对象实例时出错", "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Takes the settings directly from arguments instead of the configuration file. Port and
    ''' timeout are stored as text, so 1433 becomes "1433" and the default 0 becomes "0".
    ''' sDB_MultipleActiveResultSets is passed straight to GetConnectionStringA and is not kept in a
    ''' field by this constructor.
    ''' </summary>
    Public Sub New(ByVal bCompatibleVS As Boolean, Optional ByVal sDB_Driver As String = "", Optional ByVal sDB_ServerName As String = "", Optional ByVal iDB_ServerPort As Integer = 0, Optional ByVal sDB_DatabaseName As String = "", Optional ByVal sDB_UID As String = "", Optional ByVal sDB_PWD As String = "", Optional ByVal iDB_ConnectionTimeout As Integer = 0, Optional ByVal bDB_NTAuthentication As Boolean = False, Optional ByVal sDB_MultipleActiveResultSets As String = "", Optional ByVal bOpenDB As Boolean = True, Optional ByVal bShowConfigForm As Boolean = True, Optional ByVal bSaveConfig As Boolean = False)
        Try
            psModel = poEx.AppModel()
            psDB_Driver = sDB_Driver
            psDB_ServerName = sDB_ServerName
            psDB_ServerPort = iDB_ServerPort.ToString
            psDB_DatabaseName = sDB_DatabaseName
            psDB_UID = sDB_UID
            psDB_PWD = sDB_PWD
            psDB_ConnectionTimeout = iDB_ConnectionTimeout.ToString
            pbDB_NTAuthentication = bDB_NTAuthentication
            ' SaveConfigA runs before the connection string is built, so the arguments are
            ' persisted even when the later OpenDB fails.
            If bSaveConfig Then
                SaveConfigA(False)
            End If
            ' Unlike the first constructor, the string is built here from the arguments before any
            ' open attempt, without reading a configuration file.
            psDB_ConnectionString = GetConnectionStringA(psDB_Driver, psDB_ServerName, psDB_ServerPort, psDB_DatabaseName, psDB_UID, psDB_PWD, psDB_ConnectionTimeout, pbDB_NTAuthentication, sDB_MultipleActiveResultSets)
            If bOpenDB Then
                OpenDB()
                If Not ConnStatus Then
                    ' Same recovery as the first constructor. Desktop models may show the dialog
                    ' and then retry with a string rebuilt from the psDB_ fields plus the original
                    ' sDB_MultipleActiveResultSets argument.
                    Select Case psModel.ToUpper()
                        Case "BS", "B/S", "WEB"
                        Case Else
                            If bShowConfigForm Then
                                ShowConfigForm(True)
                            End If
                            psDB_ConnectionString = GetConnectionStringA(psDB_Driver, psDB_ServerName, psDB_ServerPort, psDB_DatabaseName, psDB_UID, psDB_PWD, psDB_ConnectionTimeout, pbDB_NTAuthentication, sDB_MultipleActiveResultSets)
                            OpenDB()
                    End Select
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "创建对象实例时出错", "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns psDB_Driver as stored; GetDatabaseDriver returns the same field.
    ''' </summary>
    Public Function DBDriver() As String
        Return psDB_Driver
    End Function
    ''' <summary>
    ''' Returns the string OpenDB uses by default. If it is empty, OpenDB makes no attempt and
    ''' ConnStatus stays False.
    ''' </summary>
    Public Function ConnectionString() As String
        Return psDB_ConnectionString
    End Function
    ''' <summary>
    ''' Builds a connection string from the given values through GetConnectionStringA. This wrapper
    ''' does not itself assign psDB_ConnectionString or open anything. Port and timeout are text
    ''' here, unlike the integer arguments of the second constructor.
    ''' </summary>
    Public Function GetConnectionString(Optional ByVal sDB_Driver As String = "", Optional ByVal sDB_ServerName As String = "", Optional ByVal sDB_ServerPort As String = "0", Optional ByVal sDB_DatabaseName As String = "", Optional ByVal sDB_UID As String = "", Optional ByVal sDB_PWD As String = "", Optional ByVal sDB_ConnectionTimeout As String = "0", Optional ByVal bDB_NTAuthentication As Boolean = False, Optional ByVal sDB_MultipleActiveResultSets As String = "") As String
        Return GetConnectionStringA(sDB_Driver, sDB_ServerName, sDB_ServerPort, sDB_DatabaseName, _
                                            sDB_UID, sDB_PWD, sDB_ConnectionTimeout, bDB_NTAuthentication, sDB_MultipleActiveResultSets)
    End Function
    ''' <summary>
    ''' Shows Frm_DB_MsSQL modally, so control returns only after the dialog closes. OpenDB then
    ''' retries with the current psDB_ConnectionString when bOpenDB is True. Errors in this method
    ''' are displayed, because True is passed as the display flag.
    ''' </summary>
    Public Sub ShowConfigForm(Optional ByVal bOpenDB As Boolean = True, Optional ByVal bShowException As Boolean = False)
        Try
            Dim Frm_DB_C As New Frm_DB_MsSQL
            Frm_DB_C.ShowDialog()
            If bOpenDB Then
                OpenDB()
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "显示配置窗体时出错.", "", True, True)
        End Try
    End Sub
    ''' <summary>
    ''' Reconnects the provider connection chosen by psDB_Driver. An empty argument means
    ''' psDB_ConnectionString is used. A non-empty argument replaces the string for this attempt
    ''' only, but the provider still comes from psDB_Driver. ConnStatus is cleared first, so an
    ''' empty string, an unknown driver or a failed Open all leave it False.
    ''' </summary>
    Public Sub OpenDB(Optional ByVal sConnectionString As String = "", Optional ByVal bShowException As Boolean = False)
        ConnStatus = False
        Try
            If String.IsNullOrEmpty(sConnectionString) Then
                sConnectionString = psDB_ConnectionString
            End If

            If Not String.IsNullOrEmpty(sConnectionString) Then
                ' CloseDB with no driver closes all three connections, so switching drivers
                ' between calls does not leave the previous provider connected. It also lets the
                ' State checks below pass in the normal case, so the new string gets applied.
                CloseDB()
                Select Case psDB_Driver.ToUpper
                    Case "SqlClient".ToUpper, "SqlLocalDB".ToUpper, "SqlExpress".ToUpper
                        If ConnectionSqlClient.State <> ConnectionState.Open Then
                            ' ConnectionString cannot be changed while the connection is open,
                            ' which is why the close above comes first.
                            ConnectionSqlClient.ConnectionString = sConnectionString
                            ConnectionSqlClient.Open()
                            ' Open is synchronous, so this check only matters if the state is
                            ' still not Open without an exception. DoEvents pumps pending window
                            ' messages once before ConnStatus is set.
                            If ConnectionSqlClient.State() <> ConnectionState.Open Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            ConnStatus = True
                        End If
                    ' Access shares the OleDb connection object with the generic OleDb driver, so
                    ' only one of them can be connected at a time.
                    Case "OleDb".ToUpper, "Access".ToUpper
                        If ConnectionOleDb.State <> ConnectionState.Open Then
                            ConnectionOleDb.ConnectionString = sConnectionString
                            ConnectionOleDb.Open()
                            If ConnectionOleDb.State() <> ConnectionState.Open Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            ConnStatus = True
                        End If
                    Case "ODBC".ToUpper
                        If ConnectionOdbc.State <> ConnectionState.Open Then
                            ConnectionOdbc.ConnectionString = sConnectionString
                            ConnectionOdbc.Open()
                            If ConnectionOdbc.State() <> ConnectionState.Open Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            ConnStatus = True
                        End If
                    ' An empty or unrecognised driver opens nothing, even though CloseDB has
                    ' already closed every connection.
                    Case Else
                        ConnStatus = False
                End Select
            End If
        Catch ex As Exception
            ' Errors are displayed only when bShowException is True. Either way ConnStatus stays
            ' False, because it was cleared at the start.
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "数据库连接失败.", "", bShowException, True)
        End Try
    End Sub
    ''' <summary>
    ''' Closes the connection for the named driver, or all three when sDB_Driver is empty or
    ''' unrecognised. Each close sits in its own Try, so one provider's failure is reported without
    ''' stopping the others. ConnStatus is cleared at the end even if a close failed.
    ''' </summary>
    Public Sub CloseDB(Optional ByVal sDB_Driver As String = "", Optional ByVal bShowException As Boolean = False)
        Try
            ' Both sides are upper-cased, so "sqlexpress" and "SqlExpress" select the same branch.
            Select Case sDB_Driver.ToUpper
                Case "SqlClient".ToUpper, "SqlLocalDB".ToUpper, "SqlExpress".ToUpper
                    Try
                        If ConnectionSqlClient.State() <> ConnectionState.Closed Then
                            ConnectionSqlClient.Close()
                        End If
                        ' Close is synchronous; this second check only pumps window messages if
                        ' the state has not reached Closed.
                        If ConnectionSqlClient.State() <> ConnectionState.Closed Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Catch ex As Exception
                        poEx.Show(ex, "CloseDB:SqlClient", "关闭数据库连接失败.", "", bShowException, True)
                    End Try
                Case "OleDb".ToUpper, "Access".ToUpper
                    Try
                        If ConnectionOleDb.State() <> ConnectionState.Closed Then
                            ConnectionOleDb.Close()
                        End If
                        If ConnectionOleDb.State() <> ConnectionState.Closed Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Catch ex As Exception
                        poEx.Show(ex, "CloseDB:OleDb", "关闭数据库连接失败.", "", bShowException, True)
                    End Try
                Case "ODBC".ToUpper
                    Try
                        If ConnectionOdbc.State() <> ConnectionState.Closed Then
                            ConnectionOdbc.Close()
                        End If
                        If ConnectionOdbc.State() <> ConnectionState.Closed Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Catch ex As Exception
                        poEx.Show(ex, "CloseDB:Odbc", "关闭数据库连接失败.", "", bShowException, True)
                    End Try
                ' OpenDB relies on this branch: it calls CloseDB without a driver so that no
                ' provider is still connected before one is reopened.
                Case Else
                    Try
                        If ConnectionSqlClient.State() <> ConnectionState.Closed Then
                            ConnectionSqlClient.Close()
                        End If
                        If ConnectionSqlClient.State() <> ConnectionState.Closed Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Catch ex As Exception
                        poEx.Show(ex, "CloseDB:SqlClient", "关闭数据库连接失败.", "", bShowException, True)
                    End Try
                    Try
                        If ConnectionOleDb.State() <> ConnectionState.Closed Then
                            ConnectionOleDb.Close()
                        End If
                        If ConnectionOleDb.State() <> ConnectionState.Closed Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Catch ex As Exception
                        poEx.Show(ex, "CloseDB:OleDb", "关闭数据库连接失败.", "", bShowException, True)
                    End Try
                    Try
                        If ConnectionOdbc.State() <> ConnectionState.Closed Then
                            ConnectionOdbc.Close()
                        End If
                        If ConnectionOdbc.State() <> ConnectionState.Closed Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Catch ex As Exception
                        poEx.Show(ex, "CloseDB:Odbc", "关闭数据库连接失败.", "", bShowException, True)
                    End Try
            End Select
            ConnStatus = False
        Catch ex As Exception
            ConnStatus = False
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "关闭数据库连接失败.", "", bShowException, True)
        End Try
    End Sub
    ''' <summary>
    ''' Persists the current psDB_ settings through SaveConfigA and returns whatever SaveConfigA
    ''' reports.
    ''' </summary>
    Public Function SaveConfig(Optional ByVal bShowException As Boolean = False) As Boolean
        Return SaveConfigA(bShowException)
    End Function
    ''' <summary>
    ''' Persists explicitly supplied settings. bDB_Debug travels as text, so True becomes "True" and
    ''' False becomes "False". The final False is passed as SaveConfigA's last argument and is not
    ''' exposed to callers.
    ''' </summary>
    Public Function SaveConfig(Optional ByVal sDB_Driver As String = "", Optional ByVal sDB_ServerName As String = "", Optional ByVal sDB_ServerPort As String = "0", Optional ByVal sDB_DatabaseName As String = "", Optional ByVal sDB_UID As String = "", Optional ByVal sDB_PWD As String = "", Optional ByVal sDB_ConnectionTimeout As String = "0", Optional ByVal bDB_NTAuthentication As Boolean = False, Optional ByVal bDB_Debug As Boolean = False, Optional ByVal bShowException As Boolean = False) As Boolean
        Return SaveConfigA(sDB_Driver, sDB_ServerName, sDB_ServerPort, sDB_DatabaseName, sDB_UID, sDB_PWD, sDB_ConnectionTimeout, bDB_NTAuthentication, _
                        CStr(bDB_Debug), bShowException, False)
    End Function
    ''' <summary>
    ''' Reconnects a caller-owned SqlConnection with psDB_ConnectionString when it is not open; an
    ''' open connection is left alone. The query helpers call this before running SQL, so a
    ''' connection passed in closed is reopened with this object's string, replacing whatever string
    ''' it carried.
    ''' </summary>
    Public Sub ReOpenDB(ByRef oConn As SqlConnection, Optional ByVal bShowException As Boolean = False)
        Try
            If oConn.State <> ConnectionState.Open Then
                oConn.ConnectionString = psDB_ConnectionString
                oConn.Open()
                If oConn.State() <> ConnectionState.Open Then
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' ConnStatus describes this object, so reconnecting a caller's connection also
                ' marks the object as connected.
                ConnStatus = True
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "重连SQL数据库失败.", "", bShowException, True)
        End Try
    End Sub
    ''' <summary>
    ''' OleDb form of the same reconnect. psDB_ConnectionString must be in OleDb syntax for this
    ''' Open to succeed.
    ''' </summary>
    Public Sub ReOpenDB(ByRef oConn As OleDbConnection, Optional ByVal bShowException As Boolean = False)
        Try
            If oConn.State <> ConnectionState.Open Then
                oConn.ConnectionString = psDB_ConnectionString
                oConn.Open()
                If oConn.State() <> ConnectionState.Open Then
                    System.Windows.Forms.Application.DoEvents()
                End If
                ConnStatus = True
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "重连OleDb数据库失败.", "", bShowException, True)
        End Try
    End Sub
    ''' <summary>
    ''' Odbc form of the same reconnect. The stored connection string must suit the Odbc provider
    ''' for Open to succeed.
    ''' </summary>
    Public Sub ReOpenDB(ByRef oConn As OdbcConnection, Optional ByVal bShowException As Boolean = False)
        Try
            If oConn.State <> ConnectionState.Open Then
                oConn.ConnectionString = psDB_ConnectionString
                oConn.Open()
                If oConn.State() <> ConnectionState.Open Then
                    System.Windows.Forms.Application.DoEvents()
                End If
                ConnStatus = True
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "重连Odbc数据库失败.", "", bShowException, True)
        End Try
    End Sub

#Region "=========== 常用 ============="
    ''' <summary>
    ''' Turns a database field into text. DBNull and Nothing both give sDefaultValue; anything else
    ''' gives its ToString. For example, FmtFV(DBNull.Value, "0") returns "0" and FmtFV(12) returns
    ''' "12". The scalar helpers rely on this so that a missing value falls back to the caller's
    ''' default.
    ''' </summary>
    Public Function FmtFV(ByRef oField As Object, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If IsDBNull(oField) Then
                Return sDefaultValue
            End If
            If oField Is Nothing Then
                Return sDefaultValue
            End If
            Return oField.ToString
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "格式化字段内容时出错", "", bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Doubles single quotes so text can sit inside a T-SQL string literal: it's becomes it''s.
    ''' Nothing or empty input returns an empty string, never Nothing.
    ''' </summary>
    Public Function EnEscapeChars(ByVal sValue As String) As String
        Try
            If String.IsNullOrEmpty(sValue) Then
                Return ""
            End If
            If sValue.IndexOf("'") >= 0 Then
                Return sValue.Replace("'", "''")
            End If
            Return sValue
        Catch ex As Exception
            Return sValue
        End Try
    End Function
    ''' <summary>
    ''' Reverses EnEscapeChars by collapsing doubled quotes: it''s gives it's. Replace scans left to
    ''' right without overlap, so four quotes in a row become two.
    ''' </summary>
    Public Function DeEscapeChars(ByVal sValue As String) As String
        Try
            If String.IsNullOrEmpty(sValue) Then
                Return ""
            End If
            If sValue.IndexOf("''") >= 0 Then
                Return sValue.Replace("''", "'")
            End If
            Return sValue
        Catch ex As Exception
            Return sValue
        End Try
    End Function
    ''' <summary>
    ''' ServerVersion is read only on an open connection. A closed connection yields sDefaultValue
    ''' and is not reopened here.
    ''' </summary>
    Public Function GetDatabaseVersion(ByRef oConn As SqlConnection, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If oConn.State = ConnectionState.Open Then
                Return oConn.ServerVersion.ToString
            Else
                Return sDefaultValue
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取数据库版本号时出错", "", bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' OleDb variant. The text is whatever the OleDb provider reports as its server version, under
    ''' the same open-only rule.
    ''' </summary>
    Public Function GetDatabaseVersion(ByRef oConn As OleDbConnection, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If oConn.State = ConnectionState.Open Then
                Return oConn.ServerVersion.ToString
            Else
                Return sDefaultValue
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取数据库版本号时出错", "", bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Odbc variant under the same rule. The version text comes from the Odbc driver.
    ''' </summary>
    Public Function GetDatabaseVersion(ByRef oConn As OdbcConnection, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If oConn.State = ConnectionState.Open Then
                Return oConn.ServerVersion.ToString
            Else
                Return sDefaultValue
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取数据库版本号时出错", "", bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Getters for the settings as last loaded or assigned. The port is returned as text, as
    ''' stored.
    ''' </summary>
    Public Function GetDatabaseDriver() As String
        Return psDB_Driver
    End Function
    Public Function GetDatabaseServerName() As String
        Return psDB_ServerName
    End Function
    Public Function GetDatabaseServerPort() As String
        Return psDB_ServerPort
    End Function
    Public Function GetDatabaseName() As String
        Return psDB_DatabaseName
    End Function
    Public Function GetDatabaseUID() As String
        Return psDB_UID
    End Function
    ''' <summary>
    ''' Switches SQL logging. While pbDB_Debug is True, the data methods pass their SQL text to
    ''' poEx.SaveEvent under "DB Debug".
    ''' </summary>
    Public Property Debug() As Boolean
        Get
            Debug = pbDB_Debug
        End Get
        Set(ByVal Value As Boolean)
            pbDB_Debug = Value
        End Set
    End Property
#End Region

#Region "=========== 判断数据库是否为打开状态 ============="
    ''' <summary>
    ''' Reports whether a caller's connection is open. Nothing gives False instead of an error, and
    ''' states such as Connecting or Broken also count as not open.
    ''' </summary>
    Public Function IsOpen(ByRef oConn As SqlConnection, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If oConn Is Nothing Then
                Return False
            Else
                If oConn.State = ConnectionState.Open Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, "IsOpen:SqlClient", "判断连接对象是否为打开状态.", "", bShowException, True)
            Return False
        End Try
    End Function
    Public Function IsOpen(ByRef oConn As OleDbConnection, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If oConn Is Nothing Then
                Return False
            Else
                If oConn.State = ConnectionState.Open Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, "IsOpen:OleDbConnection", "判断连接对象是否为打开状态.", "", bShowException, True)
            Return False
        End Try
    End Function
    Public Function IsOpen(ByRef oConn As OdbcConnection, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If oConn Is Nothing Then
                Return False
            Else
                If oConn.State = ConnectionState.Open Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            poEx.Show(ex, "IsOpen:OdbcConnection", "判断连接对象是否为打开状态.", "", bShowException, True)
            Return False
        End Try
    End Function
#End Region

#Region "=========== SqlClient ============="
    ''' <summary>
    ''' Returns an open SqlDataReader, which the caller must close. While it is open, the connection
    ''' cannot run another command unless multiple active result sets are enabled. A closed
    ''' connection is first reopened through ReOpenDB. On error the result is Nothing, so callers
    ''' must check before reading.
    ''' </summary>
    Public Function ExecuteQuery(ByRef oConn As SqlConnection, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As SqlDataReader
        Try
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New SqlCommand(sSQL, oConn)
            Dim dr = oCmd.ExecuteReader()
            ' Disposing the command does not close the reader that ExecuteReader has already
            ' returned, so the reader stays usable.
            oCmd.Dispose()
            ' Logging happens after execution here. A failing statement is not written by this
            ' step; the handler passes it to poEx.Show instead.
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Return dr
        Catch ex As Exception
            poEx.Show(ex, "ExecuteQuery:SqlClient", "执行查询语句时出错.", sSQL, bShowException, True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as text. No rows (Nothing from ExecuteScalar), a
    ''' DBNull value and an error all produce sDefaultValue, so the result alone cannot tell these
    ''' cases apart.
    ''' </summary>
    Public Function ExecuteScalar(ByRef oConn As SqlConnection, ByVal sSQL As String, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New SqlCommand(sSQL, oConn)
            Dim oValue As Object = oCmd.ExecuteScalar
            Dim sReturn As String = FmtFV(oValue, sDefaultValue)
            oCmd.Dispose()
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Return sReturn
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalar:SqlClient", "执行查询语句时出错.", sSQL, bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Reads up to nine named columns from the first row into the paired ByRef strings. Each sFVnn
    ''' is both input and output: its incoming value is the fallback when the column is DBNull.
    ''' Pairs with an empty name are skipped. When the query returns no rows, all outputs keep their
    ''' incoming values and the method still returns True.
    ''' </summary>
    Public Function ExecuteScalarEx(ByRef oConn As SqlConnection, ByVal sSQL As String, Optional ByVal sFN01 As String = "", Optional ByRef sFV01 As String = "", Optional ByVal sFN02 As String = "", Optional ByRef sFV02 As String = "", Optional ByVal sFN03 As String = "", Optional ByRef sFV03 As String = "", Optional ByVal sFN04 As String = "", Optional ByRef sFV04 As String = "", Optional ByVal sFN05 As String = "", Optional ByRef sFV05 As String = "", Optional ByVal sFN06 As String = "", Optional ByRef sFV06 As String = "", Optional ByVal sFN07 As String = "", Optional ByRef sFV07 As String = "", Optional ByVal sFN08 As String = "", Optional ByRef sFV08 As String = "", Optional ByVal sFN09 As String = "", Optional ByRef sFV09 As String = "", Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As New SqlDataAdapter
        Dim oDS As New DataSet
        Dim dRow As DataRow
        Dim sValue As Object
        Dim sField As String
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            ' Return Nothing in a Boolean function gives False, so an empty statement reports
            ' failure without touching the outputs.
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New SqlCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            ' Fill opens and closes the connection itself when needed, and it loads the whole
            ' result even though only row 0 is read.
            oDA.Fill(oDS)
            If oDS.Tables(0).Rows.Count > 0 Then
                If Not String.IsNullOrEmpty(sFN01) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN01
                    ' A column name missing from the result makes Item throw, which ends the
                    ' method with False. Outputs filled by earlier pairs keep their new values.
                    sValue = dRow.Item(sField)
                    ' Example: if sFV01 holds "N/A" on entry and the column is DBNull, sFV01 stays
                    ' "N/A"; if the column holds 42, it becomes "42".
                    sFV01 = FmtFV(sValue, sFV01)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN02) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN02
                    sValue = dRow.Item(sField)
                    sFV02 = FmtFV(sValue, sFV02)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN03) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN03
                    sValue = dRow.Item(sField)
                    sFV03 = FmtFV(sValue, sFV03)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN04) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN04
                    sValue = dRow.Item(sField)
                    sFV04 = FmtFV(sValue, sFV04)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN05) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN05
                    sValue = dRow.Item(sField)
                    sFV05 = FmtFV(sValue, sFV05)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN06) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN06
                    sValue = dRow.Item(sField)
                    sFV06 = FmtFV(sValue, sFV06)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN07) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN07
                    sValue = dRow.Item(sField)
                    sFV07 = FmtFV(sValue, sFV07)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN08) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN08
                    sValue = dRow.Item(sField)
                    sFV08 = FmtFV(sValue, sFV08)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN09) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN09
                    sValue = dRow.Item(sField)
                    sFV09 = FmtFV(sValue, sFV09)
                    dRow.Item(sField) = sValue
                End If
            End If
            oDS.Dispose()
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalarEx:SqlClient", "执行查询语句时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the first row through a dictionary. An empty dictionary receives every column of the
    ''' row, keyed by column name; Nothing is first replaced by a new one, which reaches the caller
    ''' through ByRef. A non-empty dictionary acts as a request list: only its existing keys are
    ''' read, and each current value is the fallback for DBNull.
    ''' </summary>
    Public Function ExecuteScalarEx(ByRef oConn As SqlConnection, ByVal sSQL As String, ByRef dicParams As Dictionary(Of String, String), Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            Dim iIdx As Integer
            Dim sFieldNames As String()
            Dim sFieldName As String
            Dim oValue As Object
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New SqlCommand(sSQL, oConn)
            Using oDR As SqlDataReader = oCmd.ExecuteReader
                ' Read is called before HasRows. With no rows, the dictionary is left unchanged
                ' and the method still returns True.
                oDR.Read()
                If oDR.HasRows Then
                    If dicParams Is Nothing Then
                        dicParams = New Dictionary(Of String, String)
                    End If
                    If dicParams.Count <= 0 Then
                        ' Add throws when the result has two columns with the same name, which
                        ' ends the method with False and keeps the entries already added.
                        For iIdx = 0 To oDR.FieldCount - 1
                            dicParams.Add(oDR.GetName(iIdx), FmtFV(oDR(iIdx), ""))
                        Next
                    Else
                        ' The keys are copied to an array first, so the loop does not enumerate
                        ' the same dictionary it assigns to.
                        sFieldNames = dicParams.Keys.ToArray
                        For iIdx = 0 To sFieldNames.Count - 1
                            sFieldName = sFieldNames(iIdx)
                            ' A requested key missing from the result makes Item throw. The method
                            ' then returns False, with the keys before it already updated.
                            oValue = oDR.Item(sFieldNames(iIdx))
                            dicParams.Item(sFieldNames(iIdx)) = FmtFV(oValue, dicParams.Item(sFieldNames(iIdx)))
                        Next
                    End If
                End If
            End Using
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalarEx:SqlClient", "执行查询语句并将第一行的结果以Dictionary参数返回时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs a statement that returns no rows. The SQL is logged before the empty check, so an empty
    ''' statement is logged and then returns False. The affected-row count is discarded, so True
    ''' means only that no exception occurred.
    ''' </summary>
    Public Function ExecuteNonQuery(ByRef oConn As SqlConnection, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New SqlCommand(sSQL, oConn)
            oCmd.ExecuteNonQuery()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteNonQuery:SqlClient", "执行查询语句时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Places one command on the caller's adapter, in the slot named by the keyword GetSqlCommand
    ''' returns for sSQL. SELECT, UPDATE, INSERT and DELETE are matched case-insensitively; anything
    ''' else leaves the adapter untouched and returns False. The connection is neither checked nor
    ''' opened here.
    ''' </summary>
    Public Function CreateDataAdapter(ByRef oConn As SqlConnection, ByRef oDA As SqlDataAdapter, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Dim oCmd As New SqlCommand(sSQL, oConn)
            ' The result is set to True before the Select Case, so the Case Else branch is the
            ' only non-exception path to False.
            CreateDataAdapter = True
            Select Case GetSqlCommand(sSQL).ToUpper
                Case "SELECT"
                    oDA.SelectCommand = oCmd
                Case "UPDATE"
                    oDA.UpdateCommand = oCmd
                Case "INSERT"
                    oDA.InsertCommand = oCmd
                Case "DELETE"
                    oDA.DeleteCommand = oCmd
                Case Else
                    CreateDataAdapter = False
            End Select
            oCmd.Dispose()
        Catch ex As Exception
            poEx.Show(ex, "CreateDataAdapter:SqlClient", "创建数据适配器时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills the caller's DataSet, which must already exist because Fill is called on it directly.
    ''' With a positive iMaxRecords and no table name, iStartRecord 20 and iMaxRecords 10 load
    ''' records 21 to 30 into a table named "DS". A table name alone loads the whole result into
    ''' that table; with neither, Fill uses its default table name.
    ''' </summary>
    Public Function DataSetFill(ByRef oConn As SqlConnection, ByRef oDS As DataSet, ByVal sSQL As String, Optional ByVal iStartRecord As Integer = 0, Optional ByVal iMaxRecords As Integer = 0, Optional ByVal sSrcTable As String = "", Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Dim oDA As New SqlDataAdapter
            ' There is no ReOpenDB here. Fill opens a closed connection for the call and closes it
            ' afterwards, and leaves an already open connection open.
            Dim oCmd As New SqlCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            ' In a paged fill, the skipped rows are still read from the server and discarded by
            ' the adapter, so a large iStartRecord costs as much as reading those rows.
            If iMaxRecords > 0 And sSrcTable <> "" Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, sSrcTable)
            ElseIf iMaxRecords > 0 And sSrcTable = "" Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, "DS")
            ElseIf iMaxRecords <= 0 And sSrcTable <> "" Then
                oDA.Fill(oDS, sSrcTable)
            Else
                oDA.Fill(oDS)
            End If
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "DataSetFill:SqlClient", "填充数据至DataSet时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads a query into a fresh DataSet and hands its first table to oDT, replacing the caller's
    ''' reference. A positive iMaxRecords pages as DataSetFill does; otherwise the whole result is
    ''' loaded. An empty statement returns False and leaves oDT unchanged.
    ''' </summary>
    Public Function DataTableFill(ByRef oConn As SqlConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByVal iStartRecord As Integer = 0, Optional ByVal iMaxRecords As Integer = 0, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As SqlDataAdapter
        Dim oDS As DataSet
        Dim oCmd As SqlCommand
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            oDA = New SqlDataAdapter
            oDS = New DataSet
            oCmd = New SqlCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            If iMaxRecords > 0 Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, "DS")
            Else
                oDA.Fill(oDS)
            End If
            ' Tables(0) is the table just filled, because the DataSet was created empty in this
            ' call.
            oDT = oDS.Tables(0)
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name & ":SqlClient", "填充数据至DataTable时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Pages a query and also reports its total size. The first Fill loads every row so iRows can
    ''' count them; a second Fill loads one page when both iPageSize and iPageCurrent are positive.
    ''' Example: iPageSize 20 and iPageCurrent 3 start at 20 * (3 - 1) = 40 and return records 41 to
    ''' 60, while iRows holds the full count. Otherwise oDT receives the full result.
    ''' </summary>
    Public Function DataTableFill2(ByRef oConn As SqlConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByRef iRows As Integer = 0, Optional ByVal iPageSize As Integer = 0, Optional ByVal iPageCurrent As Integer = 1, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As SqlDataAdapter
        Dim oDS As DataSet
        Dim oCmd As SqlCommand
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            oDA = New SqlDataAdapter
            oDS = New DataSet
            oCmd = New SqlCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            oDA.Fill(oDS)
            iRows = oDS.Tables(0).Rows.Count
            If iPageSize > 0 And iPageCurrent > 0 Then
                ' A new DataSet keeps the page apart from the full table already loaded. The query
                ' runs a second time on the server for this fill.
                oDS = New DataSet
                oDA.Fill(oDS, iPageSize * (iPageCurrent - 1), iPageSize, "DS")
            End If
            oDT = oDS.Tables(0)
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name & ":SqlClient", "填充数据至DataTable时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    Public Function Insert(ByRef oConn As SqlConnection, ByVal sTName As String, ByRef oData As Dictionary(Of String, Object)) As Boolean
        Try
            If String.IsNullOrEmpty(sTName) Then
                Return False
            End If
            If oData Is Nothing Then
                Return False
            End If
            If oData.Count <= 0 Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim sSQL As String, sFNames As String = "", sFValues As String = ""
            Dim oCmd As New SqlCommand("", oConn)
            ' Example: {Title:"Pen", Qty:30, Active:True} on table T produces Insert Into T
            ' (Title,Qty,Active) Values (@p0,30,@p1); with @p0 = "Pen" and @p1 = True.
            For Each oFieldValue As KeyValuePair(Of String, Object) In oData
                If TypeOf oFieldValue.Value Is String Or TypeOf oFieldValue.Value Is Char Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        If String.IsNullOrEmpty(oFieldValue.Value) Then
                            sFValues &= ",''"
                        Else
                            ' The placeholder number is read from Parameters.Count before the
                            ' parameter is added, so the name in the SQL and the name given to
                            ' AddWithValue match: the first gives @p0, the next @p1.
                            sFValues &= ",@p" & oCmd.Parameters.Count
                            oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value.ToString)
                        End If
                    Else
                        sFNames &= oFieldValue.Key
                        If String.IsNullOrEmpty(oFieldValue.Value) Then
                            sFValues &= "''"
                        Else
                            sFValues &= "@p" & oCmd.Parameters.Count
                            oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value.ToString)
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is DateTime Then
                    ' Other dates are written as their ToString text inside quotes, so the server
                    ' has to accept the date format produced on this machine.
                    If oFieldValue.Value = DateTime.MinValue Or oFieldValue.Value = DateTime.MaxValue Then
                        If sFNames.Length > 0 Then
                            sFNames &= "," & oFieldValue.Key
                            sFValues &= ",null"
                        Else
                            sFNames &= oFieldValue.Key
                            sFValues &= "null"
                        End If
                    Else
                        If sFNames.Length > 0 Then
                            sFNames &= "," & oFieldValue.Key
                            sFValues &= ",'" & oFieldValue.Value.ToString & "'"
                        Else
                            sFNames &= oFieldValue.Key
                            sFValues &= "'" & oFieldValue.Value.ToString & "'"
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is Integer Or _
                       TypeOf oFieldValue.Value Is Short Or _
                       TypeOf oFieldValue.Value Is Int32 Or _
                       TypeOf oFieldValue.Value Is Long Or _
                       TypeOf oFieldValue.Value Is Single Or _
                       TypeOf oFieldValue.Value Is Double Or _
                       TypeOf oFieldValue.Value Is Decimal Or _
                       TypeOf oFieldValue.Value Is SByte Or _
                       TypeOf oFieldValue.Value Is Byte Or _
                       TypeOf oFieldValue.Value Is UInt16 Or _
                       TypeOf oFieldValue.Value Is UInt32 Or _
                       TypeOf oFieldValue.Value Is UInt64 Then
                    ' Numbers join the VALUES text through &, which converts them with CStr.
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= "," & oFieldValue.Value
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= oFieldValue.Value
                    End If
                ElseIf TypeOf oFieldValue.Value Is Boolean Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= ",@p" & oCmd.Parameters.Count
                        oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value)
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= "@p" & oCmd.Parameters.Count
                        oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value)
                    End If
                Else
                    ' This branch also takes Nothing, since TypeOf Nothing matches none of the
                    ' tests above, so a null entry is stored as an empty string rather than SQL
                    ' null.
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= ",''"
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= "''"
                    End If
                End If
            Next
            ' Both lists grow together, one entry per dictionary item, so this check passes for
            ' any non-empty dictionary. The debug log shows placeholders, not the parameter
            ' values.
            If sFNames.Length > 0 And sFValues.Length > 0 Then
                sSQL = "Insert Into " & sTName & " (" & sFNames & ") Values (" & sFValues & ");"
                If pbDB_Debug Then
                    poEx.SaveEvent("DB Debug", sSQL)
                End If
                oCmd.CommandText = sSQL
                oCmd.ExecuteNonQuery()
                oCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Insert takes no display flag, so errors reach poEx.Show with False for display.
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "向表中插入数据行时出错了", "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds one UPDATE from the dictionary. Strings and Booleans become parameters, numbers are
    ''' inline, DateTime is quoted text or null for MinValue and MaxValue, and other values become
    ''' quoted ToString text. Unlike Insert, an empty string is still sent as a parameter.
    ''' sCondition is placed after Where exactly as given.
    ''' </summary>
    Public Function Update(ByRef oConn As SqlConnection, ByVal sTName As String, ByRef oData As Dictionary(Of String, Object), Optional ByVal sCondition As String = "") As Boolean
        Try
            If String.IsNullOrEmpty(sTName) Then
                Return False
            End If
            If oData Is Nothing Then
                Return False
            End If
            If oData.Count <= 0 Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim sSQL As String, sData As String = ""
            Dim oCmd As New SqlCommand("", oConn)
            For Each oFieldValue As KeyValuePair(Of String, Object) In oData
                If TypeOf oFieldValue.Value Is String Or TypeOf oFieldValue.Value Is Char Then
                    If sData.Length > 0 Then
                        ' Example: {Title:"Pen", Qty:5} on table T with sCondition "ID=7" gives
                        ' Update T Set Title=@p0,Qty=5 Where ID=7; with @p0 = "Pen".
                        sData &= String.Format(",{0}=@p{1}", oFieldValue.Key, oCmd.Parameters.Count)
                        oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value.ToString)
                    Else
                        sData &= String.Format("{0}=@p{1}", oFieldValue.Key, oCmd.Parameters.Count)
                        oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value.ToString)
                    End If
                ElseIf TypeOf oFieldValue.Value Is DateTime Then
                    If oFieldValue.Value = DateTime.MinValue Or oFieldValue.Value = DateTime.MaxValue Then
                        If sData.Length > 0 Then
                            sData &= String.Format(",{0}=null", oFieldValue.Key)
                        Else
                            sData &= String.Format("{0}=null", oFieldValue.Key)
                        End If
                    Else
                        If sData.Length > 0 Then
                            sData &= String.Format(",{0}='{1}'", oFieldValue.Key, oFieldValue.Value.ToString)
                        Else
                            sData &= String.Format("{0}='{1}'", oFieldValue.Key, oFieldValue.Value.ToString)
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is Integer Or _
                   TypeOf oFieldValue.Value Is Short Or _
                   TypeOf oFieldValue.Value Is Int32 Or _
                   TypeOf oFieldValue.Value Is Long Or _
                   TypeOf oFieldValue.Value Is Single Or _
                   TypeOf oFieldValue.Value Is Double Or _
                   TypeOf oFieldValue.Value Is Decimal Or _
                   TypeOf oFieldValue.Value Is SByte Or _
                   TypeOf oFieldValue.Value Is Byte Or _
                   TypeOf oFieldValue.Value Is UInt16 Or _
                   TypeOf oFieldValue.Value Is UInt32 Or _
                   TypeOf oFieldValue.Value Is UInt64 Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}={1}", oFieldValue.Key, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}={1}", oFieldValue.Key, oFieldValue.Value)
                    End If
                ElseIf TypeOf oFieldValue.Value Is Boolean Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}=@p{1}", oFieldValue.Key, oCmd.Parameters.Count)
                        oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}=@p{1}", oFieldValue.Key, oCmd.Parameters.Count)
                        oCmd.Parameters.AddWithValue("@p" & oCmd.Parameters.Count, oFieldValue.Value)
                    End If
                Else
                    ' Nothing also lands here. String.Format writes it as empty text, so the
                    ' column is set to ''.
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}='{1}'", oFieldValue.Key, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}='{1}'", oFieldValue.Key, oFieldValue.Value)
                    End If
                End If
            Next
            If sData.Length > 0 Then
                sSQL = String.Format("Update {0} Set {1} Where {2};", sTName, sData, sCondition)
                If pbDB_Debug Then
                    poEx.SaveEvent("DB Debug", sSQL)
                End If
                oCmd.CommandText = sSQL
                oCmd.ExecuteNonQuery()
                oCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "更新数据行时出错了", "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Interactive backup. It is blocked for the "BS" model, compared case-sensitively here unlike
    ''' in the constructors. The psDB_Bak_ fields are reset, the backup dialog is shown, and the
    ''' backup reads its settings back from those fields. An empty database name after the dialog
    ''' returns False; otherwise the full overload runs with the stored options.
    ''' </summary>
    Public Function DataBaseBackup(ByRef oConn As SqlConnection, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If psModel = "BS" Then
                Return False
            End If
            Init_DB_Bak_Para()
            Dim oFrm As New Frm_DB_MsSQL_Backup
            oFrm.ShowDialog()
            ' Because the fields were reset just before the dialog, a database name present here
            ' was set while the dialog was open.
            If psDB_Bak_DatabaseName = "" Then
                Return False
            Else
                Return DataBaseBackup(oConn, psDB_Bak_DatabaseName, psDB_Bak_BackupPath, psDB_Bak_BackupName, psDB_Bak_MappedDrive, psDB_Bak_MappedPath, _
                                      psDB_Bak_ShareUserID, psDB_Bak_ShareUserPwd, pbDB_Bak_CheckSum, pbDB_Bak_Differential, pbDB_Bak_Compression, pbDB_Bak_OverWrite, bShowException)
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "备份数据库时出错.", "", bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' These defaults match the optional parameters of the full DataBaseBackup overloads: checksum
    ''' and overwrite on, differential and compression off, and every text value empty.
    ''' </summary>
    Private Sub Init_DB_Bak_Para()
        psDB_Bak_DatabaseName = ""
        psDB_Bak_BackupPath = ""
        psDB_Bak_BackupName = ""
        psDB_Bak_MappedDrive = ""
        psDB_Bak_MappedPath = ""
        psDB_Bak_ShareUserID = ""
        psDB_Bak_ShareUserPwd = ""
        pbDB_Bak_CheckSum = True
        pbDB_Bak_Differential = False
        pbDB_Bak_Compression = False
        pbDB_Bak_OverWrite = True
    End Sub
    ''' <summary>
    ''' Wraps a value in double quotes for a cmd.exe command line. A value holding a double quote,
    ''' carriage return or line feed raises ArgumentException, since any of these would end the
    ''' quoted token or the line. The backup methods let that exception reach their handlers, which
    ''' restore the server options. Example: C:\Bak becomes "C:\Bak".
    ''' </summary>
    Private Function CmdArg(ByVal sValue As String) As String
        If sValue.IndexOfAny(New Char() {""""c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Throw New ArgumentException("命令参数中包含无效字符.")
        End If
        Return """" & sValue & """"
    End Function
    ''' <summary>
    ''' Backs up a database with T-SQL BACKUP DATABASE on the server behind oConn, so every path is
    ''' a path on that server. Folder creation and drive mapping run as cmd commands through
    ''' xp_cmdshell, which is switched on for the duration through sp_configure and restored
    ''' afterwards. Messages appear only when bShowException is True; failures return False.
    ''' </summary>
    Public Function DataBaseBackup(ByRef oConn As SqlConnection, _
                                    ByVal sDBName As String, _
                                    ByVal sDBBackupPath As String, _
                                    Optional ByVal sDBBackupName As String = "", _
                                    Optional ByVal sMappedDrive As String = "", _
                                    Optional ByVal sMappedPath As String = "", _
                                    Optional ByVal sShareUserID As String = "", _
                                    Optional ByVal sShareUserPwd As String = "", _
                                    Optional ByVal bCheckSum As Boolean = True, _
                                    Optional ByVal bDifferential As Boolean = False, _
                                    Optional ByVal bCompression As Boolean = False, _
                                    Optional ByVal bOverWrite As Boolean = True, _
                                    Optional ByVal bShowException As Boolean = False) As Boolean
        ' The function result is set to False first, so a run that ends in the handler returns
        ' False.
        DataBaseBackup = False
        Dim oCmd As New SqlCommand
        ' Both saved states start as "1", so an error before they are read makes the handler skip
        ' the restore steps.
        Dim sState As String = "1", sState2 As String = "1"
        Try
            Dim sBackupFile As String, sTmpFile As String = ""
            Dim sOption As String = ""
            sMappedDrive = sMappedDrive.Trim
            ' The connection must already be open; unlike the query helpers, this method does not
            ' reopen it.
            If oConn.State <> ConnectionState.Open Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "数据库未连接，请先连接数据库后再试！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            If sDBName = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "数据库名未指定，请指定数据库名！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            sDBBackupPath = poEx.FmtPath(sDBBackupPath & "\", "\", False)
            ' Without a name, the file becomes the database name, an underscore, a YYYYMMDD_HHNNSS
            ' timestamp and .bak, or .diff.bak for a differential backup, for example
            ' Sales_<timestamp>.diff.bak.
            If sDBBackupName = "" Then
                If bDifferential Then
                    sDBBackupName = sDBName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".diff.bak"
                Else
                    sDBBackupName = sDBName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".bak"
                End If
            End If
            sBackupFile = poEx.FmtPath(sDBBackupPath & "\" & sDBBackupName, "\", False)
            ' An empty result from FmtPath is treated as an unusable target and stops the backup
            ' before any server setting changes.
            If sBackupFile = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "请指定完整的数据库备份路径及名称！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            ' This one command object carries every server call below. The SP_Configure reads and
            ' writes overwrite its CommandText each time.
            oCmd.Connection = oConn
            ' xp_cmdshell is an advanced option, so "show advanced options" must be on before it
            ' can be changed. Both previous values are kept for restoring, and a read error yields
            ' "", which counts as not "1".
            sState = Me.SP_Configure(oCmd, "show advanced options")
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = "1"
            End If
            sState2 = Me.SP_Configure(oCmd, "xp_cmdshell")
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = "1"
            End If
            ' Mapping needs both drive and share. An existing mapping on that letter is removed
            ' first, so net use is not blocked by the old one.
            If sMappedDrive <> "" And sMappedPath <> "" Then
                '删除已映射的盘符
                sTmpFile = "if exist " & CmdArg(sMappedDrive) & " net use " & CmdArg(sMappedDrive) & " /delete"
                ' The cmd line is placed inside a T-SQL string literal, so its single quotes are
                ' doubled; the double quotes come from CmdArg.
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
                '映射缓存盘符
                sTmpFile = "net use " & CmdArg(sMappedDrive) & " " & CmdArg(sMappedPath)
                ' net use takes the password right after the share and the account as /user:,
                ' giving for example net use "Z:" "share" "pwd" /user:"name".
                If sShareUserPwd <> "" Then
                    sTmpFile &= " " & CmdArg(sShareUserPwd)
                End If
                If sShareUserID <> "" Then
                    sTmpFile &= " /user:" & CmdArg(sShareUserID)
                End If
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            End If
            ' Creates the backup folder on the server when it is absent, before BACKUP writes to
            ' it.
            sTmpFile = "if not exist " & CmdArg(sDBBackupPath) & " md " & CmdArg(sDBBackupPath)
            oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
            oCmd.ExecuteNonQuery()
            Application.DoEvents()
            ' Options join into one WITH clause. CHECKSUM with Init gives " With CHECKSUM, Init";
            ' all four give " With CHECKSUM, DIFFERENTIAL, COMPRESSION, Init". Init overwrites
            ' backup sets already in the file, while without it BACKUP appends to them.
            If bCheckSum Then
                sOption = " With CHECKSUM"
            End If
            If bDifferential Then
                If sOption = "" Then
                    sOption = " With DIFFERENTIAL"
                Else
                    sOption &= ", DIFFERENTIAL"
                End If
            End If
            If bCompression Then
                If sOption = "" Then
                    sOption = " With COMPRESSION"
                Else
                    sOption &= ", COMPRESSION"
                End If
            End If
            If bOverWrite Then
                If sOption = "" Then
                    sOption = " With Init"
                Else
                    sOption &= ", Init"
                End If
            End If
            ' The database name is bracketed with ] doubled and the file path quoted with '
            ' doubled, so names containing those characters stay intact inside the statement.
            oCmd.CommandText = "backup database [" & sDBName.Replace("]", "]]") & "] to disk='" & sBackupFile.Replace("'", "''") & "' " & sOption
            oCmd.ExecuteNonQuery()
            Application.DoEvents()
            ' Unmapping depends on the drive alone; the "if exist" test makes it a no-op when
            ' nothing is mapped on that letter.
            If sMappedDrive <> "" Then
                '删除已映射的盘符
                sTmpFile = "if exist " & CmdArg(sMappedDrive) & " net use " & CmdArg(sMappedDrive) & " /delete"
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            End If
            ' Restore runs in reverse order: xp_cmdshell is reset while advanced options are still
            ' visible, then advanced options go back to their saved value.
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
            End If
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
            oCmd.Dispose()
            If bShowException Then
                If sMappedDrive <> "" And sMappedPath <> "" Then
                    ' For a mapped backup, the displayed path swaps its first two characters, the
                    ' drive letter and colon, for sMappedPath, so Z:\Bak\a.bak is shown as
                    ' sMappedPath followed by \Bak\a.bak.
                    sBackupFile = sBackupFile.Replace(sBackupFile.Substring(0, 2), sMappedPath)
                    sBackupFile = poEx.FmtPath(sBackupFile, "\", False)
                    poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                            "存储路径: " & sBackupFile, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                            "存储路径: " & sBackupFile & vbCrLf & vbCrLf & _
                            "附: 存储路径一般指服务器上的路径（网络备份除外）。", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            Return True
        Catch ex As Exception
            ' The handler restores both options, in the same order as the normal path, only when
            ' they were read and were not already "1". The function result stays False.
            poEx.Show(ex, "DataBaseBackup:SqlClient", "备份数据库时出错.", "", bShowException, True)
            '出错时也还原服务器的配置
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
            End If
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
        End Try
    End Function
    ''' <summary>
    ''' OleDb version of the full backup. The same statements go through an OleDbCommand, so the
    ''' connection must reach a SQL Server that accepts them. The Access driver is refused before
    ''' anything runs, and unlike the SqlClient version, no DoEvents calls sit between the steps.
    ''' </summary>
    Public Function DataBaseBackup(ByRef oConn As OleDbConnection, ByVal sDBName As String, ByVal sDBBackupPath As String, Optional ByVal sDBBackupName As String = "", Optional ByVal sMappedDrive As String = "", Optional ByVal sMappedPath As String = "", Optional ByVal sShareUserID As String = "", Optional ByVal sShareUserPwd As String = "", Optional ByVal bCheckSum As Boolean = True, Optional ByVal bDifferential As Boolean = False, Optional ByVal bCompression As Boolean = False, Optional ByVal bOverWrite As Boolean = True, Optional ByVal bShowException As Boolean = False) As Boolean
        DataBaseBackup = False
        Dim oCmd As New OleDbCommand
        Dim sState As String = "1", sState2 As String = "1"
        Try
            If psDB_Driver.ToUpper = "ACCESS" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "此连接不支持Access数据库备份！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            Dim sBackupFile As String, sTmpFile As String = ""
            Dim sOption As String = ""
            sMappedDrive = sMappedDrive.Trim
            If oConn.State <> ConnectionState.Open Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "数据库未连接，请先连接数据库后再试！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            If sDBName = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "数据库名未指定，请指定数据库名！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            sDBBackupPath = poEx.FmtPath(sDBBackupPath & "\", "\", False)
            If sDBBackupName = "" Then
                If bDifferential Then
                    sDBBackupName = sDBName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".diff.bak"
                Else
                    sDBBackupName = sDBName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".bak"
                End If
            End If
            sBackupFile = poEx.FmtPath(sDBBackupPath & "\" & sDBBackupName, "\", False)
            If sBackupFile = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "请指定完整的数据库备份路径及名称！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            oCmd.Connection = oConn
            ' These calls pick the SP_Configure overload that takes an OleDbCommand, which reuses
            ' oCmd and overwrites its text each time.
            sState = Me.SP_Configure(oCmd, "show advanced options")
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = "1"
            End If
            sState2 = Me.SP_Configure(oCmd, "xp_cmdshell")
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = "1"
            End If
            If sMappedDrive <> "" And sMappedPath <> "" Then
                '删除已映射的盘符
                sTmpFile = "if exist " & CmdArg(sMappedDrive) & " net use " & CmdArg(sMappedDrive) & " /delete"
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
                '映射缓存盘符
                sTmpFile = "net use " & CmdArg(sMappedDrive) & " " & CmdArg(sMappedPath)
                If sShareUserPwd <> "" Then
                    sTmpFile &= " " & CmdArg(sShareUserPwd)
                End If
                If sShareUserID <> "" Then
                    sTmpFile &= " /user:" & CmdArg(sShareUserID)
                End If
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
            End If
            sTmpFile = "if not exist " & CmdArg(sDBBackupPath) & " md " & CmdArg(sDBBackupPath)
            oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
            oCmd.ExecuteNonQuery()
            If bCheckSum Then
                sOption = " With CHECKSUM"
            End If
            If bDifferential Then
                If sOption = "" Then
                    sOption = " With DIFFERENTIAL"
                Else
                    sOption &= ", DIFFERENTIAL"
                End If
            End If
            If bCompression Then
                If sOption = "" Then
                    sOption = " With COMPRESSION"
                Else
                    sOption &= ", COMPRESSION"
                End If
            End If
            If bOverWrite Then
                If sOption = "" Then
                    sOption = " With Init"
                Else
                    sOption &= ", Init"
                End If
            End If
            ' Same statement shape as the SqlClient version; the OleDb provider passes it to the
            ' server unchanged.
            oCmd.CommandText = "backup database [" & sDBName.Replace("]", "]]") & "] to disk='" & sBackupFile.Replace("'", "''") & "' " & sOption
            oCmd.ExecuteNonQuery()
            If sMappedDrive <> "" Then
                '删除已映射的盘符
                sTmpFile = "if exist " & CmdArg(sMappedDrive) & " net use " & CmdArg(sMappedDrive) & " /delete"
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
            End If
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
            End If
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
            oCmd.Dispose()
            If bShowException Then
                If sMappedDrive <> "" And sMappedPath <> "" Then
                    sBackupFile = sBackupFile.Replace(sBackupFile.Substring(0, 2), sMappedPath)
                    sBackupFile = poEx.FmtPath(sBackupFile, "\", False)
                    poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                        "存储路径: " & sBackupFile, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                            "存储路径: " & sBackupFile & vbCrLf & vbCrLf & _
                            "附: 存储路径一般指服务器上的路径（网络备份除外）。", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            Return True
        Catch ex As Exception
            ' The handler restores server options the same way as the SqlClient version, through
            ' the OleDbCommand overloads.
            poEx.Show(ex, "DataBaseBackup:OleDb", "备份数据库时出错.", "", bShowException, True)
            '出错时也还原服务器的配置
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
            End If
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
        End Try
    End Function
    ''' <summary>
    ''' Odbc version of the full backup: same steps, sent through an OdbcCommand, with the Access
    ''' driver refused up front. The connection must be open and must reach a SQL Server, since
    ''' sys.configurations, sp_configure and xp_cmdshell are all server-side.
    ''' </summary>
    Public Function DataBaseBackup(ByRef oConn As OdbcConnection, ByVal sDBName As String, ByVal sDBBackupPath As String, Optional ByVal sDBBackupName As String = "", Optional ByVal sMappedDrive As String = "", Optional ByVal sMappedPath As String = "", Optional ByVal sShareUserID As String = "", Optional ByVal sShareUserPwd As String = "", Optional ByVal bCheckSum As Boolean = True, Optional ByVal bDifferential As Boolean = False, Optional ByVal bCompression As Boolean = False, Optional ByVal bOverWrite As Boolean = True, Optional ByVal bShowException As Boolean = False) As Boolean
        DataBaseBackup = False
        Dim oCmd As New OdbcCommand
        Dim sState As String = "1", sState2 As String = "1"
        Try
            If psDB_Driver.ToUpper = "ACCESS" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "不支持备份以Odbc驱动连接的Access数据库！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            Dim sBackupFile As String, sTmpFile As String = ""
            Dim sOption As String = ""
            sMappedDrive = sMappedDrive.Trim
            If oConn.State <> ConnectionState.Open Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "数据库未连接，请先连接数据库后再试！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            If sDBName = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "数据库名未指定，请指定数据库名！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            sDBBackupPath = poEx.FmtPath(sDBBackupPath & "\", "\", False)
            If sDBBackupName = "" Then
                If bDifferential Then
                    sDBBackupName = sDBName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".diff.bak"
                Else
                    sDBBackupName = sDBName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".bak"
                End If
            End If
            sBackupFile = poEx.FmtPath(sDBBackupPath & "\" & sDBBackupName, "\", False)
            If sBackupFile = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "请指定完整的数据库备份路径及名称！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            oCmd.Connection = oConn
            ' These reads and writes use the OdbcCommand overload of SP_Configure and share oCmd
            ' with the steps below.
            sState = Me.SP_Configure(oCmd, "show advanced options")
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = "1"
            End If
            sState2 = Me.SP_Configure(oCmd, "xp_cmdshell")
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = "1"
            End If
            If sMappedDrive <> "" And sMappedPath <> "" Then
                '删除已映射的盘符
                sTmpFile = "if exist " & CmdArg(sMappedDrive) & " net use " & CmdArg(sMappedDrive) & " /delete"
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
                '映射缓存盘符
                sTmpFile = "net use " & CmdArg(sMappedDrive) & " " & CmdArg(sMappedPath)
                If sShareUserPwd <> "" Then
                    sTmpFile &= " " & CmdArg(sShareUserPwd)
                End If
                If sShareUserID <> "" Then
                    sTmpFile &= " /user:" & CmdArg(sShareUserID)
                End If
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
            End If
            sTmpFile = "if not exist " & CmdArg(sDBBackupPath) & " md " & CmdArg(sDBBackupPath)
            oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
            oCmd.ExecuteNonQuery()
            If bCheckSum Then
                sOption = " With CHECKSUM"
            End If
            If bDifferential Then
                If sOption = "" Then
                    sOption = " With DIFFERENTIAL"
                Else
                    sOption &= ", DIFFERENTIAL"
                End If
            End If
            If bCompression Then
                If sOption = "" Then
                    sOption = " With COMPRESSION"
                Else
                    sOption &= ", COMPRESSION"
                End If
            End If
            If bOverWrite Then
                If sOption = "" Then
                    sOption = " With Init"
                Else
                    sOption &= ", Init"
                End If
            End If
            ' The backup statement is built as in the other providers: bracketed name, quoted path
            ' and the accumulated WITH options.
            oCmd.CommandText = "backup database [" & sDBName.Replace("]", "]]") & "] to disk='" & sBackupFile.Replace("'", "''") & "' " & sOption
            oCmd.ExecuteNonQuery()
            If sMappedDrive <> "" Then
                '删除已映射的盘符
                sTmpFile = "if exist " & CmdArg(sMappedDrive) & " net use " & CmdArg(sMappedDrive) & " /delete"
                oCmd.CommandText = "xp_cmdshell '" & sTmpFile.Replace("'", "''") & "'"
                oCmd.ExecuteNonQuery()
            End If
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
            End If
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
            oCmd.Dispose()
            If bShowException Then
                If sMappedDrive <> "" And sMappedPath <> "" Then
                    sBackupFile = sBackupFile.Replace(sBackupFile.Substring(0, 2), sMappedPath)
                    sBackupFile = poEx.FmtPath(sBackupFile, "\", False)
                    poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                        "存储路径: " & sBackupFile, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                            "存储路径: " & sBackupFile & vbCrLf & vbCrLf & _
                            "附: 存储路径一般指服务器上的路径（网络备份除外）。", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            Return True
        Catch ex As Exception
            ' On error, the saved states are written back through the same command before the
            ' method returns False.
            poEx.Show(ex, "DataBaseBackup:ODBC", "备份数据库时出错.", "", bShowException, True)
            '出错时也还原服务器的配置
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
            End If
            If sState <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads or writes a server option by name. Get runs a SELECT on sys.configurations and returns
    ''' the value as text through FmtFV, so an unknown name gives ""; errors also give "". Set runs
    ''' sp_configure and then RECONFIGURE. sName is placed inside quotes as given, and sValue is
    ''' appended unquoted, so it must be a number such as 1 or 0.
    ''' </summary>
    Public Property SP_Configure(ByVal oConn As SqlConnection, ByVal sName As String, Optional ByVal bShowException As Boolean = False) As String
        Get
            Try
                Dim oCmd As New SqlCommand
                oCmd.Connection = oConn
                ' The value column holds the configured value, which sp_configure changes at once,
                ' so a read right after a Set shows the new number.
                oCmd.CommandText = "select value from sys.configurations where name='" & sName & "'"
                Dim oValue As Object = oCmd.ExecuteScalar
                Dim sRet As String = FmtFV(oValue)
                Return sRet
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取SQL配置信息时出错.", "", bShowException, True)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                Dim oCmd As New SqlCommand
                oCmd.Connection = oConn
                oCmd.CommandText = "sp_configure '" & sName & "'," & sValue
                oCmd.ExecuteNonQuery()
                ' RECONFIGURE follows because sp_configure alone only records the configured
                ' value; the running value changes once RECONFIGURE runs.
                oCmd.CommandText = "RECONFIGURE"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "设置SQL配置信息时出错.", "", bShowException, True)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same as the connection overload, but it reuses the caller's command and overwrites its
    ''' CommandText, so callers must set CommandText again before running their own statement.
    ''' Errors are reported with False for display, whatever bShowException says.
    ''' </summary>
    Public Property SP_Configure(ByVal oCmd As SqlCommand, ByVal sName As String, Optional ByVal bShowException As Boolean = False) As String
        Get
            Try
                oCmd.CommandText = "select value from sys.configurations where name='" & sName & "'"
                Dim oValue As Object = oCmd.ExecuteScalar
                Dim sRet As String = FmtFV(oValue)
                Return sRet
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取SQL配置信息时出错.", "", False, True)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                oCmd.CommandText = "sp_configure '" & sName & "'," & sValue
                oCmd.ExecuteNonQuery()
                oCmd.CommandText = "RECONFIGURE"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "设置SQL配置信息时出错.", "", False, True)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' OleDb overload. It sends the same T-SQL through a new OleDbCommand, so it works only where
    ''' the OleDb connection points at SQL Server.
    ''' </summary>
    Public Property SP_Configure(ByVal oConn As OleDbConnection, ByVal sName As String, Optional ByVal bShowException As Boolean = False) As String
        Get
            Try
                Dim oCmd As New OleDbCommand
                oCmd.Connection = oConn
                oCmd.CommandText = "select value from sys.configurations where name='" & sName & "'"
                Dim oValue As Object = oCmd.ExecuteScalar
                Dim sRet As String = FmtFV(oValue)
                Return sRet
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取SQL配置信息时出错.", "", bShowException, True)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                Dim oCmd As New OleDbCommand
                oCmd.Connection = oConn
                oCmd.CommandText = "sp_configure '" & sName & "'," & sValue
                oCmd.ExecuteNonQuery()
                oCmd.CommandText = "RECONFIGURE"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "设置SQL配置信息时出错.", "", bShowException, True)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' OleDb command overload; like the SqlClient one, it overwrites the caller's CommandText and
    ''' ignores bShowException.
    ''' </summary>
    Public Property SP_Configure(ByVal oCmd As OleDbCommand, ByVal sName As String, Optional ByVal bShowException As Boolean = False) As String
        Get
            Try
                oCmd.CommandText = "select value from sys.configurations where name='" & sName & "'"
                Dim oValue As Object = oCmd.ExecuteScalar
                Dim sRet As String = FmtFV(oValue)
                Return sRet
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取SQL配置信息时出错.", "", False, True)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                oCmd.CommandText = "sp_configure '" & sName & "'," & sValue
                oCmd.ExecuteNonQuery()
                oCmd.CommandText = "RECONFIGURE"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "设置SQL配置信息时出错.", "", False, True)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Odbc overload with its own command; the Odbc data source must be a SQL Server for these
    ''' queries to run.
    ''' </summary>
    Public Property SP_Configure(ByVal oConn As OdbcConnection, ByVal sName As String, Optional ByVal bShowException As Boolean = False) As String
        Get
            Try
                Dim oCmd As New OdbcCommand
                oCmd.Connection = oConn
                oCmd.CommandText = "select value from sys.configurations where name='" & sName & "'"
                Dim oValue As Object = oCmd.ExecuteScalar
                Dim sRet As String = FmtFV(oValue)
                Return sRet
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取SQL配置信息时出错.", "", bShowException, True)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                Dim oCmd As New OdbcCommand
                oCmd.Connection = oConn
                oCmd.CommandText = "sp_configure '" & sName & "'," & sValue
                oCmd.ExecuteNonQuery()
                oCmd.CommandText = "RECONFIGURE"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "设置SQL配置信息时出错.", "", bShowException, True)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Odbc command overload, used by the Odbc backup and XP_CmdShell; it overwrites the caller's
    ''' CommandText.
    ''' </summary>
    Public Property SP_Configure(ByVal oCmd As OdbcCommand, ByVal sName As String, Optional ByVal bShowException As Boolean = False) As String
        Get
            Try
                oCmd.CommandText = "select value from sys.configurations where name='" & sName & "'"
                Dim oValue As Object = oCmd.ExecuteScalar
                Dim sRet As String = FmtFV(oValue)
                Return sRet
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "获取SQL配置信息时出错.", "", False, True)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                oCmd.CommandText = "sp_configure '" & sName & "'," & sValue
                oCmd.ExecuteNonQuery()
                oCmd.CommandText = "RECONFIGURE"
                oCmd.ExecuteNonQuery()
                Application.DoEvents()
            Catch ex As Exception
                poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "设置SQL配置信息时出错.", "", False, True)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Creates a command on the caller's connection, runs sCMD through the command overload, and
    ''' disposes the command afterwards. The connection must already be open, since nothing here
    ''' opens it.
    ''' </summary>
    Public Sub XP_CmdShell(ByRef oConn As SqlConnection, ByVal sCMD As String, Optional ByVal bShowException As Boolean = False)
        Try
            Dim oCmd As New SqlCommand
            oCmd.Connection = oConn
            XP_CmdShell(oCmd, sCMD, bShowException)
            oCmd.Dispose()
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "在SQL服务器上运行CMD指令时出错.", "", bShowException, True)
        End Try
    End Sub
    Public Sub XP_CmdShell(ByRef oCmd As SqlCommand, ByVal sCMD As String, Optional ByVal bShowException As Boolean = False)
        Try
            Dim sState As String = Me.SP_Configure(oCmd, "show advanced options")
            Dim sState2 As String = Me.SP_Configure(oCmd, "xp_cmdshell")
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = "1"
                Me.SP_Configure(oCmd, "xp_cmdshell") = "1"
            End If
            oCmd.CommandText = "exec xp_cmdshell @cmd"
            Dim oParam As Object = oCmd.Parameters.AddWithValue("@cmd", sCMD)
            oCmd.ExecuteNonQuery()
            oCmd.Parameters.Remove(oParam)
            Application.DoEvents()
            ' When xp_cmdshell was already on, neither option is touched, even if advanced options
            ' were off.
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "在SQL服务器上运行CMD指令时出错.", "", bShowException, True)
        End Try
    End Sub
    Public Sub XP_CmdShell(ByRef oConn As OleDbConnection, ByVal sCMD As String, Optional ByVal bShowException As Boolean = False)
        Try
            Dim oCmd As New OleDbCommand
            oCmd.Connection = oConn
            XP_CmdShell(oCmd, sCMD, bShowException)
            oCmd.Dispose()
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "在SQL服务器上运行CMD指令时出错.", "", bShowException, True)
        End Try
    End Sub
    ''' <summary>
    ''' OleDb binds the command as a positional ? parameter, so the name given to AddWithValue does
    ''' not affect which value is used.
    ''' </summary>
    Public Sub XP_CmdShell(ByRef oCmd As OleDbCommand, ByVal sCMD As String, Optional ByVal bShowException As Boolean = False)
        Try
            Dim sState As String = Me.SP_Configure(oCmd, "show advanced options")
            Dim sState2 As String = Me.SP_Configure(oCmd, "xp_cmdshell")
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = "1"
                Me.SP_Configure(oCmd, "xp_cmdshell") = "1"
            End If
            oCmd.CommandText = "exec xp_cmdshell ?"
            Dim oParam As Object = oCmd.Parameters.AddWithValue("?", sCMD)
            oCmd.ExecuteNonQuery()
            oCmd.Parameters.Remove(oParam)
            Application.DoEvents()
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "在SQL服务器上运行CMD指令时出错.", "", bShowException, True)
        End Try
    End Sub
    Public Sub XP_CmdShell(ByRef oConn As OdbcConnection, ByVal sCMD As String, Optional ByVal bShowException As Boolean = False)
        Try
            Dim oCmd As New OdbcCommand
            oCmd.Connection = oConn
            XP_CmdShell(oCmd, sCMD, bShowException)
            oCmd.Dispose()
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "在SQL服务器上运行CMD指令时出错.", "", bShowException, True)
        End Try
    End Sub
    ''' <summary>
    ''' Odbc uses the same positional ? binding as OleDb; the option handling matches the SqlClient
    ''' version.
    ''' </summary>
    Public Sub XP_CmdShell(ByRef oCmd As OdbcCommand, ByVal sCMD As String, Optional ByVal bShowException As Boolean = False)
        Try
            Dim sState As String = Me.SP_Configure(oCmd, "show advanced options")
            Dim sState2 As String = Me.SP_Configure(oCmd, "xp_cmdshell")
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "show advanced options") = "1"
                Me.SP_Configure(oCmd, "xp_cmdshell") = "1"
            End If
            oCmd.CommandText = "exec xp_cmdshell ?"
            Dim oParam As Object = oCmd.Parameters.AddWithValue("?", sCMD)
            oCmd.ExecuteNonQuery()
            oCmd.Parameters.Remove(oParam)
            Application.DoEvents()
            If sState2 <> "1" Then
                Me.SP_Configure(oCmd, "xp_cmdshell") = sState2
                Me.SP_Configure(oCmd, "show advanced options") = sState
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "在SQL服务器上运行CMD指令时出错.", "", bShowException, True)
        End Try
    End Sub
#End Region

#Region "=========== OleDb ============="
    ''' <summary>
    ''' OleDb reader with the SqlClient rules: the caller closes it, Nothing means failure, and the
    ''' log entry is written only after the reader is obtained.
    ''' </summary>
    Public Function ExecuteQuery(ByRef oConn As OleDbConnection, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As OleDbDataReader
        Try
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OleDbCommand(sSQL, oConn)
            Dim dr = oCmd.ExecuteReader()
            oCmd.Dispose()
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Return dr
        Catch ex As Exception
            poEx.Show(ex, "ExecuteQuery：OleDb", "执行查询语句时出错.", sSQL, bShowException, True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' OleDb scalar. No rows, DBNull and errors all return sDefaultValue.
    ''' </summary>
    Public Function ExecuteScalar(ByRef oConn As OleDbConnection, ByVal sSQL As String, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OleDbCommand(sSQL, oConn)
            Dim oValue As Object = oCmd.ExecuteScalar
            Dim sReturn As String = FmtFV(oValue, sDefaultValue)
            oCmd.Dispose()
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Return sReturn
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalar:OleDb", "执行查询语句时出错.", sSQL, bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' OleDb copy of the nine-pair reader, with the same fallback rule. No row leaves the outputs
    ''' unchanged and returns True; an empty statement or an exception returns False.
    ''' </summary>
    Public Function ExecuteScalarEx(ByRef oConn As OleDbConnection, ByVal sSQL As String, Optional ByVal sFN01 As String = "", Optional ByRef sFV01 As String = "", Optional ByVal sFN02 As String = "", Optional ByRef sFV02 As String = "", Optional ByVal sFN03 As String = "", Optional ByRef sFV03 As String = "", Optional ByVal sFN04 As String = "", Optional ByRef sFV04 As String = "", Optional ByVal sFN05 As String = "", Optional ByRef sFV05 As String = "", Optional ByVal sFN06 As String = "", Optional ByRef sFV06 As String = "", Optional ByVal sFN07 As String = "", Optional ByRef sFV07 As String = "", Optional ByVal sFN08 As String = "", Optional ByRef sFV08 As String = "", Optional ByVal sFN09 As String = "", Optional ByRef sFV09 As String = "", Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As New OleDbDataAdapter
        Dim oDS As New DataSet
        Dim dRow As DataRow
        Dim sValue As Object
        Dim sField As String
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OleDbCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            oDA.Fill(oDS)
            If oDS.Tables(0).Rows.Count > 0 Then
                If Not String.IsNullOrEmpty(sFN01) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN01
                    sValue = dRow.Item(sField)
                    sFV01 = FmtFV(sValue, sFV01)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN02) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN02
                    sValue = dRow.Item(sField)
                    sFV02 = FmtFV(sValue, sFV02)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN03) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN03
                    sValue = dRow.Item(sField)
                    sFV03 = FmtFV(sValue, sFV03)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN04) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN04
                    sValue = dRow.Item(sField)
                    sFV04 = FmtFV(sValue, sFV04)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN05) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN05
                    sValue = dRow.Item(sField)
                    sFV05 = FmtFV(sValue, sFV05)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN06) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN06
                    sValue = dRow.Item(sField)
                    sFV06 = FmtFV(sValue, sFV06)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN07) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN07
                    sValue = dRow.Item(sField)
                    sFV07 = FmtFV(sValue, sFV07)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN08) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN08
                    sValue = dRow.Item(sField)
                    sFV08 = FmtFV(sValue, sFV08)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN09) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN09
                    sValue = dRow.Item(sField)
                    sFV09 = FmtFV(sValue, sFV09)
                    dRow.Item(sField) = sValue
                End If
            End If
            oDS.Dispose()
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalarEx:OleDbConnection", "执行查询语句时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb statement runner. It logs first, rejects an empty statement and reopens a closed
    ''' connection before running.
    ''' </summary>
    Public Function ExecuteNonQuery(ByRef oConn As OleDbConnection, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OleDbCommand(sSQL, oConn)
            oCmd.ExecuteNonQuery()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteNonQuery:OleDb", "执行查询语句时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb adapter setup. Only the slot matching the statement's first keyword is filled, and the
    ''' connection is left as it is.
    ''' </summary>
    Public Function CreateDataAdapter(ByRef oConn As OleDbConnection, ByRef oDA As OleDbDataAdapter, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Dim oCmd As New OleDbCommand(sSQL, oConn)
            CreateDataAdapter = True
            Select Case GetSqlCommand(sSQL).ToUpper
                Case "SELECT"
                    oDA.SelectCommand = oCmd
                Case "UPDATE"
                    oDA.UpdateCommand = oCmd
                Case "INSERT"
                    oDA.InsertCommand = oCmd
                Case "DELETE"
                    oDA.DeleteCommand = oCmd
                Case Else
                    CreateDataAdapter = False
            End Select
            oCmd.Dispose()
        Catch ex As Exception
            poEx.Show(ex, "CreateDataAdapter:OleDb", "创建数据适配器时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb DataSet fill with the same four combinations of paging and table name as the SqlClient
    ''' version.
    ''' </summary>
    Public Function DataSetFill(ByRef oConn As OleDbConnection, ByRef oDS As DataSet, ByVal sSQL As String, Optional ByVal iStartRecord As Integer = 0, Optional ByVal iMaxRecords As Integer = 0, Optional ByVal sSrcTable As String = "", Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Dim oDA As New OleDbDataAdapter
            Dim oCmd As New OleDbCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            If iMaxRecords > 0 And sSrcTable <> "" Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, sSrcTable)
            ElseIf iMaxRecords > 0 And sSrcTable = "" Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, "DS")
            ElseIf iMaxRecords <= 0 And sSrcTable <> "" Then
                oDA.Fill(oDS, sSrcTable)
            Else
                oDA.Fill(oDS)
            End If
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "DataSetFill:OleDb", "填充数据至DataSet时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb DataTable fill. oDT receives the first table of a DataSet created in this call.
    ''' </summary>
    Public Function DataTableFill(ByRef oConn As OleDbConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByVal iStartRecord As Integer = 0, Optional ByVal iMaxRecords As Integer = 0, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As OleDbDataAdapter
        Dim oDS As DataSet
        Dim oCmd As OleDbCommand
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            oDA = New OleDbDataAdapter
            oDS = New DataSet
            oCmd = New OleDbCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            If iMaxRecords > 0 Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, "DS")
            Else
                oDA.Fill(oDS)
            End If
            oDT = oDS.Tables(0)
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name & ":OleDb", "填充数据至DataTable时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb paging fill. The query runs once for the count in iRows and again for the requested
    ''' page.
    ''' </summary>
    Public Function DataTableFill2(ByRef oConn As OleDbConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByRef iRows As Integer = 0, Optional ByVal iPageSize As Integer = 0, Optional ByVal iPageCurrent As Integer = 1, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As OleDbDataAdapter
        Dim oDS As DataSet
        Dim oCmd As OleDbCommand
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            oDA = New OleDbDataAdapter
            oDS = New DataSet
            oCmd = New OleDbCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            oDA.Fill(oDS)
            iRows = oDS.Tables(0).Rows.Count
            If iPageSize > 0 And iPageCurrent > 0 Then
                oDS = New DataSet
                oDA.Fill(oDS, iPageSize * (iPageCurrent - 1), iPageSize, "DS")
            End If
            oDT = oDS.Tables(0)
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name & ":OleDb", "填充数据至DataTable时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb version of Insert. Placeholders are positional ?, so values bind in the order they are
    ''' added, which is the dictionary's enumeration order and the order of the ? marks in the text.
    ''' Example: {Title:"Pen", Qty:30, Active:True} gives Insert Into T (Title,Qty,Active) Values
    ''' (?,30,?); bound with "Pen" then True.
    ''' </summary>
    Public Function Insert(ByRef oConn As OleDbConnection, ByVal sTName As String, ByRef oData As Dictionary(Of String, Object)) As Boolean
        Try
            If String.IsNullOrEmpty(sTName) Then
                Return False
            End If
            If oData Is Nothing Then
                Return False
            End If
            If oData.Count <= 0 Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim sSQL As String, sFNames As String = "", sFValues As String = ""
            Dim oCmd As New OleDbCommand("", oConn)
            For Each oFieldValue As KeyValuePair(Of String, Object) In oData
                If TypeOf oFieldValue.Value Is String Or TypeOf oFieldValue.Value Is Char Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        If String.IsNullOrEmpty(oFieldValue.Value) Then
                            sFValues &= ",''"
                        Else
                            sFValues &= ",?"
                            oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                        End If
                    Else
                        sFNames &= oFieldValue.Key
                        If String.IsNullOrEmpty(oFieldValue.Value) Then
                            sFValues &= "''"
                        Else
                            sFValues &= "?"
                            oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is DateTime Then
                    If oFieldValue.Value = DateTime.MinValue Or oFieldValue.Value = DateTime.MaxValue Then
                        If sFNames.Length > 0 Then
                            sFNames &= "," & oFieldValue.Key
                            sFValues &= ",null"
                        Else
                            sFNames &= oFieldValue.Key
                            sFValues &= "null"
                        End If
                    Else
                        If sFNames.Length > 0 Then
                            sFNames &= "," & oFieldValue.Key
                            sFValues &= ",'" & oFieldValue.Value.ToString & "'"
                        Else
                            sFNames &= oFieldValue.Key
                            sFValues &= "'" & oFieldValue.Value.ToString & "'"
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is Integer Or _
                   TypeOf oFieldValue.Value Is Short Or _
                   TypeOf oFieldValue.Value Is Int32 Or _
                   TypeOf oFieldValue.Value Is Long Or _
                   TypeOf oFieldValue.Value Is Single Or _
                   TypeOf oFieldValue.Value Is Double Or _
                   TypeOf oFieldValue.Value Is Decimal Or _
                   TypeOf oFieldValue.Value Is SByte Or _
                   TypeOf oFieldValue.Value Is Byte Or _
                   TypeOf oFieldValue.Value Is UInt16 Or _
                   TypeOf oFieldValue.Value Is UInt32 Or _
                   TypeOf oFieldValue.Value Is UInt64 Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= "," & oFieldValue.Value
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= oFieldValue.Value
                    End If
                ElseIf TypeOf oFieldValue.Value Is Boolean Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= ",?"
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= "?"
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    End If
                Else
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= ",''"
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= "''"
                    End If
                End If
            Next
            If sFNames.Length > 0 And sFValues.Length > 0 Then
                sSQL = "Insert Into " & sTName & " (" & sFNames & ") Values (" & sFValues & ");"
                If pbDB_Debug Then
                    poEx.SaveEvent("DB Debug", sSQL)
                End If
                oCmd.CommandText = sSQL
                oCmd.ExecuteNonQuery()
                oCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "向表中插入数据行时出错了", "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb version of Update with positional ? markers. Example: {Title:"Pen", Qty:5} with "ID=7"
    ''' gives Update T Set Title=?,Qty=5 Where ID=7; bound with "Pen". Parameters are added in the
    ''' same loop that writes the markers, so their order stays aligned.
    ''' </summary>
    Public Function Update(ByRef oConn As OleDbConnection, ByVal sTName As String, ByRef oData As Dictionary(Of String, Object), Optional ByVal sCondition As String = "") As Boolean
        Try
            If String.IsNullOrEmpty(sTName) Then
                Return False
            End If
            If oData Is Nothing Then
                Return False
            End If
            If oData.Count <= 0 Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim sSQL As String, sData As String = ""
            Dim oCmd As New OleDbCommand("", oConn)
            For Each oFieldValue As KeyValuePair(Of String, Object) In oData
                If TypeOf oFieldValue.Value Is String Or TypeOf oFieldValue.Value Is Char Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                    Else
                        sData &= String.Format("{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                    End If
                ElseIf TypeOf oFieldValue.Value Is DateTime Then
                    If oFieldValue.Value = DateTime.MinValue Or oFieldValue.Value = DateTime.MaxValue Then
                        If sData.Length > 0 Then
                            sData &= String.Format(",{0}=null", oFieldValue.Key)
                        Else
                            sData &= String.Format("{0}=null", oFieldValue.Key)
                        End If
                    Else
                        If sData.Length > 0 Then
                            sData &= String.Format(",{0}='{1}'", oFieldValue.Key, oFieldValue.Value.ToString)
                        Else
                            sData &= String.Format("{0}='{1}'", oFieldValue.Key, oFieldValue.Value.ToString)
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is Integer Or _
                   TypeOf oFieldValue.Value Is Short Or _
                   TypeOf oFieldValue.Value Is Int32 Or _
                   TypeOf oFieldValue.Value Is Long Or _
                   TypeOf oFieldValue.Value Is Single Or _
                   TypeOf oFieldValue.Value Is Double Or _
                   TypeOf oFieldValue.Value Is Decimal Or _
                   TypeOf oFieldValue.Value Is SByte Or _
                   TypeOf oFieldValue.Value Is Byte Or _
                   TypeOf oFieldValue.Value Is UInt16 Or _
                   TypeOf oFieldValue.Value Is UInt32 Or _
                   TypeOf oFieldValue.Value Is UInt64 Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}={1}", oFieldValue.Key, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}={1}", oFieldValue.Key, oFieldValue.Value)
                    End If
                ElseIf TypeOf oFieldValue.Value Is Boolean Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    End If
                Else
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}='{1}'", oFieldValue.Key, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}='{1}'", oFieldValue.Key, oFieldValue.Value)
                    End If
                End If
            Next
            If sData.Length > 0 Then
                sSQL = String.Format("Update {0} Set {1} Where {2};", sTName, sData, sCondition)
                If pbDB_Debug Then
                    poEx.SaveEvent("DB Debug", sSQL)
                End If
                oCmd.CommandText = sSQL
                oCmd.ExecuteNonQuery()
                oCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "更新数据行时出错了", "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb entry point to the interactive backup. It calls the OleDb full overload, which refuses
    ''' the Access driver.
    ''' </summary>
    Public Function DataBaseBackup(ByRef oConn As OleDbConnection, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If psModel = "BS" Then
                Return False
            End If
            Init_DB_Bak_Para()
            Dim oFrm As New Frm_DB_MsSQL_Backup
            oFrm.ShowDialog()
            If psDB_Bak_DatabaseName = "" Then
                Return False
            Else
                Return DataBaseBackup(oConn, psDB_Bak_DatabaseName, psDB_Bak_BackupPath, psDB_Bak_BackupName, psDB_Bak_MappedDrive, psDB_Bak_MappedPath, _
                    psDB_Bak_ShareUserID, psDB_Bak_ShareUserPwd, pbDB_Bak_CheckSum, pbDB_Bak_Differential, pbDB_Bak_Compression, pbDB_Bak_OverWrite, bShowException)
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "备份数据库时出错.", "", bShowException, True)
            Return False
        End Try
    End Function
#End Region

#Region "=========== Odbc ============="
    ''' <summary>
    ''' Odbc reader with the same contract as the other providers: the caller closes it, and Nothing
    ''' means failure.
    ''' </summary>
    Public Function ExecuteQuery(ByRef oConn As OdbcConnection, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As OdbcDataReader
        Try
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OdbcCommand(sSQL, oConn)
            Dim dr = oCmd.ExecuteReader()
            oCmd.Dispose()
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Return dr
        Catch ex As Exception
            poEx.Show(ex, "ExecuteQuery:ODBC", "执行查询语句时出错.", sSQL, bShowException, True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Odbc scalar with the same default handling through FmtFV.
    ''' </summary>
    Public Function ExecuteScalar(ByRef oConn As OdbcConnection, ByVal sSQL As String, Optional ByVal sDefaultValue As String = "", Optional ByVal bShowException As Boolean = False) As String
        Try
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OdbcCommand(sSQL, oConn)
            Dim oValue As Object = oCmd.ExecuteScalar
            Dim sReturn As String = FmtFV(oValue, sDefaultValue)
            oCmd.Dispose()
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Return sReturn
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalar:ODBC", "执行查询语句时出错.", sSQL, bShowException, True)
            Return sDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Odbc copy of the nine-pair reader; the outputs and the True/False result follow the
    ''' SqlClient version.
    ''' </summary>
    Public Function ExecuteScalarEx(ByRef oConn As OdbcConnection, ByVal sSQL As String, Optional ByVal sFN01 As String = "", Optional ByRef sFV01 As String = "", Optional ByVal sFN02 As String = "", Optional ByRef sFV02 As String = "", Optional ByVal sFN03 As String = "", Optional ByRef sFV03 As String = "", Optional ByVal sFN04 As String = "", Optional ByRef sFV04 As String = "", Optional ByVal sFN05 As String = "", Optional ByRef sFV05 As String = "", Optional ByVal sFN06 As String = "", Optional ByRef sFV06 As String = "", Optional ByVal sFN07 As String = "", Optional ByRef sFV07 As String = "", Optional ByVal sFN08 As String = "", Optional ByRef sFV08 As String = "", Optional ByVal sFN09 As String = "", Optional ByRef sFV09 As String = "", Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As New OdbcDataAdapter
        Dim oDS As New DataSet
        Dim dRow As DataRow
        Dim sValue As Object
        Dim sField As String
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OdbcCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            oDA.Fill(oDS)
            If oDS.Tables(0).Rows.Count > 0 Then
                If Not String.IsNullOrEmpty(sFN01) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN01
                    sValue = dRow.Item(sField)
                    sFV01 = FmtFV(sValue, sFV01)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN02) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN02
                    sValue = dRow.Item(sField)
                    sFV02 = FmtFV(sValue, sFV02)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN03) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN03
                    sValue = dRow.Item(sField)
                    sFV03 = FmtFV(sValue, sFV03)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN04) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN04
                    sValue = dRow.Item(sField)
                    sFV04 = FmtFV(sValue, sFV04)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN05) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN05
                    sValue = dRow.Item(sField)
                    sFV05 = FmtFV(sValue, sFV05)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN06) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN06
                    sValue = dRow.Item(sField)
                    sFV06 = FmtFV(sValue, sFV06)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN07) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN07
                    sValue = dRow.Item(sField)
                    sFV07 = FmtFV(sValue, sFV07)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN08) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN08
                    sValue = dRow.Item(sField)
                    sFV08 = FmtFV(sValue, sFV08)
                    dRow.Item(sField) = sValue
                End If
                If Not String.IsNullOrEmpty(sFN09) Then
                    dRow = oDS.Tables(0).Rows(0)
                    sField = sFN09
                    sValue = dRow.Item(sField)
                    sFV09 = FmtFV(sValue, sFV09)
                    dRow.Item(sField) = sValue
                End If
            End If
            oDS.Dispose()
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteScalarEx:OdbcConnection", "执行查询语句时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc statement runner. True means the statement ran without an exception; the affected-row
    ''' count is not returned.
    ''' </summary>
    Public Function ExecuteNonQuery(ByRef oConn As OdbcConnection, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim oCmd As New OdbcCommand(sSQL, oConn)
            oCmd.ExecuteNonQuery()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "ExecuteNonQuery:ODBC", "执行查询语句时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc adapter setup with the same keyword dispatch as the other providers.
    ''' </summary>
    Public Function CreateDataAdapter(ByRef oConn As OdbcConnection, ByRef oDA As OdbcDataAdapter, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Dim oCmd As New OdbcCommand(sSQL, oConn)
            CreateDataAdapter = True
            Select Case GetSqlCommand(sSQL).ToUpper
                Case "SELECT"
                    oDA.SelectCommand = oCmd
                Case "UPDATE"
                    oDA.UpdateCommand = oCmd
                Case "INSERT"
                    oDA.InsertCommand = oCmd
                Case "DELETE"
                    oDA.DeleteCommand = oCmd
                Case Else
                    CreateDataAdapter = False
            End Select
            oCmd.Dispose()
        Catch ex As Exception
            ' This copy sets the result through the function name before reporting, which gives
            ' the same False as Return False in the other copies.
            CreateDataAdapter = False
            poEx.Show(ex, "CreateDataAdapter:Odbc", "创建数据适配器时出错.", sSQL, bShowException, True)
        End Try
    End Function
    ''' <summary>
    ''' Odbc DataSet fill. A positive iMaxRecords without a table name uses "DS", as in the other
    ''' providers.
    ''' </summary>
    Public Function DataSetFill(ByRef oConn As OdbcConnection, ByRef oDS As DataSet, ByVal sSQL As String, Optional ByVal iStartRecord As Integer = 0, Optional ByVal iMaxRecords As Integer = 0, Optional ByVal sSrcTable As String = "", Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            Dim oDA As New OdbcDataAdapter
            Dim oCmd As New OdbcCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            If iMaxRecords > 0 And sSrcTable <> "" Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, sSrcTable)
            ElseIf iMaxRecords > 0 And sSrcTable = "" Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, "DS")
            ElseIf iMaxRecords <= 0 And sSrcTable <> "" Then
                oDA.Fill(oDS, sSrcTable)
            Else
                oDA.Fill(oDS)
            End If
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "DataSetFill:OleDb", "填充数据至DataSet时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc DataTable fill; an empty statement returns False through Return Nothing.
    ''' </summary>
    Public Function DataTableFill(ByRef oConn As OdbcConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByVal iStartRecord As Integer = 0, Optional ByVal iMaxRecords As Integer = 0, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As OdbcDataAdapter
        Dim oDS As DataSet
        Dim oCmd As OdbcCommand
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            oDA = New OdbcDataAdapter
            oDS = New DataSet
            oCmd = New OdbcCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            If iMaxRecords > 0 Then
                oDA.Fill(oDS, iStartRecord, iMaxRecords, "DS")
            Else
                oDA.Fill(oDS)
            End If
            oDT = oDS.Tables(0)
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name & ":Odbc", "填充数据至DataTable时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc paging fill. iRows always counts the full result, whether or not a page is requested.
    ''' </summary>
    Public Function DataTableFill2(ByRef oConn As OdbcConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByRef iRows As Integer = 0, Optional ByVal iPageSize As Integer = 0, Optional ByVal iPageCurrent As Integer = 1, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As OdbcDataAdapter
        Dim oDS As DataSet
        Dim oCmd As OdbcCommand
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return Nothing
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            oDA = New OdbcDataAdapter
            oDS = New DataSet
            oCmd = New OdbcCommand(sSQL, oConn)
            oDA.SelectCommand = oCmd
            oDA.Fill(oDS)
            iRows = oDS.Tables(0).Rows.Count
            If iPageSize > 0 And iPageCurrent > 0 Then
                oDS = New DataSet
                oDA.Fill(oDS, iPageSize * (iPageCurrent - 1), iPageSize, "DS")
            End If
            oDT = oDS.Tables(0)
            oDA.Dispose()
            oCmd.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name & ":Odbc", "填充数据至DataTable时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc version of Insert, using the same positional ? binding as OleDb, so parameter order
    ''' follows the dictionary.
    ''' </summary>
    Public Function Insert(ByRef oConn As OdbcConnection, ByVal sTName As String, ByRef oData As Dictionary(Of String, Object)) As Boolean
        Try
            If String.IsNullOrEmpty(sTName) Then
                Return False
            End If
            If oData Is Nothing Then
                Return False
            End If
            If oData.Count <= 0 Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim sSQL As String, sFNames As String = "", sFValues As String = ""
            Dim oCmd As New OdbcCommand("", oConn)
            For Each oFieldValue As KeyValuePair(Of String, Object) In oData
                If TypeOf oFieldValue.Value Is String Or TypeOf oFieldValue.Value Is Char Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        If String.IsNullOrEmpty(oFieldValue.Value) Then
                            sFValues &= ",''"
                        Else
                            sFValues &= ",?"
                            oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                        End If
                    Else
                        sFNames &= oFieldValue.Key
                        If String.IsNullOrEmpty(oFieldValue.Value) Then
                            sFValues &= "''"
                        Else
                            sFValues &= "?"
                            oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is DateTime Then
                    If oFieldValue.Value = DateTime.MinValue Or oFieldValue.Value = DateTime.MaxValue Then
                        If sFNames.Length > 0 Then
                            sFNames &= "," & oFieldValue.Key
                            sFValues &= ",null"
                        Else
                            sFNames &= oFieldValue.Key
                            sFValues &= "null"
                        End If
                    Else
                        If sFNames.Length > 0 Then
                            sFNames &= "," & oFieldValue.Key
                            sFValues &= ",'" & oFieldValue.Value.ToString & "'"
                        Else
                            sFNames &= oFieldValue.Key
                            sFValues &= "'" & oFieldValue.Value.ToString & "'"
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is Integer Or _
                   TypeOf oFieldValue.Value Is Short Or _
                   TypeOf oFieldValue.Value Is Int32 Or _
                   TypeOf oFieldValue.Value Is Long Or _
                   TypeOf oFieldValue.Value Is Single Or _
                   TypeOf oFieldValue.Value Is Double Or _
                   TypeOf oFieldValue.Value Is Decimal Or _
                   TypeOf oFieldValue.Value Is SByte Or _
                   TypeOf oFieldValue.Value Is Byte Or _
                   TypeOf oFieldValue.Value Is UInt16 Or _
                   TypeOf oFieldValue.Value Is UInt32 Or _
                   TypeOf oFieldValue.Value Is UInt64 Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= "," & oFieldValue.Value
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= oFieldValue.Value
                    End If
                ElseIf TypeOf oFieldValue.Value Is Boolean Then
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= ",?"
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= "?"
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    End If
                Else
                    If sFNames.Length > 0 Then
                        sFNames &= "," & oFieldValue.Key
                        sFValues &= ",''"
                    Else
                        sFNames &= oFieldValue.Key
                        sFValues &= "''"
                    End If
                End If
            Next
            If sFNames.Length > 0 And sFValues.Length > 0 Then
                sSQL = "Insert Into " & sTName & " (" & sFNames & ") Values (" & sFValues & ");"
                If pbDB_Debug Then
                    poEx.SaveEvent("DB Debug", sSQL)
                End If
                oCmd.CommandText = sSQL
                oCmd.ExecuteNonQuery()
                oCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "向表中插入数据行时出错了", "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc version of Update with positional ? markers. sCondition is appended verbatim after
    ''' Where.
    ''' </summary>
    Public Function Update(ByRef oConn As OdbcConnection, ByVal sTName As String, ByRef oData As Dictionary(Of String, Object), Optional ByVal sCondition As String = "") As Boolean
        Try
            If String.IsNullOrEmpty(sTName) Then
                Return False
            End If
            If oData Is Nothing Then
                Return False
            End If
            If oData.Count <= 0 Then
                Return False
            End If
            If oConn.State <> ConnectionState.Open Then
                ReOpenDB(oConn)
            End If
            Dim sSQL As String, sData As String = ""
            Dim oCmd As New OdbcCommand("", oConn)
            For Each oFieldValue As KeyValuePair(Of String, Object) In oData
                If TypeOf oFieldValue.Value Is String Or TypeOf oFieldValue.Value Is Char Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                    Else
                        sData &= String.Format("{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value.ToString)
                    End If
                ElseIf TypeOf oFieldValue.Value Is DateTime Then
                    If oFieldValue.Value = DateTime.MinValue Or oFieldValue.Value = DateTime.MaxValue Then
                        If sData.Length > 0 Then
                            sData &= String.Format(",{0}=null", oFieldValue.Key)
                        Else
                            sData &= String.Format("{0}=null", oFieldValue.Key)
                        End If
                    Else
                        If sData.Length > 0 Then
                            sData &= String.Format(",{0}='{1}'", oFieldValue.Key, oFieldValue.Value.ToString)
                        Else
                            sData &= String.Format("{0}='{1}'", oFieldValue.Key, oFieldValue.Value.ToString)
                        End If
                    End If
                ElseIf TypeOf oFieldValue.Value Is Integer Or _
                   TypeOf oFieldValue.Value Is Short Or _
                   TypeOf oFieldValue.Value Is Int32 Or _
                   TypeOf oFieldValue.Value Is Long Or _
                   TypeOf oFieldValue.Value Is Single Or _
                   TypeOf oFieldValue.Value Is Double Or _
                   TypeOf oFieldValue.Value Is Decimal Or _
                   TypeOf oFieldValue.Value Is SByte Or _
                   TypeOf oFieldValue.Value Is Byte Or _
                   TypeOf oFieldValue.Value Is UInt16 Or _
                   TypeOf oFieldValue.Value Is UInt32 Or _
                   TypeOf oFieldValue.Value Is UInt64 Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}={1}", oFieldValue.Key, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}={1}", oFieldValue.Key, oFieldValue.Value)
                    End If
                ElseIf TypeOf oFieldValue.Value Is Boolean Then
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}=?", oFieldValue.Key)
                        oCmd.Parameters.AddWithValue("?", oFieldValue.Value)
                    End If
                Else
                    If sData.Length > 0 Then
                        sData &= String.Format(",{0}='{1}'", oFieldValue.Key, oFieldValue.Value)
                    Else
                        sData &= String.Format("{0}='{1}'", oFieldValue.Key, oFieldValue.Value)
                    End If
                End If
            Next
            If sData.Length > 0 Then
                sSQL = String.Format("Update {0} Set {1} Where {2};", sTName, sData, sCondition)
                If pbDB_Debug Then
                    poEx.SaveEvent("DB Debug", sSQL)
                End If
                oCmd.CommandText = sSQL
                oCmd.ExecuteNonQuery()
                oCmd.Dispose()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "更新数据行时出错了", "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc entry point to the interactive backup, using the same psDB_Bak_ fields and dialog as
    ''' the other providers.
    ''' </summary>
    Public Function DataBaseBackup(ByRef oConn As OdbcConnection, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            If psModel = "BS" Then
                Return False
            End If
            Init_DB_Bak_Para()
            Dim oFrm As New Frm_DB_MsSQL_Backup
            oFrm.ShowDialog()
            If psDB_Bak_DatabaseName = "" Then
                Return False
            Else
                Return DataBaseBackup(oConn, psDB_Bak_DatabaseName, psDB_Bak_BackupPath, psDB_Bak_BackupName, psDB_Bak_MappedDrive, psDB_Bak_MappedPath, _
                    psDB_Bak_ShareUserID, psDB_Bak_ShareUserPwd, pbDB_Bak_CheckSum, pbDB_Bak_Differential, pbDB_Bak_Compression, pbDB_Bak_OverWrite, bShowException)
            End If
        Catch ex As Exception
            poEx.Show(ex, Reflection.MethodBase.GetCurrentMethod().Name, "备份数据库时出错.", "", bShowException, True)
            Return False
        End Try
    End Function
#End Region

#Region "=========== Common ============="
    ''' <summary>
    ''' Writes the changes held in oDT back to the database. sSQL must be the SELECT that describes
    ''' the table's rows: SqlCommandBuilder derives INSERT, UPDATE and DELETE from it, which
    ''' requires a single table and a key or unique column in the select. Rows are sent according to
    ''' their RowState. oDT is disposed afterwards, so the caller should not rely on it further.
    ''' </summary>
    Public Function EditRecord(ByRef oConn As SqlConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As SqlDataAdapter
        Dim oCB As SqlCommandBuilder
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return False
            End If
            oDA = New SqlDataAdapter(sSQL, oConn)
            oCB = New SqlCommandBuilder(oDA)
            ' Update opens and closes a closed connection itself. The first failing row stops the
            ' update and returns False, and rows already sent stay written.
            oDA.Update(oDT)
            oDT.Dispose()
            oDA.Dispose()
            oCB.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "EditRecord:SqlClient", "新增/修改数据时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OleDb form; OleDbCommandBuilder generates positional ? commands from the same kind of
    ''' single-table SELECT.
    ''' </summary>
    Public Function EditRecord(ByRef oConn As OleDbConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As OleDbDataAdapter
        Dim oCB As OleDbCommandBuilder
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return False
            End If
            oDA = New OleDbDataAdapter(sSQL, oConn)
            oCB = New OleDbCommandBuilder(oDA)
            oDA.Update(oDT)
            oDT.Dispose()
            oDA.Dispose()
            oCB.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "EditRecord:OleDb", "新增/修改数据时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Odbc form, with the same single-table SELECT requirement and the same disposal of oDT.
    ''' </summary>
    Public Function EditRecord(ByRef oConn As OdbcConnection, ByRef oDT As DataTable, ByVal sSQL As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Dim oDA As OdbcDataAdapter
        Dim oCB As OdbcCommandBuilder
        Try
            If pbDB_Debug Then
                poEx.SaveEvent("DB Debug", sSQL)
            End If
            If String.IsNullOrEmpty(sSQL) Then
                Return False
            End If
            oDA = New OdbcDataAdapter(sSQL, oConn)
            oCB = New OdbcCommandBuilder(oDA)
            oDA.Update(oDT)
            oDT.Dispose()
            oDA.Dispose()
            oCB.Dispose()
            Return True
        Catch ex As Exception
            poEx.Show(ex, "EditRecord:Odbc", "新增/修改数据时出错.", sSQL, bShowException, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Appends one column and value to an INSERT statement. The first ( and ) are taken as the
    ''' column list and the last ( and ) as the values list. A statement with no parentheses gets
    ''' both lists added; any other layout, including a single parenthesised list, returns "".
    ''' sDelimiter wraps the value, so pass "" for numbers. A statement shorter than six characters
    ''' also returns "", through the handler.
    ''' </summary>
    Public Function CreateInsertIntoSQL(ByVal sSQL As String, ByVal sFName As String, ByVal sFValue As String, Optional ByVal sDelimiter As String = "'", Optional ByVal bShowException As Boolean = False) As String
        Try
            If String.IsNullOrEmpty(sSQL) Then
                Return ""
            End If

            Dim sLowerSQL As String, sFinalSQL As String = ""
            Dim iKey1Index As Integer, iKey2Index As Integer, iValue1Index As Integer, iValue2Index As Integer, iValueLength As Integer
            Dim sTmp As String

            sLowerSQL = sSQL.ToLower

            If sLowerSQL.Substring(0, 6) = "insert" And sLowerSQL.IndexOf(" into ") <> 0 Then
                iKey1Index = sLowerSQL.IndexOf("(")
                iKey2Index = sLowerSQL.IndexOf(")")
                iValue1Index = sLowerSQL.LastIndexOf("(")
                iValue2Index = sLowerSQL.LastIndexOf(")")
                ' Example: "Insert Into T (A) Values ('x')" with B and y. The prefix is "Insert
                ' Into T ", "(A" becomes "(A,B", ") Values " is copied, "('x'" becomes "('x','y'",
                ' and the closing ) is added, giving Insert Into T (A,B) Values ('x','y').
                If iKey1Index > 0 And iKey2Index > 0 And iKey1Index < iKey2Index And iValue1Index > 0 And iValue2Index > 0 And iValue1Index < iValue2Index And iKey1Index < iValue1Index Then
                    '计算原始Insert Into语句
                    sFinalSQL = sSQL.Substring(0, iKey1Index)
                    iValueLength = iKey2Index - iKey1Index
                    sTmp = sSQL.Substring(iKey1Index, iValueLength)
                    '加入字段名
                    If String.IsNullOrEmpty(sTmp.Substring(1).Trim) Then
                        sFinalSQL &= "(" & sFName
                    Else
                        sFinalSQL &= sTmp & "," & sFName
                    End If
                    '加入原始Insert Into语句中其余的部分及字段的值
                    sTmp = sSQL.Substring(iKey2Index, iValue1Index - iKey2Index)
                    sFinalSQL &= sTmp
                    sTmp = sSQL.Substring(iValue1Index, iValue2Index - iValue1Index)
                    If String.IsNullOrEmpty(sTmp.Substring(1).Trim) Then
                        sFinalSQL &= "(" & sDelimiter & sFValue & sDelimiter
                    Else
                        sFinalSQL &= sTmp & "," & sDelimiter & sFValue & sDelimiter
                    End If
                    '加入结束符
                    sTmp = sSQL.Substring(iValue2Index, 1)
                    sFinalSQL &= sTmp

                ElseIf iKey1Index < 0 And iKey2Index < 0 Then
                    ' Example: "Insert Into T" becomes Insert Into T (B) Values ('y').
                    sFinalSQL = sSQL & " (" & sFName & ") Values (" & sDelimiter & sFValue & sDelimiter & ")"
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
            Return sFinalSQL
        Catch ex As Exception
            poEx.Show(ex, "CreateInsertIntoSQL", "根据字段名和值生成SQL语句时出错.", sSQL, bShowException, True)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Appends one assignment to an UPDATE statement: F=value or, with bAccrual, F=F+value. Where
    ''' it goes depends on the positions of " set " and " where " in the lower-cased text, spaces
    ''' included; the original casing of the rest is kept. A statement that does not start with
    ''' update, or that has " set " before index 8, returns "".
    ''' </summary>
    Public Function CreateUpdateSQL(ByVal sSQL As String, ByVal sFName As String, ByVal sFValue As String, Optional ByVal sDelimiter As String = "'", Optional ByVal bAccrual As Boolean = False, Optional ByVal bShowException As Boolean = False) As String
        Try
            If String.IsNullOrEmpty(sSQL) Then
                Return ""
            Else
                Dim sLowerSQL As String, sFinalSQL As String = ""
                Dim iKeyIndex As Integer, iValueIndex As Integer, iValueLength As Integer
                Dim sTmp As String, iLength As Integer
                sLowerSQL = sSQL.ToLower
                If sLowerSQL.Substring(0, 6) = "update" Then
                    iKeyIndex = sLowerSQL.IndexOf(" set ")
                    iValueIndex = sLowerSQL.IndexOf(" where ")
                    iLength = sLowerSQL.Length
                    ' Index 8 is the earliest position " set " can have, right after a
                    ' one-character table name as in "update x".
                    If iKeyIndex >= 8 Then
                        If iKeyIndex < iValueIndex Then
                            ' Example: "Update T Set A=1 Where ID=2" with B, 5 and sDelimiter ""
                            ' keeps "Update T", adds " Set A=1" and ",B=5", then " Where ID=2",
                            ' giving Update T Set A=1,B=5 Where ID=2. With bAccrual the middle
                            ' part is ,B=B+5.
                            sFinalSQL = sSQL.Substring(0, iKeyIndex)
                            iValueLength = iValueIndex - iKeyIndex
                            sTmp = sSQL.Substring(iKeyIndex, iValueLength)
                            If String.IsNullOrEmpty(sTmp.Trim) Then
                                If bAccrual Then
                                    sFinalSQL &= sFName & "=" & sFName & "+" & sDelimiter & sFValue & sDelimiter
                                Else
                                    sFinalSQL &= sFName & "=" & sDelimiter & sFValue & sDelimiter
                                End If
                            Else
                                If bAccrual Then
                                    sFinalSQL &= " " & sTmp.Trim & "," & sFName & "=" & sFName & "+" & sDelimiter & sFValue & sDelimiter
                                Else
                                    sFinalSQL &= " " & sTmp.Trim & "," & sFName & "=" & sDelimiter & sFValue & sDelimiter
                                End If
                            End If

                            sTmp = sSQL.Substring(iValueIndex, iLength - iValueIndex)
                            sFinalSQL &= sTmp
                        Else
                            ' Without " where " the assignment goes at the end, so "Update T Set
                            ' A=1" becomes Update T Set A=1,B=5. A statement ending in " set "
                            ' with nothing after it gets a space instead of a comma.
                            sTmp = sSQL.Substring(iKeyIndex, iLength - iKeyIndex)
                            If sTmp.ToLower.Trim = "set" Then
                                If bAccrual Then
                                    sFinalSQL = sSQL & " " & sFName & "=" & sFName & "+" & sDelimiter & sFValue & sDelimiter
                                Else
                                    sFinalSQL = sSQL & " " & sFName & "=" & sDelimiter & sFValue & sDelimiter
                                End If
                            Else
                                If bAccrual Then
                                    sFinalSQL = sSQL & "," & sFName & "=" & sFName & "+" & sDelimiter & sFValue & sDelimiter
                                Else
                                    sFinalSQL = sSQL & "," & sFName & "=" & sDelimiter & sFValue & sDelimiter
                                End If
                            End If

                        End If
                    ElseIf iKeyIndex <= 0 And iValueIndex <= 0 Then
                        ' With neither keyword, the whole clause is added: "Update T" becomes
                        ' Update T Set B=5.
                        If bAccrual Then
                            sFinalSQL = sSQL & " Set " & sFName & "=" & sFName & "+" & sDelimiter & sFValue & sDelimiter & ""
                        Else
                            sFinalSQL = sSQL & " Set " & sFName & "=" & sDelimiter & sFValue & sDelimiter & ""
                        End If
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
                Return sFinalSQL
            End If
        Catch ex As Exception
            poEx.Show(ex, "CreateUpdateSQL", "根据字段名和值生成SQL语句时出错.", sSQL, bShowException, True)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Backs up a file-based database by copying the file on this machine. If sDBFile does not
    ''' exist, psDB_DatabaseName is tried as the path instead. An optional network drive is mapped
    ''' through a hidden local cmd.exe driven by standard input, the copy is made with File.Copy,
    ''' and the drive is unmapped at the end. Failures return False, and Finally disposes the
    ''' process when one was created.
    ''' </summary>
    Public Function DataBaseBackup(ByVal sDBFile As String, ByVal sDBBackupPath As String, Optional ByVal sDBBackupName As String = "", Optional ByVal sMappedDrive As String = "", Optional ByVal sMappedPath As String = "", Optional ByVal sShareUserID As String = "", Optional ByVal sShareUserPwd As String = "", Optional ByVal bOverWrite As Boolean = True, Optional ByVal bShowException As Boolean = False) As Boolean
        DataBaseBackup = False
        Dim oCmd As Process = Nothing
        Try
            If Not File.Exists(sDBFile) Then
                sDBFile = psDB_DatabaseName
            End If
            If Not File.Exists(sDBFile) Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "源数据库文件不存在！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            Dim sDBFileName As String, sDBBFileFull As String, sTmpFileFull As String
            ' The same Process object serves both the mapping and the later unmapping, so its
            ' StartInfo is set once here.
            oCmd = New Process
            sDBBackupPath = poEx.FmtPath(sDBBackupPath & "\", "\", False)
            If sMappedDrive <> "" And sMappedPath <> "" Then
                '执行映射盘符
                Try
                    oCmd.StartInfo.FileName = "cmd.exe"
                    oCmd.StartInfo.UseShellExecute = False
                    oCmd.StartInfo.RedirectStandardInput = True
                    oCmd.StartInfo.RedirectStandardOutput = True
                    oCmd.StartInfo.RedirectStandardError = True
                    oCmd.StartInfo.CreateNoWindow = True
                    oCmd.Start()
                    ' Only the first character of sMappedDrive is kept and a colon is added, so
                    ' "Z", "Z:" and "Z:\" all become Z:. The later checks and the unmap command
                    ' use this shortened form.
                    sMappedDrive = sMappedDrive.Substring(0, 1) & ":"
                    '删除已映射的盘符
                    sTmpFileFull = "if exist " & sMappedDrive & " net use " & sMappedDrive & " /delete"
                    ' Commands are written to standard input and "exit" ends the shell, so
                    ' WaitForExit returns once both net use commands have run.
                    oCmd.StandardInput.WriteLine(sTmpFileFull)
                    '映射缓存盘符
                    sTmpFileFull = "net use " & sMappedDrive & " " & sMappedPath & " " & sShareUserPwd
                    If sShareUserID <> "" Then
                        sTmpFileFull &= " /user:" & sShareUserID
                    End If
                    oCmd.StandardInput.WriteLine(sTmpFileFull)
                    oCmd.StandardInput.WriteLine("exit")
                    oCmd.WaitForExit()
                Catch ex As Exception
                    oCmd.Close()
                    oCmd.Dispose()
                    Return False
                End Try
            End If

            ' The folder is checked after the mapping step, so a backup path on the mapped drive
            ' exists by the time it is tested.
            If Not poEx.FolderExist(sDBBackupPath, True, bShowException) Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "备份路径不存在，请指定一个正确的路径！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            If sDBBackupName = "" Then
                ' The default name is the source file name without its extension, an underscore,
                ' the YYYYMMDD_HHNNSS timestamp and .bak, so data.mdb becomes
                ' data_<timestamp>.bak.
                sDBFileName = My.Computer.FileSystem.GetFileInfo(sDBFile).Name
                sDBFileName = sDBFileName.Replace(My.Computer.FileSystem.GetFileInfo(sDBFile).Extension, "")
                sDBBackupName = sDBFileName & "_" & poEx.FmtDateTime(Now, True, "YYYYMMDD_HHNNSS", False) & ".bak"
            End If

            sDBBFileFull = poEx.FmtPath(sDBBackupPath & "\" & sDBBackupName, "\", False)
            If sDBBFileFull = "" Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "请指定完整的数据库备份路径及名称！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
            ' An existing target with bOverWrite False stops the backup. Otherwise File.Copy
            ' receives bOverWrite, so an existing file is replaced only when that is allowed.
            If File.Exists(sDBBFileFull) And bOverWrite = False Then
                If bShowException Then
                    poEx.ShowMsg(psTitle, "指定的数据库备份文件已存在，且传递了不覆盖的指令，备份操作被中止！", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            Else
                If poEx.FolderExist(sDBBackupPath, True, bShowException) Then
                    File.Copy(sDBFile, sDBBFileFull, bOverWrite)
                End If
            End If
            If bShowException Then
                ' Whether the success or failure message appears depends on the target file
                ' existing after the copy, not on the copy call itself.
                If File.Exists(sDBBFileFull) Then
                    If bShowException Then
                        If sMappedDrive <> "" And sMappedPath <> "" Then
                            sDBBFileFull = poEx.FmtPath(sDBBFileFull.Replace(sDBBFileFull.Substring(0, 2), sMappedPath), "\", False)
                        End If
                        poEx.ShowMsg(psTitle, "数据库备份成功!" & vbCrLf & vbCrLf & _
                                "存储路径: " & sDBBFileFull, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    poEx.ShowMsg(psTitle, "数据库备份失败！", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If
            If sMappedDrive <> "" And sMappedPath <> "" Then
                Try
                    '删除已映射的盘符
                    sTmpFileFull = "if exist " & sMappedDrive & " net use " & sMappedDrive & " /delete"
                    ' The same Process object is started again with its earlier StartInfo, which
                    ' gives a new shell for the unmap command. Errors here only close the process,
                    ' so the method still returns True.
                    oCmd.Start()
                    oCmd.StandardInput.WriteLine(sTmpFileFull)
                    oCmd.StandardInput.WriteLine("exit")
                    oCmd.WaitForExit()
                    If Not oCmd.HasExited Then
                        oCmd.Kill()
                        oCmd.Close()
                    End If
                Catch ex As Exception
                    oCmd.Close()
                    oCmd.Dispose()
                End Try
            End If
            Return True
        Catch ex As Exception
            poEx.Show(ex, "DataBaseBackup:Access", "备份数据库时出错.", "", bShowException, True)
        Finally
            ' Finally runs on every exit, including the early returns; the Nothing check covers
            ' returns made before the process was created.
            If oCmd IsNot Nothing Then oCmd.Dispose()
        End Try
    End Function
#End Region
End Class
