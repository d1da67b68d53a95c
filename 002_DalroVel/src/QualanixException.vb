' Reports errors and writes daily text logs for both web and desktop hosts. On construction it
' probes whether an HTTP request is present and stores "BS" (web) or "CS" (desktop). That mode
' decides two things: whether Show and ShowMsg write an HTML panel into the current response or
' open a Windows Forms message box, and which folder the log files use. The Show overload that
' takes an exception first appends an entry through Save and then displays it. Save, SaveEvent,
' GetLogFile and GetEventFile resolve one file per day under the application folder and create the
' log folders as needed. The date and path helpers are also used internally, and they report their
' own failures back through Show, usually with display turned off.
Imports System.Web
Public Class QualanixException
#Region " Definition Property "
    ''' <summary>
    ''' Caption of every message box this class opens, including the boxes raised when displaying an
    ''' error itself fails.
    ''' </summary>
    Private psTitle As String = "Qualanix Exception"
    ''' <summary>
    ''' Part of both log file names, so instances built with different names write to separate
    ''' files. The constructor keeps this default when it is given an empty string.
    ''' </summary>
    Private psClassName As String = "Ex"
    ''' <summary>
    ''' Holds "BS" or "CS" as set by AppModel. Show and ShowMsg compare it exactly with "BS", while
    ''' the file path methods uppercase it and also accept "B/S" and "WEB".
    ''' </summary>
    Private psModel As String = ""
    ''' <summary>
    ''' Cache for AppPath. It is empty until the first call fills it, and then the same folder is
    ''' returned for the life of the instance.
    ''' </summary>
    Private psAppPath As String = ""

#End Region

