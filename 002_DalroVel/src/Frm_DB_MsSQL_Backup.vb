''' <summary>
''' Collects the settings for a database backup, validates them and hands them to Mod_DB's shared
''' backup fields for other code to use. On load, InitControls fills the controls with defaults. It
''' then reads earlier choices from the XML config file, but only when that file's
''' Bak_SaveBackupConfig flag is not "0". When OK is clicked, CheckData must pass first. btnOK_Click
''' then copies the trimmed inputs into the Mod_DB fields and calls SaveBackupConfig to write them
''' back to the same XML keys InitControls reads, with the share password encrypted. Closing with
''' the other button leaves the Mod_DB fields untouched.
''' </summary>
Friend Class Frm_DB_MsSQL_Backup
    ''' <summary>
    ''' Caption shared by every validation message box in CheckData.
    ''' </summary>
    Private psTitle As String = "Qualanix Database Class"

    Private Sub Frm_DB_MsSQL_Backup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every default and saved value is in place before the user sees the form.
        InitControls()
    End Sub

    Private Sub InitControls()
        '初始化窗体内控件
        Try

            '设定数据库名称
            If Mod_DB.psDB_DatabaseName.IndexOf(":") >= 0 Then
                Me.txtDatabaseName.ReadOnly = False
                Me.txtDatabaseName.Text = Mod_DB.psDB_DatabaseName
            Else
                Me.txtDatabaseName.ReadOnly = True
                Me.txtDatabaseName.Text = Mod_DB.psDB_DatabaseName
            End If

            '设定盘符数据源
            Me.cboMappedDrive.Items.Clear()
            ' The blank first item means no mapped drive. CheckData skips all mapping checks when
            ' it is selected.
            Me.cboMappedDrive.Items.Add("")
            ' Chr(90) down to Chr(65) gives "Z:" through "A:". With the blank item that makes 27
            ' entries, listed in reverse order.
            For i As Integer = 90 To 65 Step -1
                Me.cboMappedDrive.Items.Add(Chr(i) & ":")
            Next
            Me.cboMappedDrive.SelectedIndex = 0

            '默认选项设定
            Me.chkCheckSum.Checked = True
            Me.chkDifferential.Checked = False
            Me.chkCompression.Checked = False
            Me.chkOverWrite.Checked = True

            '读取数据库配置信息并填写相关项
            Dim sValue As String = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_SaveBackupConfig", "0", False)
            ' A missing or "0" Bak_SaveBackupConfig leaves early through Exit Try, so the
            ' form keeps the defaults set above and none of the saved values are loaded.
            If sValue = "0" Then
                Me.chkSaveBackupConfig.Checked = False
                Exit Try
            Else
                Me.chkSaveBackupConfig.Checked = True
            End If
            Me.txtBackupPath.Text = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_BackupPath", "", False)
            Me.txtBackupName.Text = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_BackupName", "", False)
            ' Upper-casing lets a stored "e:" match the "E:" entry in the list.
            sValue = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_MappedDrive", "", False).ToUpper
            ' The string comparison accepts values such as "E:". An empty stored drive fails, so
            ' the blank item stays selected.
            If sValue >= "A:" And sValue <= "Z:" Then
                Me.cboMappedDrive.Text = sValue
            End If
            Me.txtMappedPath.Text = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_MappedPath", "", False)
            Me.txtShareUserID.Text = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_ShareUserID", "", False)
            sValue = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_ShareUserPwd", "", False)
            ' An empty stored password is left blank rather than passed through the Mod_Crypt
            ' calls.
            If sValue <> "" Then
                ' DeDesA runs first with psDB_CryptKey and DeCrypt1 second. This undoes, in
                ' reverse order, the EnCrypt1-then-EnDesA chain in SaveBackupConfig.
                Me.txtShareUserPwd.Text = Mod_Crypt.DeCrypt1(Mod_Crypt.DeDesA(sValue, Mod_DB.psDB_CryptKey, False))
            End If
            ' The fallbacks differ by key: CheckSum falls back to "1" and the other flags to "0".
            ' So when saved settings are active but Bak_OverWrite is missing, OverWrite ends up
            ' unchecked even though its form default is True.
            sValue = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_CheckSum", "1", False)
            If sValue = "0" Then
                Me.chkCheckSum.Checked = False
            Else
                Me.chkCheckSum.Checked = True
            End If
            sValue = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_Differential", "0", False)
            If sValue = "0" Then
                Me.chkDifferential.Checked = False
            Else
                Me.chkDifferential.Checked = True
            End If
            sValue = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_Compression", "0", False)
            If sValue = "0" Then
                Me.chkCompression.Checked = False
            Else
                Me.chkCompression.Checked = True
            End If
            sValue = Mod_Gen.poXML.GetXmlElement(Mod_DB.psDB_ConfigFile, "/DB/Bak_OverWrite", "0", False)
            If sValue = "0" Then
                Me.chkOverWrite.Checked = False
            Else
                Me.chkOverWrite.Checked = True
            End If

        Catch ex As Exception
            Mod_Gen.poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "初始化窗体内控件时出错.", "", True, True)
        End Try

    End Sub

    Private Sub txtBackupPath_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBackupPath.MouseDoubleClick
        '选择备份路径
        Try
            Dim myDialog As System.Windows.Forms.FolderBrowserDialog
            Dim myPath As String = ""

            myDialog = New System.Windows.Forms.FolderBrowserDialog
            myDialog.Description = "请选择数据库备份路径"
            ' Only an OK result with a non-empty folder replaces the text. Cancelling keeps the
            ' current path.
            If myDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                myPath = myDialog.SelectedPath
                If myPath <> "" Then
                    Me.txtBackupPath.Text = myPath
                End If
            End If
            myDialog.Dispose()

        Catch ex As Exception
            Mod_Gen.poEx.Show(System.Reflection.MethodBase.GetCurrentMethod.Name, "选择数据库备份路径时出错:" & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        '备份

        If Me.CheckData Then
            Try

                '传递备份参数
                Mod_DB.psDB_Bak_DatabaseName = Me.txtDatabaseName.Text.Trim
                ' These shared Mod_DB fields are the only output of the form. Values are trimmed
                ' here, while SaveBackupConfig stores most of them untrimmed.
                Mod_DB.psDB_Bak_BackupPath = Me.txtBackupPath.Text.Trim
                Mod_DB.psDB_Bak_BackupName = Me.txtBackupName.Text.Trim
                Mod_DB.psDB_Bak_MappedDrive = Me.cboMappedDrive.Text.Trim
                Mod_DB.psDB_Bak_MappedPath = Me.txtMappedPath.Text.Trim
                Mod_DB.psDB_Bak_ShareUserID = Me.txtShareUserID.Text.Trim
                Mod_DB.psDB_Bak_ShareUserPwd = Me.txtShareUserPwd.Text.Trim
                Mod_DB.pbDB_Bak_CheckSum = Me.chkCheckSum.Checked
                Mod_DB.pbDB_Bak_Differential = Me.chkDifferential.Checked
                Mod_DB.pbDB_Bak_Compression = Me.chkCompression.Checked
                Mod_DB.pbDB_Bak_OverWrite = Me.chkOverWrite.Checked

                '保存备份配置信息
                SaveBackupConfig()

                Me.Close()
            Catch ex As Exception
                ' Only the database name is cleared on failure. Any fields assigned before the
                ' error keep their new values.
                Mod_DB.psDB_Bak_DatabaseName = ""
                Mod_Gen.poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "传递备份参数时出错.", "", True, True)
            End Try
        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closes without writing any Mod_DB backup field or the config file.
        Me.Close()
    End Sub

    Private Sub SaveBackupConfig()
        '变更配置文件
        Try
            ' Nothing is written when the config file does not exist. The file is never created
            ' here.
            If IO.File.Exists(Mod_DB.psDB_ConfigFile) Then
                Dim sValue As String = ""

                ' Every setting is written whether or not chkSaveBackupConfig is checked. The flag
                ' written last only decides whether InitControls loads them next time. Only the
                ' backup path is trimmed before saving.
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_BackupPath", Me.txtBackupPath.Text.Trim, True, False)
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_BackupName", Me.txtBackupName.Text, True, False)
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_MappedDrive", Me.cboMappedDrive.Text, True, False)
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_MappedPath", Me.txtMappedPath.Text, True, False)
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_ShareUserID", Me.txtShareUserID.Text, True, False)
                ' The password goes through EnCrypt1 and then EnDesA with psDB_CryptKey.
                ' InitControls reverses these steps in the opposite order.
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_ShareUserPwd", Mod_Crypt.EnDesA(Mod_Crypt.EnCrypt1(Me.txtShareUserPwd.Text), Mod_DB.psDB_CryptKey, False), True, False)
                ' Each check box is stored as "1" or "0", matching the "0" test used when loading.
                If Me.chkCheckSum.Checked = True Then
                    sValue = "1"
                Else
                    sValue = "0"
                End If
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_CheckSum", sValue, True, False)
                If Me.chkDifferential.Checked = True Then
                    sValue = "1"
                Else
                    sValue = "0"
                End If
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_Differential", sValue, True, False)
                If Me.chkCompression.Checked = True Then
                    sValue = "1"
                Else
                    sValue = "0"
                End If
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_Compression", sValue, True, False)
                If Me.chkOverWrite.Checked = True Then
                    sValue = "1"
                Else
                    sValue = "0"
                End If
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_OverWrite", sValue, True, False)
                If Me.chkSaveBackupConfig.Checked = True Then
                    sValue = "1"
                Else
                    sValue = "0"
                End If
                ' The flag is saved as "0" when unchecked, which makes the next InitControls exit
                ' early and keep the form defaults.
                Mod_Gen.poXML.SetXmlElement(Mod_DB.psDB_ConfigFile, "/DB", "Bak_SaveBackupConfig", sValue, True, False)

            End If

        Catch ex As Exception
            Mod_Gen.poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "变更备份配置信息时出错.", "", True, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure. A failure shows a message,
    ''' moves focus to the failing field where there is one, and returns False.
    ''' </summary>
    Private Function CheckData() As Boolean
        '检查数据有效性
        CheckData = False

        Try

            '数据库名称
            If Me.txtDatabaseName.Text.Trim = "" Then
                ' The name comes from the configuration rather than user input, so no field is
                ' focused.
                MessageBox.Show("[数据库名称]为空，可能是数据库连接配置信息不正确。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                CheckData = False
                Exit Function
            End If

            '备份路径
            If Not Mod_Gen.IsLocalFile(Me.txtBackupPath.Text.Trim) Then
                MessageBox.Show("[备份路径]为必填项，且必须为路径格式（如 E:\dbBack\）。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.txtBackupPath.Focus()
                CheckData = False
                Exit Function
            End If
            If Not Mod_DB.CheckFile(Me.txtBackupPath.Text.Trim) Then
                MessageBox.Show("[备份路径]中包启无效字符。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.txtBackupPath.Focus()
                CheckData = False
                Exit Function
            End If

            '备份名称
            If Not Mod_DB.CheckFile(Me.txtBackupName.Text.Trim) Then
                MessageBox.Show("[备份名称]中包启无效字符。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.txtBackupName.Focus()
                CheckData = False
                Exit Function
            End If

            '映射配置
            '若使用映射功能，则除映射盘符外，其他项必须输入
            If Me.cboMappedDrive.Text <> "" Then

                If Me.txtMappedPath.Text.Trim = "" Then
                    MessageBox.Show("[共享路径]为必填项，且必须为路径格式（如 E:\dbBack\）。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtMappedPath.Focus()
                    CheckData = False
                    Exit Function
                End If
                If Not Mod_DB.CheckFile(Me.txtMappedPath.Text.Trim) Then
                    MessageBox.Show("[共享路径]中包启无效字符。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtMappedPath.Focus()
                    CheckData = False
                    Exit Function
                End If
                ' The backup path must start with the mapped drive. Both are upper-cased, so with
                ' drive "Z:" the path "z:\bak" gives index 0 and passes, while "E:\bak" gives -1
                ' and fails. This test uses the untrimmed path text.
                If Me.txtBackupPath.Text.ToUpper.IndexOf(Me.cboMappedDrive.Text.ToUpper) <> 0 Then
                    MessageBox.Show("[备份路径]与[映射盘符]不符。", psTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtBackupPath.Focus()
                    CheckData = False
                    Exit Function
                End If

            End If

            ' Reached only when every applicable check has passed.
            CheckData = True

        Catch ex As Exception
            Mod_Gen.poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "检测填写的相关项目时出错.", "", True, True)
            ' An unexpected error counts as failed validation, so btnOK_Click hands nothing over.
            CheckData = False
        End Try
    End Function

End Class
