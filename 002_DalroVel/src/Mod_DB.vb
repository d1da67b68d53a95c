' Holds the database connection settings as module-wide fields, reads and writes them in an XML
' config file, and turns them into a connection string for the chosen driver. The usual flow
' resolves the file path with FmtDBConfigFile, stores it in psDB_ConfigFile, then calls
' GetDatabaseInfo. That method fills the fields from the /DB elements and finishes by calling
' GetConnectionStringA. Server name, port, database name, user and password are stored encoded:
' writes apply EnCrypt1 then EnDesA with psDB_CryptKey, and reads undo them in reverse order with
' DeDesA then DeCrypt1. CreateMsDBConfigFile writes a default file, and both SaveConfigA overloads
' update an existing file but never create one.
Imports System.Data.SqlClient
Imports System.IO

Module Mod_DB

    ''' <summary>
    ''' Driver names accepted by GetConnectionStringA, which upper-cases both these names and the
    ''' configured driver before comparing, so "sqlclient" and "SQLCLIENT" select the same branch.
    ''' </summary>
    Public Structure Qualanix_S_DatabaseDrive
        Public Const sSqlClient As String = "SqlClient"
        Public Const sSqlLocalDB As String = "SqlLocalDB"
        Public Const sSqlExpress As String = "SqlExpress"
        Public Const sOleDb As String = "OleDb"
        Public Const sODBC As String = "ODBC"
        Public Const sAccess As String = "Access"
    End Structure

    '检查文件名称是否有效
    Friend Function CheckFile(ByVal sFile As String) As Boolean
        ' Returns False when the name contains any of the characters * ? < > | or a double quote,
        ' and True otherwise.
        If IsIncludeAnyCharsA(sFile, "*?<>|""", False) = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Friend pbDB_LockDriver As Boolean = False
    Friend psDB_DriverList As String = ""
    ''' <summary>
    ''' Key passed to every EnDesA and DeDesA call in this module, so reads and writes of the config
    ''' file must use the same value.
    ''' </summary>
    Friend psDB_CryptKey As String = "Qualanix.DBA"
    ''' <summary>
    ''' Starts as the SqlClient driver name, so GetConnectionStringA has a fallback driver before
    ''' any config has been read.
    ''' </summary>
    Friend psDB_Driver As String = "SqlClient"

    '格式化数据库配置文件并返回使用的配置文件
    ''' <summary>
    ''' Resolves where the config file lives. Web models ("BS", "B/S", "WEB") use App_Data, and all
    ''' others use the application folder.
    ''' </summary>
    Friend Function FmtDBConfigFile(Optional ByVal sConfigFile As String = "db.config") As String
        Dim sDBConfigFile As String = sConfigFile

        Try
            ' An empty name falls back to db.config. It is placed under App_Data for web models
            ' (psModel of BS, B/S or WEB, in any case) and in the application folder otherwise.
            If sConfigFile = "" Then
                sConfigFile = "db.config"
                Select Case psModel.ToUpper
                    Case "BS", "B/S", "WEB"
                        sDBConfigFile = poEx.FmtPath(poEx.AppPath & "\App_Data\" & sConfigFile, "\\", False)
                    Case Else
                        sDBConfigFile = poEx.FmtPath(poEx.AppPath & "\" & sConfigFile, "\\", False)
                End Select
            Else
                ' A path that already points to an existing file is returned exactly as given,
                ' without going through FmtPath.
                If IO.File.Exists(sConfigFile) Then
                    sDBConfigFile = sConfigFile
                Else
                    ' No drive colon and no slash of either kind means a bare file name. For
                    ' example, "my.config" becomes AppPath\my.config, or
                    ' AppPath\App_Data\my.config for a web model.
                    If sConfigFile.IndexOf(":") < 0 And sConfigFile.IndexOf("\") < 0 And sConfigFile.IndexOf("/") < 0 Then '当前目录
                        Select Case psModel.ToUpper
                            Case "BS", "B/S", "WEB"
                                sDBConfigFile = poEx.FmtPath(poEx.AppPath & "\App_Data\" & sConfigFile, "\\", False)
                            Case Else
                                sDBConfigFile = poEx.FmtPath(poEx.AppPath & "\" & sConfigFile, "\\", False)
                        End Select
                    ElseIf sConfigFile.IndexOf(":") > 0 And sConfigFile.IndexOf("\") > 0 Then
                        sDBConfigFile = poEx.FmtPath(sConfigFile, "\\", False)
                    ElseIf sConfigFile.IndexOf(":") < 0 And sConfigFile.IndexOf("\") >= 0 Then
                        sDBConfigFile = poEx.FmtPath(poEx.AppPath & "\" & sConfigFile, "\\", False)
                    ElseIf sConfigFile.IndexOf(":") > 0 And sConfigFile.IndexOf("/") > 0 Then
                        sDBConfigFile = sConfigFile
                    Else
                        sDBConfigFile = poEx.FmtPath(sConfigFile, "\\", False) 'ex:\xx   \xx\123  /xx/xx//
                    End If

                End If
            End If
        Catch ex As Exception
            ' On any failure the name is returned as it stood, which after the empty-name branch
            ' may already be db.config.
            sDBConfigFile = sConfigFile
        End Try

        Return sDBConfigFile

    End Function

    ''' <summary>
    ''' Path of the XML config file. GetDatabaseInfo and both SaveConfigA overloads read it, so it
    ''' must be set first, usually from FmtDBConfigFile.
    ''' </summary>
    Friend psDB_ConfigFile As String
    Friend psDB_ConnectionString As String
    Friend psDB_ServerName As String
    Friend psDB_ServerPort As String
    Friend psDB_DatabaseName As String
    Friend psDB_UID As String
    Friend psDB_PWD As String
    Friend psDB_ConnectionTimeout As String
    ''' <summary>
    ''' GetDatabaseInfo keeps the string and Boolean forms in step: the string ends up as "0" or "1"
    ''' and the Boolean mirrors it. The same holds for the Debug pair.
    ''' </summary>
    Friend psDB_NTAuthentication As String
    Friend pbDB_NTAuthentication As Boolean
    ''' <summary>
    ''' Holds "1", "0" or anything else. GetConnectionStringA emits true, false or nothing for these
    ''' three cases.
    ''' </summary>
    Friend psDB_MultipleActiveResultSets As String
    Friend pbDB_MultipleActiveResultSets As Boolean
    Public pbDB_Debug As Boolean = False '布尔型打印SQL
    Friend psDB_Debug As String
    Friend psDB_Bak_DatabaseName As String = ""
    Friend psDB_Bak_BackupPath As String = ""
    Friend psDB_Bak_BackupName As String = ""
    Friend psDB_Bak_MappedDrive As String = ""
    Friend psDB_Bak_MappedPath As String = ""
    Friend psDB_Bak_ShareUserID As String = ""
    Friend psDB_Bak_ShareUserPwd As String = ""
    Friend pbDB_Bak_CheckSum As Boolean = True
    Friend pbDB_Bak_Differential As Boolean = True
    Friend pbDB_Bak_Compression As Boolean = True
    Friend pbDB_Bak_OverWrite As Boolean = True

    '获取sql命令
    Friend Function GetSqlCommand(ByVal sSQL As String) As String
        Dim sCmd As String = ""

        Try
            ' Returns the first word of the statement, e.g. " select * from T" gives "select".
            ' With no space, Substring receives a length of -1 and throws, so a one-word statement
            ' such as "COMMIT" returns an empty string.
            sSQL = sSQL.Trim
            sCmd = sSQL.Substring(0, sSQL.IndexOf(" ")).Trim
        Catch ex As Exception
            sCmd = ""
        End Try
        Return sCmd

    End Function

    '获取数据库信息
    Friend Sub GetDatabaseInfo()
        Try
            ' Missing elements fall back to the given defaults. The driver is stored as plain
            ' text, while the next five values are decoded with DeDesA and then DeCrypt1, the
            ' reverse of the order used when saving.
            psDB_Driver = poXML.GetXmlElement(psDB_ConfigFile, "/DB/Driver", "", False)

            psDB_ServerName = DeCrypt1(DeDesA(poXML.GetXmlElement(psDB_ConfigFile, "/DB/ServerName", "", False), psDB_CryptKey, False))
            psDB_ServerPort = DeCrypt1(DeDesA(poXML.GetXmlElement(psDB_ConfigFile, "/DB/ServerPort", "0", False), psDB_CryptKey, False))
            psDB_DatabaseName = DeCrypt1(DeDesA(poXML.GetXmlElement(psDB_ConfigFile, "/DB/DatabaseName", "", False), psDB_CryptKey, False))
            psDB_UID = DeCrypt1(DeDesA(poXML.GetXmlElement(psDB_ConfigFile, "/DB/UID", "", False), psDB_CryptKey, False))
            psDB_PWD = DeCrypt1(DeDesA(poXML.GetXmlElement(psDB_ConfigFile, "/DB/PWD", "", False), psDB_CryptKey, False))
            ' Timeout, NT flag, MARS and Debug are stored as plain text.
            psDB_ConnectionTimeout = poXML.GetXmlElement(psDB_ConfigFile, "/DB/ConnectionTimeout", "0", False)

            psDB_NTAuthentication = poXML.GetXmlElement(psDB_ConfigFile, "/DB/NTAuthentication", "0", False)
            psDB_MultipleActiveResultSets = poXML.GetXmlElement(psDB_ConfigFile, "/DB/MultipleActiveResultSets", "", False)

            psDB_Debug = poXML.GetXmlElement(psDB_ConfigFile, "/DB/Debug", "0", False)


            ' Only the exact string "0" turns the option off. Any other value, including an empty
            ' element, is rewritten to "1", so a later SaveConfigA writes a normalised flag.
            If psDB_NTAuthentication = "0" Then
                pbDB_NTAuthentication = False
            Else
                psDB_NTAuthentication = "1"
                pbDB_NTAuthentication = True
            End If

            If psDB_Debug = "0" Then
                pbDB_Debug = False
            Else
                psDB_Debug = "1"
                pbDB_Debug = True
            End If


            ' Passes the values just read explicitly; with blank arguments GetConnectionStringA
            ' would fall back to these same module fields anyway.
            psDB_ConnectionString = GetConnectionStringA(psDB_Driver, psDB_ServerName, psDB_ServerPort, psDB_DatabaseName, psDB_UID, psDB_PWD, psDB_ConnectionTimeout, pbDB_NTAuthentication, psDB_MultipleActiveResultSets)
        Catch ex As Exception
            ' Failures are reported through poEx.Show rather than thrown. Fields read before the
            ' error keep their new values, and the rest keep their old ones.
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "获取数据库配置信息时出错.", "", True, True)
        End Try
    End Sub

    '转换数据库信息为连接字串
    Friend Function GetConnectionStringA( _
                                                        Optional ByVal sDB_Driver As String = "", _
                                                        Optional ByVal sDB_ServerName As String = "", _
                                                        Optional ByVal sDB_ServerPort As String = "0", _
                                                        Optional ByVal sDB_DatabaseName As String = "", _
                                                        Optional ByVal sDB_UID As String = "", _
                                                        Optional ByVal sDB_PWD As String = "", _
                                                        Optional ByVal sDB_ConnectionTimeout As String = "0", _
                                                        Optional ByVal bDB_NTAuthentication As Boolean = False, _
                                                        Optional ByVal sDB_MultipleActiveResultSets As String = "" _
                                        ) As String
        Dim sConnectionString As String = ""

        Try
            Dim sIntegratedSecurity As String = ""
            Dim sConnectionTimeout As String = ""
            Dim sServerPort As String = ""
            Dim sMultipleActiveResultSets As String = ""
            ' Blank arguments fall back to the module fields, so calling GetConnectionStringA()
            ' with no arguments rebuilds the string from the current settings.
            If sDB_Driver.Trim = "" Then sDB_Driver = psDB_Driver
            If sDB_ServerName.Trim = "" Then sDB_ServerName = psDB_ServerName
            ' The port is replaced by psDB_ServerPort when it is non-numeric or "0" and the stored
            ' port is numeric.
            If (Not IsNumeric(sDB_ServerPort.Trim) Or sDB_ServerPort = "0") And IsNumeric(psDB_ServerPort.Trim) Then sDB_ServerPort = psDB_ServerPort
            If sDB_DatabaseName.Trim = "" Then sDB_DatabaseName = psDB_DatabaseName
            If sDB_UID.Trim = "" Then sDB_UID = psDB_UID
            If sDB_PWD.Trim = "" Then sDB_PWD = psDB_PWD
            If Not IsNumeric(sDB_ConnectionTimeout.Trim) Then sDB_ConnectionTimeout = psDB_ConnectionTimeout

            ' A port becomes a comma suffix on the server name. For example, server "db01" with
            ' port "1433" gives "Data Source=db01,1433", while port "0" adds nothing.
            If IsNumeric(sDB_ServerPort) And sDB_ServerPort > "0" Then
                sServerPort = "," & sDB_ServerPort
            End If

            ' A timeout of "30" becomes "Connect Timeout=30;". A value of "0" adds nothing and
            ' leaves the provider default.
            If IsNumeric(sDB_ConnectionTimeout) And sDB_ConnectionTimeout <> "0" Then
                sConnectionTimeout = "Connect Timeout=" & sDB_ConnectionTimeout & ";"
            End If

            ' With NT authentication, the SSPI setting is appended after the user and password,
            ' which are still written into the string.
            If bDB_NTAuthentication = True Then
                sIntegratedSecurity = "Integrated Security=SSPI;"
            End If

            If sDB_MultipleActiveResultSets = "1" Then
                sMultipleActiveResultSets = "MultipleActiveResultSets=true;"
            ElseIf sDB_MultipleActiveResultSets = "0" Then
                sMultipleActiveResultSets = "MultipleActiveResultSets=false;"
            Else
                sMultipleActiveResultSets = ""
            End If

            ' Each branch builds a provider-specific string. SqlClient and SqlExpress produce the
            ' same text, OleDb adds the Sqloledb provider, and ODBC uses the server name as the
            ' DSN.
            Select Case sDB_Driver.ToUpper
                Case Qualanix_S_DatabaseDrive.sSqlClient.ToUpper
                    sConnectionString = "Data Source=" & sDB_ServerName & sServerPort & ";Initial Catalog=" & sDB_DatabaseName & ";User ID=" & sDB_UID & ";Password=" & sDB_PWD & ";" & sIntegratedSecurity & sConnectionTimeout & sMultipleActiveResultSets
                Case Qualanix_S_DatabaseDrive.sSqlLocalDB.ToUpper
                    ' Here the database name is treated as a file to attach, and the port suffix
                    ' is not used.
                    sConnectionString = "Data Source=" & sDB_ServerName & ";AttachDbFileName=" & sDB_DatabaseName & ";User ID=" & sDB_UID & ";Password=" & sDB_PWD & ";" & sIntegratedSecurity & sConnectionTimeout & sMultipleActiveResultSets
                Case Qualanix_S_DatabaseDrive.sSqlExpress.ToUpper
                    sConnectionString = "Data Source=" & sDB_ServerName & sServerPort & ";Initial Catalog=" & sDB_DatabaseName & ";User ID=" & sDB_UID & ";Password=" & sDB_PWD & ";" & sIntegratedSecurity & sConnectionTimeout & sMultipleActiveResultSets
                Case Qualanix_S_DatabaseDrive.sOleDb.ToUpper
                    sConnectionString = "Provider=Sqloledb;Data Source=" & sDB_ServerName & sServerPort & ";Initial Catalog=" & sDB_DatabaseName & ";User ID=" & sDB_UID & ";Password=" & sDB_PWD & ";" & sIntegratedSecurity & sConnectionTimeout & sMultipleActiveResultSets
                Case Qualanix_S_DatabaseDrive.sODBC.ToUpper
                    sConnectionString = "DSN=" & sDB_ServerName & ";DATABASE=" & sDB_DatabaseName & ";UID=" & sDB_UID & ";PWD=" & sDB_PWD & ";" & sIntegratedSecurity & sConnectionTimeout & sMultipleActiveResultSets
                Case Qualanix_S_DatabaseDrive.sAccess.ToUpper
                    ' For Access the database name is a file path. A name without a drive colon
                    ' that does not start with \\ is placed under the application folder. If the
                    ' resulting file is missing, the application folder and then App_Data are
                    ' tried.
                    Dim sFileMdb As String = sDB_DatabaseName
                    If sFileMdb.IndexOf(":") <= 0 And sFileMdb.Substring(0, 2) <> "\\" Then
                        sFileMdb = poEx.FmtPath(poEx.AppPath & "\" & sDB_DatabaseName, "\", False)
                    End If
                    If Not IO.File.Exists(sFileMdb) Then
                        sFileMdb = poEx.FmtPath(poEx.AppPath & "\" & sDB_DatabaseName, "\", False)
                        If Not IO.File.Exists(sFileMdb) Then
                            sFileMdb = poEx.FmtPath(poEx.AppPath & "\App_Data\" & sDB_DatabaseName, "\", False)
                        End If
                    End If
                    ' Stores the resolved path back into psDB_DatabaseName, so this call changes
                    ' module state and a later SaveConfigA without arguments writes the resolved
                    ' path.
                    psDB_DatabaseName = sFileMdb
                    ' The Jet string leaves out the timeout, SSPI and MARS parts built above.
                    sConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFileMdb & ";User ID=" & sDB_UID & ";Password=" & sDB_PWD & ";Persist Security Info=False;"
                Case Else
                    ' An unknown driver yields an empty string rather than an error.
                    sConnectionString = "" '该类型数据库不支持
            End Select

        Catch ex As Exception
            ' Errors are shown through poEx.Show, and the string built so far, often empty, is
            ' returned.
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "将数据库配置信息转换成连接字串时出错.", "", True, True)
        End Try

        Return sConnectionString

    End Function

    '保存数据库配置信息
    Friend Function SaveConfigA(Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            Dim bSuccess As Boolean = True

            ' Only an existing file is updated. A missing file returns False without being
            ' created, so CreateMsDBConfigFile must run first.
            If IO.File.Exists(psDB_ConfigFile) Then
                ' Each write is combined with And, which does not short-circuit. Every element is
                ' still written after an earlier one fails, and the result is False if any write
                ' failed.
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "Driver", psDB_Driver, True, False)
                ' The five sensitive values are encoded with EnCrypt1 then EnDesA, matching the
                ' DeDesA-then-DeCrypt1 read in GetDatabaseInfo.
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "ServerName", EnDesA(EnCrypt1(psDB_ServerName), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "ServerPort", EnDesA(EnCrypt1(psDB_ServerPort), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "DatabaseName", EnDesA(EnCrypt1(psDB_DatabaseName), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "UID", EnDesA(EnCrypt1(psDB_UID), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "PWD", EnDesA(EnCrypt1(psDB_PWD), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "ConnectionTimeout", psDB_ConnectionTimeout, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "NTAuthentication", psDB_NTAuthentication, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "MultipleActiveResultSets", psDB_MultipleActiveResultSets, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "Debug", psDB_Debug, True, False)
            Else
                bSuccess = False
            End If

            Return bSuccess

        Catch ex As Exception
            ' bShowException is passed through so the caller decides whether the error is
            ' displayed; the method still returns False.
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "保存配置信息时出错.", "", bShowException, True)
            Return False
        End Try
    End Function

    '保存数据库配置信息
    Friend Function SaveConfigA( _
                                Optional ByVal sDB_Driver As String = "", _
                                    Optional ByVal sDB_ServerName As String = "", _
                                    Optional ByVal sDB_ServerPort As String = "0", _
                                    Optional ByVal sDB_DatabaseName As String = "", _
                                    Optional ByVal sDB_UID As String = "", _
                                    Optional ByVal sDB_PWD As String = "", _
                                    Optional ByVal sDB_ConnectionTimeout As String = "0", _
                                    Optional ByVal bDB_NTAuthentication As Boolean = False, _
                                    Optional ByVal sDB_MultipleActiveResultSets As String = "", _
                                    Optional ByVal bDB_Debug As Boolean = False, _
                                    Optional ByVal bShowException As Boolean = False _
                                ) As Boolean
        Try
            Dim bSuccess As Boolean = True

            ' Writes the given arguments, not the module fields, and leaves those fields
            ' unchanged. Blank arguments are written as blank, unlike in GetConnectionStringA, so
            ' call GetDatabaseInfo afterwards to load what was saved.
            If IO.File.Exists(psDB_ConfigFile) Then
                ' Booleans are written as "1" or "0", the flag form that GetDatabaseInfo reads
                ' back.
                Dim sNT As String = "0"
                Dim sDebug As String = "0"
                If bDB_NTAuthentication Then
                    sNT = "1"
                End If

                If bDB_Debug Then
                    sDebug = "1"
                End If
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "Driver", sDB_Driver, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "ServerName", EnDesA(EnCrypt1(sDB_ServerName), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "ServerPort", EnDesA(EnCrypt1(sDB_ServerPort), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "DatabaseName", EnDesA(EnCrypt1(sDB_DatabaseName), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "UID", EnDesA(EnCrypt1(sDB_UID), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "PWD", EnDesA(EnCrypt1(sDB_PWD), psDB_CryptKey, False), True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "ConnectionTimeout", sDB_ConnectionTimeout, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "NTAuthentication", sNT, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "MultipleActiveResultSets", sDB_MultipleActiveResultSets, True, False)
                bSuccess = bSuccess And poXML.SetXmlElement(psDB_ConfigFile, "/DB", "Debug", sDebug, True, False)
            Else
                bSuccess = False
            End If

            Return bSuccess

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "保存配置信息时出错.", "", bShowException, True)
            Return False
        End Try
    End Function

    Friend Function CreateMsDBConfigFile(ByVal sConfigFile As String, Optional ByVal bShowException As Boolean = False) As Boolean
        ' Builds a default SqlClient config for the local server with port "0", so no port suffix
        ' is added. ServerName and ServerPort are encoded as in a save, while DatabaseName, UID
        ' and PWD are left empty.
        Dim sXml As String = ""
        sXml &= "<DB>" & vbCrLf
        sXml &= "<Driver>" & "SqlClient" & "</Driver>" & vbCrLf
        sXml &= "<ServerName>" & EnDesA(EnCrypt1("(local)"), psDB_CryptKey, False) & "</ServerName>" & vbCrLf
        sXml &= "<ServerPort>" & EnDesA(EnCrypt1("0"), psDB_CryptKey, False) & "</ServerPort>" & vbCrLf
        sXml &= "<DatabaseName></DatabaseName>" & vbCrLf
        sXml &= "<UID></UID>" & vbCrLf
        sXml &= "<PWD></PWD>" & vbCrLf
        sXml &= "<ConnectionTimeout>0</ConnectionTimeout>" & vbCrLf
        sXml &= "<NTAuthentication>0</NTAuthentication>" & vbCrLf
        sXml &= "<MultipleActiveResultSets></MultipleActiveResultSets>" & vbCrLf
        sXml &= "<Debug>0</Debug>" & vbCrLf
        sXml &= "</DB>" & vbCrLf

        ' The new file can then be updated by either SaveConfigA overload, since both only write
        ' to a file that already exists.
        Return poXML.CreateXML(sConfigFile, sXml, True, bShowException)

    End Function


End Module
