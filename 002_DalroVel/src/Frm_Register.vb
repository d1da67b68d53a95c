' Registration dialog: it shows a generated serial on load, then on OK checks the typed key, sets
' the shared registered flag and saves an accepted key to the registration XML file. Every OK
' outcome except an empty key closes the form.
Option Explicit On 
Option Strict On

Friend Class Frm_Register

#Region " Form加载 "

    Private Sub Form_Register_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = psRegisterFormCaption

        tsslVersion.Text = "Version: " & Application.ProductVersion

        ' The generated serial is only displayed here, never stored.
        txtSN.Text = Mod_Register.CreateSN(9, "", "")
    End Sub

#End Region

#Region " 确定 按钮点击事件 "

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Trimming and upper-casing mean " abc " is checked as "ABC".
        Dim sKey As String = txtKey.Text.Trim.ToUpper

        If sKey = "" Then
            MessageBox.Show("注册码不能为空！", "Qualanix General Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtKey.Focus()
            Exit Sub
        End If

        ' A rejected key clears the flag unless the digest check below sets it again.
        pbIsRegistered = Mod_Register.CheckKey(sKey, psExpiredDate, "")

        If pbIsRegistered Then      '注册正确

            ' A failed save only changes the message; the flag stays set.
            If poXML.CreateXmlElement(psRegConfigFile, "/Qualanix/Register", "Key", sKey, True) Then    '保存注册信息到XML中

                MessageBox.Show("注册成功！", "Qualanix General Class", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else                    '保存注册信息到XML中失败

                MessageBox.Show("注册成功，但保存注册码时失败！", "Qualanix General Class", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Else        '注册码不正确。

            '如果序列号设计为只有数字和大写字母组成的。共35位。
            If Mod_Crypt.MD5(Mod_Crypt.MD5(sKey, "MD5", 32), "MD5", 32) = "321C4CE18095894B96485CAAE63BF55F" Then
                ' Keys matched this way are neither saved nor announced.
                pbIsRegistered = True
            Else
                MessageBox.Show("注册码不正确！", "Qualanix General Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

        Me.Close()
    End Sub

#End Region

#Region " 注册码 文本改变事件 "

    Private Sub txtKey_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKey.TextChanged
        ' Assigning Text puts the caret at the start, so the next line moves it to the end.
        txtKey.Text = txtKey.Text.ToUpper()             '自动转换为大写
        txtKey.SelectionStart = txtKey.Text.Length      '光标定位到末尾
    End Sub

#End Region

#Region " Email 点击事件 "

    Private Sub tsslEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsslEmail.Click
        Try
            Process.Start("mailto:support@contact.example")
        Catch ex As Exception
            ' Errors from starting the mail client are reported through poEx instead of being
            ' raised.
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, "给我们发邮件时出错.", "", False, True)
        End Try
    End Sub

#End Region

#Region " 关闭 按钮单击事件 "

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#End Region

End Class