#Region " Generate Instance "
    ''' <summary>
    ''' 构造方法
    ''' </summary>
    Public Sub New(Optional ByVal sClassName As String = "Ex")
        If sClassName <> "" Then
            psClassName = sClassName
        End If

        ' The mode is fixed here, once per instance, so every later display and log call follows
        ' the host detected at construction.
        Me.psModel = Me.AppModel()
    End Sub

#End Region

#Region " 1.Private Function "

    ''' <summary>
    ''' 获取应用程序工作模式
    ''' </summary>
    Public Function AppModel() As String
        Try
            ' Reading the request is only a probe and the value is not used. Outside a web request
            ' HttpContext.Current is Nothing, so the member access throws and control moves to the
            ' desktop test.
            Dim sTmp As String = System.Web.HttpContext.Current.Request.ServerVariables("APPL_PHYSICAL_PATH")
            Me.psModel = "BS"
            Return Me.psModel
        Catch ex As Exception
            Try
                ' Reaching StartupPath without an exception is taken to mean a desktop host.
                Dim sTmp As String = System.Windows.Forms.Application.StartupPath
                Me.psModel = "CS"
                Return Me.psModel
            Catch ex1 As Exception
                ' If neither probe succeeds, web mode is assumed.
                Me.psModel = "BS"
                Return Me.psModel
            End Try
        End Try
    End Function

    ''' <summary>
    ''' 获取应用的路径，以"\"结束
    ''' </summary>
    ''' <returns>应用的路径，以"\"结束</returns>
    Public Function AppPath() As String
        Try
            ' Only the first call resolves the folder; later calls return the cached value.
            If String.IsNullOrEmpty(Me.psAppPath) Then
                Me.psAppPath = System.AppContext.BaseDirectory
            End If
            Return Me.psAppPath
        Catch ex As Exception
            Try
                ' Reached only if reading BaseDirectory throws. The folder is then taken from the
                ' web request or the desktop startup path according to psModel, with "\" appended
                ' and doubled separators collapsed by FmtPath.
                Dim sTmp As String = Me.psModel.ToUpper
                If sTmp = "BS" OrElse sTmp = "B/S" OrElse sTmp = "WEB" Then
                    '==== B/S 模式 ====
                    Me.psAppPath = Me.FmtPath(System.Web.HttpContext.Current.Request.ServerVariables("APPL_PHYSICAL_PATH") & "\")
                Else
                    '==== C/S 模式 ====
                    Me.psAppPath = Me.FmtPath(System.Windows.Forms.Application.StartupPath & "\")
                End If
                Return Me.psAppPath
            Catch ex1 As Exception
                ' On a second failure the cached value is returned, which may still be empty.
                ' Callers then build a relative file name instead of receiving an exception.
                Return Me.psAppPath
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Writes a fixed-width error panel with the function name and message, both HTML-encoded, into
    ''' the current web response, or shows a message box on desktop. Nothing is logged by this
    ''' overload.
    ''' </summary>
    Public Sub Show(ByVal sFunctionName As String, ByVal sErrorString As String)
        Try
            Select Case Me.psModel
                Case "BS"
                    HttpContext.Current.Response.Write("<center>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='width:520px;text-align:left;border:0px;color:#333;font-size:13px;'>" & vbCrLf)
                    HttpContext.Current.Response.Write("<fieldset><legend><span style='color:#f00;font-weight:bold;'>&nbsp;Error:&nbsp;</span></legend>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='float:left;width:120px;color:#09c;'>&nbsp;Function Name:</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='float:left;width:360px;'>" & HttpUtility.HtmlEncode(sFunctionName) & "</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='float:left;width:120px;color:#09c;'>&nbsp;Error Message:</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='float:left;width:360px;'>" & HttpUtility.HtmlEncode(sErrorString) & "</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                    HttpContext.Current.Response.Write("</fieldset>" & vbCrLf)
                    HttpContext.Current.Response.Write("</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("</center>" & vbCrLf)
                    ' The script reloads the page after 5000 milliseconds, so the panel is visible
                    ' only briefly before the page is requested again.
                    HttpContext.Current.Response.Write("<script type='text/javascript' language='javascript'>" & vbCrLf)
                    HttpContext.Current.Response.Write("function MyRefresh(){window.location.reload();}" & vbCrLf)
                    HttpContext.Current.Response.Write("setTimeout('MyRefresh()',5000);" & vbCrLf)
                    HttpContext.Current.Response.Write("</script>" & vbCrLf)
                Case Else
                    System.Windows.Forms.MessageBox.Show("错误信息:" & vbCrLf & "函数名称: " & sFunctionName & vbCrLf & "错误提示: " & sErrorString & vbCrLf, Me.psTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select


        Catch ex As Exception
            ' If rendering fails, a one-line notice with the new exception's message is written
            ' instead. An exception raised at this point is not caught and reaches the caller.
            Select Case Me.psModel
                Case "BS"
                    HttpContext.Current.Response.Write("<div>错误处理过程出错: " & HttpUtility.HtmlEncode(ex.Message) & "</div>" & vbCrLf)
                Case Else
                    System.Windows.Forms.MessageBox.Show("错误处理过程出错:" & vbCrLf & ex.Message, Me.psTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' bSave and bShowException are independent. A caller can log silently, as the helper methods
    ''' here do by passing bShowException False, or display without logging.
    ''' </summary>
    Public Sub Show(ByVal oEx As Exception, ByVal sFunctionName As String, ByVal sErrorString As String, Optional ByVal sMemo As String = "", Optional ByVal bShowException As Boolean = True, Optional ByVal bSave As Boolean = True)
        Try
            ' Level 2 drops GetCallFunctionName and Show itself. The name is then the dotted chain
            ' of calls from the outermost frame down to the code that called Show, and an empty
            ' result falls back to the passed name.
            Dim sTmp As String = Me.GetCallFunctionName(2)
            If String.IsNullOrEmpty(sTmp) Then
                sTmp = sFunctionName
            End If

            ' Saving comes before display so the entry is on disk even if rendering then fails.
            If bSave = True Then
                Me.Save(oEx, sTmp, sErrorString, sMemo)
            End If

            If bShowException = True Then
                Select Case Me.psModel
                    Case "BS"
                        HttpContext.Current.Response.Write("<center>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='width:520px;text-align:left;border:0px;color:#333;font-size:13px;'>" & vbCrLf)
                        HttpContext.Current.Response.Write("<fieldset><legend><span style='color:#f00;font-weight:bold;'>&nbsp;Error:&nbsp;</span></legend>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:15px;'></div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='float:left;width:120px;color:#09c;'>&nbsp;Function Name:</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='float:left;width:360px;'>" & HttpUtility.HtmlEncode(sTmp) & "</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='float:left;width:120px;color:#09c;'>&nbsp;Error Message:</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='float:left;width:360px;'>" & HttpUtility.HtmlEncode(sErrorString) & "</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='float:left;width:120px;color:#09c;'>&nbsp;Error Details:</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='float:left;width:360px;'>" & vbCrLf)
                        ' Only the exception's message goes into the details cell. Source, stack
                        ' trace and memo appear only in the desktop box and the log.
                        HttpContext.Current.Response.Write(HttpUtility.HtmlEncode(oEx.Message) & vbCrLf)
                        HttpContext.Current.Response.Write("</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                        HttpContext.Current.Response.Write("</fieldset>" & vbCrLf)
                        HttpContext.Current.Response.Write("</div>" & vbCrLf)
                        HttpContext.Current.Response.Write("</center>" & vbCrLf)
                        HttpContext.Current.Response.Write("<script type='text/javascript' language='javascript'>" & vbCrLf)
                        HttpContext.Current.Response.Write("function MyRefreshEx(){window.location.reload();}" & vbCrLf)
                        HttpContext.Current.Response.Write("setTimeout('MyRefreshEx()',5000);" & vbCrLf)
                        HttpContext.Current.Response.Write("</script>" & vbCrLf)
                    Case Else
                        ' oEx.StackTrace is Nothing for an exception that was never thrown, and
                        ' then the stack path is left empty.
                        System.Windows.Forms.MessageBox.Show("错误信息: " & vbCrLf & "函数名称: " & sTmp & vbCrLf & "错误提示: " & sErrorString & vbCrLf & "错误对象: " & oEx.Source & vbCrLf & "错误详情: " & oEx.Message.Trim & vbCrLf & "堆栈路径: " & (oEx.StackTrace & "").Trim & vbCrLf & "错误备注: " & sMemo & vbCrLf, Me.psTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

                End Select
            End If
        Catch ex As Exception
            ' Failures inside the handling are reported only when display was requested; otherwise
            ' they are dropped.
            If bShowException = True Then
                Select Case Me.psModel
                    Case "BS"
                        HttpContext.Current.Response.Write("<div>错误处理过程出错: " & HttpUtility.HtmlEncode(ex.Message) & "</div>" & vbCrLf)
                    Case Else
                        System.Windows.Forms.MessageBox.Show("错误处理过程出错:" & vbCrLf & ex.Message, Me.psTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End Select
            End If
        End Try
    End Sub

    ''' <summary>
    ''' 保存出错信息
    ''' </summary>
    ''' <param name="oEx">ex</param>
    ''' <param name="sFunctionName">发生异常的方法名称</param>
    ''' <param name="sErrorString">异常的中文描述</param>
    ''' <param name="sMemo">备注</param>
    Public Sub Save(ByVal oEx As Exception, ByVal sFunctionName As String, ByVal sErrorString As String, Optional ByVal sMemo As String = "")
        ' Every failure is swallowed by the empty Catch, so logging never throws into the caller.
        ' This covers a Nothing oEx, whose entry is lost. An exception that was never thrown has
        ' no StackTrace and is logged with an empty stack path.
        Try
            Dim sLogFile As String = Me.GetLogFile '文件物理路径

            '定义StreamWrite基础类
            Using sw As New IO.StreamWriter(sLogFile, True, System.Text.Encoding.UTF8)

                Dim sLog As String = ""

                ' Level 3 skips GetCallFunctionName, Save and one more frame. When Save is reached
                ' through Show, that frame is Show, so the log names the same chain the panel
                ' shows.
                Dim sTmp As String = Me.GetCallFunctionName(3)

                If String.IsNullOrEmpty(sTmp) Then
                    sTmp = sFunctionName
                End If

                ' Each field goes on its own labelled line. Because the text already ends in
                ' vbCrLf, WriteLine adds an empty line, so entries are separated by a blank line.
                sLog = "出错时间: " & Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbCrLf
                sLog = sLog & "函数名称: " & sTmp & vbCrLf
                sLog = sLog & "错误提示: " & sErrorString & vbCrLf
                sLog = sLog & "错误对象: " & oEx.Source & vbCrLf
                sLog = sLog & "错误详情: " & oEx.Message.Trim & vbCrLf
                sLog = sLog & "堆栈路径: " & (oEx.StackTrace & "").Trim & vbCrLf
                sLog = sLog & "错误备注: " & sMemo & vbCrLf

                '写入内容
                sw.WriteLine(sLog)
                sw.Flush()

                '关闭文件并处理缓冲
            End Using

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' 保存异常到文本文件
    ''' </summary>
    Public Sub Save(ByVal sLog As String)
        Try
            Dim sLogFile As String = Me.GetLogFile()

            Using sw As New IO.StreamWriter(sLogFile, True, System.Text.Encoding.UTF8)
                ' For example, Save("Job started") writes the timestamp in square brackets, a
                ' space and "Job started" on one line. The entry goes to the same file the
                ' exception overload uses.
                Dim sTmp As String = String.Format("[{0}] {1}", Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), sLog)

                sw.WriteLine(sTmp)
                sw.Flush()
            End Using

        Catch ex As Exception
            ' The fallback goes through the exception overload, which swallows its own errors and
            ' never calls back into this one, so it cannot recurse.
            Me.Save(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "保存日志出错")
        End Try
    End Sub

    ''' <summary>
    ''' 获取调用此组件的函数层次
    ''' </summary>
    Private Function GetCallFunctionName(Optional ByVal iLevel As Integer = 0) As String
        Try
            Dim st As New System.Diagnostics.StackTrace
            ' GetFrames orders frames from the innermost (index 0, this method) to the outermost,
            ' and the loop walks from the outermost down to iLevel. Example: frames Main(3),
            ' Click(2), Show(1) and this method(0) with iLevel 2 give "Main.Click".
            Dim sfs() As System.Diagnostics.StackFrame = st.GetFrames
            If sfs IsNot Nothing Then
                Dim i As Integer = sfs.Length - 1
                Dim sTmp As String = ""
                ' If iLevel is beyond the last frame, the loop does not run and "" is returned.
                For i = sfs.Length - 1 To iLevel Step -1
                    Dim sf As System.Diagnostics.StackFrame = sfs(i)
                    If sTmp.Length > 0 Then
                        ' Only method names are joined, without type names, so same-named methods
                        ' in different classes look alike.
                        sTmp = sTmp & "." & sf.GetMethod.Name
                    Else
                        sTmp = sf.GetMethod.Name
                    End If
                Next
                Return sTmp
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' 获取日志文件的路径
    ''' </summary>
    Private Function GetLogFile() As String
        Try
            Dim sFolder As String = "" '文件路径

            Dim sTmp As String = Me.psModel.ToUpper
            ' Each folder falls back to its parent when it can neither be found nor created:
            ' App_Data\Log\, then App_Data\, then the application folder. FolderExist is called
            ' with bShowException False so resolving the path never opens a dialog.
            If sTmp = "BS" OrElse sTmp = "B/S" OrElse sTmp = "WEB" Then
                '==== B/S 模式 ====
                sFolder = Me.AppPath() & "App_Data\Log\"
                If Me.FolderExist(sFolder, True, False) = False Then
                    sFolder = Me.AppPath() & "App_Data\"
                    If Me.FolderExist(sFolder, True, False) = False Then
                        sFolder = Me.AppPath()
                    End If
                End If
            Else
                '==== C/S 模式 ====
                sFolder = Me.AppPath() & "Log\"
                If Me.FolderExist(sFolder, True, False) = False Then
                    sFolder = Me.AppPath()
                End If
            End If
            ' One file per class name per day, named like "Qualanix_Ex_YYYYMMDD.Log" with the
            ' digits filled in by FmtDate.
            Return sFolder & "Qualanix_" & Me.psClassName & "_" & Me.FmtDate(Today, True, "YYYYMMDD") & ".Log"
        Catch ex As Exception
            ' If anything above throws, the file goes straight into the application folder under
            ' the same name.
            Return Me.AppPath() & "Qualanix_" & Me.psClassName & "_" & Me.FmtDate(Today, True, "YYYYMMDD") & ".Log"
        End Try
    End Function

    ''' <summary>
    ''' Exposes the current exception log path, for example to show or open it. It returns "" only
    ''' if resolving the path throws.
    ''' </summary>
    Public Function LogFile() As String
        Try
            Return Me.GetLogFile()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' In web mode the button and icon arguments are ignored and no reload script is written. In
    ''' desktop mode the MessageBox result is discarded, so a caller cannot read back which button
    ''' was pressed.
    ''' </summary>
    Public Sub ShowMsg(ByVal sCaption As String, ByVal sMsg As String, Optional ByVal iMsgBoxBtn As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.OK, Optional ByVal iMsgBoxIco As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.Information)
        Try
            Select Case Me.psModel
                Case "BS"
                    ' Encoding runs before the CRLF replacement, so the inserted <br /> tags
                    ' survive while any markup in the message is escaped. A lone line feed is not
                    ' converted.
                    sMsg = HttpUtility.HtmlEncode(sMsg).Replace(vbCrLf, "<br />")
                    HttpContext.Current.Response.Write("<center>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='width:520px;text-align:left;border:0px;color:#333;font-size:13px;'>" & vbCrLf)
                    HttpContext.Current.Response.Write("<fieldset><legend><span style='color:#f00;font-weight:bold;'>&nbsp;" & HttpUtility.HtmlEncode(sCaption) & "&nbsp;</span></legend>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='float:left;width:360px;'>" & sMsg & "</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("<div style='clear:both;overflow:hidden;height:20px;'></div>" & vbCrLf)
                    HttpContext.Current.Response.Write("</fieldset>" & vbCrLf)
                    HttpContext.Current.Response.Write("</div>" & vbCrLf)
                    HttpContext.Current.Response.Write("</center>" & vbCrLf)
                Case Else
                    System.Windows.Forms.MessageBox.Show(sMsg, sCaption, iMsgBoxBtn, iMsgBoxIco)
            End Select

        Catch ex As Exception
            Select Case Me.psModel
                Case "BS"
                    HttpContext.Current.Response.Write("<div>显示提示信息过程出错: " & HttpUtility.HtmlEncode(ex.Message) & "</div>" & vbCrLf)
                Case Else
                    System.Windows.Forms.MessageBox.Show("显示提示信息过程出错:" & vbCrLf & ex.Message, Me.psTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' 格式化日期
    ''' </summary>
    ''' <param name="dtDateTime"></param>
    ''' <param name="bAllowNowTime">格式化时如果日期不正确是否使用当前时间</param>
    ''' <param name="sResultFmt">格式化后结果的日期格式 YYYY-MM-DD</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FmtDate(ByVal dtDateTime As DateTime, Optional ByVal bAllowNowTime As Boolean = True, Optional ByVal sResultFmt As String = "YYYY-MM-DD", Optional ByVal bShowException As Boolean = False) As String
        Try
            ' The year is converted without padding, so years below 1000 have fewer than four
            ' digits. Right takes the last two digits for "YY".
            Dim sY As String = dtDateTime.Year
            Dim sM As String = dtDateTime.Month.ToString("00")
            Dim sD As String = dtDateTime.Day.ToString("00")


            ' Uppercasing makes the tokens case-insensitive, but it also uppercases any literal
            ' letters in the format.
            sResultFmt = sResultFmt.ToUpper
            ' "YYYY" must be replaced before "YY", or a four-digit token would become two
            ' two-digit years. Example: "yyyymmdd" with month 3 and day 5 ends in "0305";
            ' characters other than the four tokens pass through.
            Return sResultFmt.Replace("YYYY", sY).Replace("YY", Right(sY, 2)).Replace("MM", sM).Replace("DD", sD)
        Catch ex As Exception
            ' Failures are always logged but shown only if bShowException is set. The returned
            ' text is the value's default ToString, which follows the current culture.
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "格式化日期时出错", , bShowException, True)
            Return dtDateTime.ToString
        End Try
    End Function

    ''' <summary>
    ''' 格式化日期
    ''' </summary>
    ''' <param name="sDateTime">如果日期不正确将返回异常</param>
    ''' <param name="bAllowNowTime">格式化时如果日期不正确是否使用当前时间</param>
    ''' <param name="sResultFmt">格式化后结果的日期格式 YYYY-MM-DD 或 YYYY/MM/DD</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FmtDate(Optional ByVal sDateTime As String = "", Optional ByVal bAllowNowTime As Boolean = True, Optional ByVal sResultFmt As String = "YYYY-MM-DD", Optional ByVal bShowException As Boolean = False) As String
        Try
            ' Dots become dashes so dotted forms are accepted by IsDate, and trimming drops
            ' surrounding blanks. A Nothing argument throws here, is logged, and Nothing is
            ' returned.
            sDateTime = sDateTime.Replace(".", "-").Trim()
            Dim dtDateTime As DateTime
            ' IsDate and DateTime.Parse both follow the current culture settings, so the same text
            ' can be read differently on different machines.
            If IsDate(sDateTime) Then
                dtDateTime = DateTime.Parse(sDateTime)
            Else
                ' With the default empty string this branch is taken, giving the current date.
                If bAllowNowTime = True Then
                    dtDateTime = Now
                Else
                    ' Without bAllowNowTime, the cleaned text (dots already replaced) is returned
                    ' instead of a formatted date.
                    Return sDateTime
                End If
            End If

            Return Me.FmtDate(dtDateTime, bAllowNowTime, sResultFmt, bShowException)

        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "格式化日期时出错", , bShowException, True)
            Return sDateTime
        End Try
    End Function

    ''' <summary>
    ''' 格式化日期时间
    ''' </summary>
    ''' <param name="dtDateTime"></param>
    ''' <param name="bAllowNowTime">格式化时如果日期不正确是否使用当前时间</param>
    ''' <param name="sResultFmt">格式化后结果的日期格式 YYYY-MM-DD HH:NN:SS</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FmtDateTime(ByVal dtDateTime As DateTime, Optional ByVal bAllowNowTime As Boolean = True, Optional ByVal sResultFmt As String = "YYYY-MM-DD HH:NN:SS", Optional ByVal bShowException As Boolean = False) As String
        Try
            Dim sY As String = dtDateTime.Year
            Dim sM As String = dtDateTime.Month.ToString("00")
            Dim sD As String = dtDateTime.Day.ToString("00")

            Dim sH As String = dtDateTime.Hour.ToString("00")
            Dim sN As String = dtDateTime.Minute.ToString("00")
            Dim sS As String = dtDateTime.Second.ToString("00")


            sResultFmt = sResultFmt.ToUpper
            ' "MM" is the month and "NN" the minute. Because "MM" is replaced before the time
            ' tokens, a minute written as "MM" would show the month. Hours are 24-hour: 2 PM, 7
            ' minutes and 9 seconds give "14:07:09" for "HH:NN:SS".
            Return sResultFmt.Replace("YYYY", sY).Replace("YY", Right(sY, 2)).Replace("MM", sM).Replace("DD", sD).Replace("HH", sH).Replace("NN", sN).Replace("SS", sS)
        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "格式化日期与时间时出错", , bShowException, True)
            Return dtDateTime.ToString
        End Try
    End Function

    ''' <summary>
    ''' 格式化日期时间
    ''' </summary>
    ''' <param name="bAllowNowTime">格式化时如果日期不正确是否使用当前时间</param>
    ''' <param name="sDateTime">日期时间值</param>
    ''' <param name="sResultFmt">格式化后结果的日期格式 YYYY-MM-DD HH:NN:SS</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FmtDateTime(Optional ByVal sDateTime As String = "", Optional ByVal bAllowNowTime As Boolean = True, Optional ByVal sResultFmt As String = "YYYY-MM-DD HH:NN:SS", Optional ByVal bShowException As Boolean = False) As String
        Try
            ' Same parsing and fallbacks as the string overload of FmtDate, with the time included
            ' in the output.
            sDateTime = sDateTime.Replace(".", "-").Trim()
            Dim dtDateTime As DateTime
            If IsDate(sDateTime) Then
                dtDateTime = DateTime.Parse(sDateTime)
            Else
                If bAllowNowTime = True Then
                    dtDateTime = Now
                Else
                    Return sDateTime
                End If
            End If

            Return Me.FmtDateTime(dtDateTime, bAllowNowTime, sResultFmt, bShowException)

        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "格式化日期与时间时出错", , bShowException, True)
            Return sDateTime
        End Try
    End Function

    ''' <summary>
    ''' 格式化文件路径
    ''' </summary>
    ''' <param name="sPath">文件路径</param>
    ''' <param name="sLinkSign">文件路径连接符 \</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FmtPath(ByVal sPath As String, Optional ByVal sLinkSign As String = "\", Optional ByVal bShowException As Boolean = False) As String
        Try
            ' "C:/a//b\\\c" becomes "C:\a\b\c", and then each "\" becomes sLinkSign, so passing
            ' "/" yields a forward-slash path. The loop ends because each pass shortens the
            ' string. A leading "\\" of a network share path is kept.
            sPath = sPath.Replace("/", "\")
            ' The collapse loop reduces every run of backslashes, including the leading pair, to
            ' one, so one is prepended again. A path starting with three or more backslashes
            ' therefore comes out with exactly two.
            Dim sShare As String = If(sPath.StartsWith("\\"), "\", "")

            While sPath.IndexOf("\\") >= 0
                sPath = sPath.Replace("\\", "\")
            End While

            ' The substitution runs after collapsing, so a sLinkSign of "\\" doubles every
            ' separator in the result.
            sPath = (sShare & sPath).Replace("\", sLinkSign)

            Return sPath
        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "格式化文件路径时出错", , bShowException, True)
            Return sPath
        End Try
    End Function

    ''' <summary>
    ''' 检测文件是否存在
    ''' </summary>
    ''' <param name="sFile">文件</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FileExist(ByVal sFile As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try
            ' Paths containing wildcard or other reserved characters are rejected with False
            ' before the file system is touched.
            If Me.IsIncludeAnyChars(sFile, "*?<>|""", False) = True Then
                Return False
            End If

            sFile = Me.FmtPath(sFile)

            ' File.Exists returns False for a folder path or when access is denied, rather than
            ' throwing.
            Return IO.File.Exists(sFile)
        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "检测文件是否存在时出错", , bShowException, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 检测文件夹是否存在，如果不存在则创建
    ''' </summary>
    ''' <param name="sPath">文件夹</param>
    ''' <param name="bCreate">如果不存在则创建否则不创建</param>
    ''' <param name="bShowException">是否显示异常</param>
    Public Function FolderExist(ByVal sPath As String, Optional ByVal bCreate As Boolean = False, Optional ByVal bShowException As Boolean = True) As Boolean
        ' Unlike the other helpers here, bShowException defaults to True, so a failed creation is
        ' displayed unless the caller passes False.
        Try
            If Me.IsIncludeAnyChars(sPath, "*?<>|""", False) = True Then
                Return False
            End If

            sPath = Me.FmtPath(sPath)

            If IO.Directory.Exists(sPath) Then
                Return True
            Else
                If bCreate = True Then
                    '创建文件夹
                    Try
                        ' CreateDirectory also creates any missing parent folders, so
                        ' "App_Data\Log\" can be made in one call.
                        IO.Directory.CreateDirectory(sPath)
                        Return True
                    Catch Ex As Exception
                        ' Saved only when shown: the log files call this with bShowException
                        ' False, and saving would look for the same folder again, without end.
                        Me.Show(Ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "您所在的用户没有权限创建文件夹或其它错误导至不能创建文件夹", , bShowException, bShowException)
                        Return False
                    End Try
                Else
                    ' An absent folder with bCreate False simply gives False.
                    Return False
                End If
            End If

        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "检测文件夹是否存在时出错", , bShowException, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 检测字符串中是否包含指定字符中的任一字符
    ''' </summary>
    ''' <param name="sStr">待检测的字符串</param>
    ''' <param name="sIncludeStr">一串字符组合，如："%,*,|,!"</param>
    ''' <param name="bShowException">是否显示异常</param>
    Private Function IsIncludeAnyChars(ByVal sStr As String, ByVal sIncludeStr As String, Optional ByVal bShowException As Boolean = False) As Boolean
        Try

            ' In Visual Basic, comparing Nothing with "" is true, so a Nothing string returns
            ' False instead of throwing.
            If sStr = "" Or sIncludeStr = "" Then
                Return False
            End If

            ' Each character of sIncludeStr is tested on its own, including any commas, and the
            ' scan stops at the first match. Example: "a*b" returns True on the first character of
            ' "*?<>|\"".
            For i As Integer = 0 To sIncludeStr.Length - 1
                If sStr.IndexOf(sIncludeStr.Substring(i, 1), 0) >= 0 Then
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            Me.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "检测字符串中是否包含指定字符中的任一字符时出错", , bShowException, True)
            Return False
        End Try
    End Function
#End Region

#Region " SaveEvents "

    '''<summary>
    ''' 保存业务记录
    ''' </summary>
    ''' <param name="sContents">文本内容</param>
    ''' <param name="sMemo">备注</param>
    Public Sub SaveEvent(ByVal sContents As String, Optional ByVal sMemo As String = "")
        ' Appends a time, content and memo entry to the event file, separated from the next entry
        ' by a blank line as in Save. Every error is swallowed, so callers never see a failure.
        Try
            Dim sLogFile As String = Me.GetEventFile        '文件物理路径

            '定义StreamWrite基础类
            Dim sw As New IO.StreamWriter(sLogFile, True, System.Text.Encoding.UTF8)

            Dim sLog As String = ""

            sLog = "事件时间: " & Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbCrLf
            sLog = sLog & "事件内容: " & sContents & vbCrLf
            sLog = sLog & "事件备注: " & sMemo & vbCrLf

            '写入内容
            sw.WriteLine(sLog)
            sw.Flush()

            '关闭文件并处理缓冲
            sw.Close()

        Catch ex As Exception
        End Try

    End Sub

    '''<summary>
    ''' 获取事件文件的路径
    ''' </summary>
    Private Function GetEventFile() As String
        ' The folder choice mirrors GetLogFile; keep the two in step so both logs land in the same
        ' folder, e.g. "QualanixEvent_Ex_YYYYMMDD.Log".
        Try
            Dim sFolder As String = "" '文件路径

            ' Accepts the same three spellings of web mode as GetLogFile, compared after
            ' uppercasing.
            Select Case Me.psModel.ToUpper
                Case "BS", "B/S", "WEB"
                    '==== B/S 模式 ====
                    sFolder = Me.AppPath() & "App_Data\Log\"
                    If Me.FolderExist(sFolder, True, False) = False Then
                        sFolder = Me.AppPath() & "App_Data\"
                        If Me.FolderExist(sFolder, True, False) = False Then
                            sFolder = Me.AppPath()
                        End If
                    End If
                Case Else
                    '==== C/S 模式 ====
                    sFolder = Me.AppPath() & "Log\"
                    If Me.FolderExist(sFolder, True, False) = False Then
                        sFolder = Me.AppPath()
                    End If
            End Select

            ' The "QualanixEvent_" prefix keeps events apart from the exception entries that
            ' GetLogFile places in the same folder.
            Return sFolder & "QualanixEvent_" & Me.psClassName & "_" & Me.FmtDate(Today, True, "YYYYMMDD") & ".Log"
        Catch ex As Exception
            ' If resolving the folder throws, the event file goes straight into the application
            ' folder.
            Return Me.AppPath() & "QualanixEvent_" & Me.psClassName & "_" & Me.FmtDate(Today, True, "YYYYMMDD") & ".Log"
        End Try
    End Function

#End Region

End Class
