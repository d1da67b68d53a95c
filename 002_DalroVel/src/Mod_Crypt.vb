Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Collects string-scrambling helpers that share this module's constants. They compute hex digests
''' of UTF-8 text, run a position-chained substitution cipher over the codebook sCipherKey
''' (EnCrypt1/DeCrypt1), convert DES ciphertext to and from uppercase hex (EnDesA/DeDesA), and map
''' eight-digit dates to characters through tables built from psDicString. EnDateHas combines the
''' date encoding with MD5: it encodes the date, hashes that code twice, and places the code's four
''' character pairs inside a 32-character result. DeDateHas pulls those pairs back out and verifies
''' them by re-encoding. GetDateFromKey and GetDatePwdFromKey read eight characters from fixed
''' places of a 44-character key, and GetDateFromKey then decodes them as a date. On an exception,
''' each function returns an empty string or its input instead of throwing.
''' </summary>
Module Mod_Crypt
    ''' <summary>
    ''' Digit alphabet that EnStartOrEndDate and DeStartOrEndDate index by 1-based position to build
    ''' psDic1 and psDic2, so editing it changes every encoded date and leaves codes made earlier
    ''' unreadable.
    ''' </summary>
    Public Const psDicString As String = "1234567890ABCDEF"
    Public psMarker As String = "Qualanix.General.Function"

    Private Const sCipherKey_02 As String = "vn!%fJB$|Yp@7G#4&*O<w,(9W./KuS0c"
    Private Const sCipherKey_01 As String = "2q+[6]\{LE'roUhyN15eAQzTblZtFxM^"
    Private Const sCipherKey_03 As String = ")-ijRaHg? ;>d3D""Im8=_}XCP`~Vk:s"
    ''' <summary>
    ''' Codebook for EnCrypt1 and DeCrypt1, joined in the order 02, 03, 01. Both sides look
    ''' characters up with IndexOf, so changing a part or the order breaks decoding of text
    ''' encrypted earlier, and characters absent from it pass through unchanged.
    ''' </summary>
    Private Const sCipherKey As String = sCipherKey_02 & sCipherKey_03 & sCipherKey_01

    ''' <summary>
    ''' MD5加密
    ''' </summary>
    ''' <param name="sStr">加密字符串</param>
    ''' <param name="sAlgorithm">加密算法，默认MD5，可取值：MD5，SHA1，SHA256，SHA384，SHA512</param>
    ''' <param name="iLength">加密后字符串长度，默认为32，可取值：16，32</param>
    Public Function MD5(ByVal sStr As String, Optional ByVal sAlgorithm As String = "MD5", Optional iLength As Integer = 32) As String
        MD5 = ""
        Try
            Dim sRet As String
            ' sAlgorithm is matched case-insensitively; Nothing throws here, and the Catch returns
            ' an empty string.
            Select Case sAlgorithm.ToUpper
                Case "MD5"
                    sRet = BitConverter.ToString(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(sStr)))
                    ' BitConverter writes pairs such as 3F-A0; removing the dashes leaves 32 hex
                    ' characters for MD5's 16 bytes.
                    sRet = sRet.Replace("-", "").ToUpper
                    If iLength = 16 Then
                        ' The 16-character form is the middle of the 32-character digest, starting
                        ' at zero-based index 8.
                        MD5 = sRet.Substring(8, 16)
                    Else
                        MD5 = sRet
                    End If
                Case "SHA1"
                    sRet = BitConverter.ToString(System.Security.Cryptography.SHA1.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(sStr)))
                    sRet = sRet.Replace("-", "")
                    MD5 = sRet
                Case "SHA256"
                    sRet = BitConverter.ToString(System.Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(sStr)))
                    sRet = sRet.Replace("-", "")
                    MD5 = sRet
                Case "SHA384"
                    sRet = BitConverter.ToString(System.Security.Cryptography.SHA384.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(sStr)))
                    sRet = sRet.Replace("-", "")
                    MD5 = sRet
                Case "SHA512"
                    sRet = BitConverter.ToString(System.Security.Cryptography.SHA512.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(sStr)))
                    sRet = sRet.Replace("-", "")
                    MD5 = sRet
                Case Else
                    ' An unknown algorithm name returns the input unhashed rather than an empty
                    ' string.
                    MD5 = sStr
            End Select
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "MD5加密时出错", "", False, True)
            MD5 = ""
        End Try

    End Function

    Public Function EnCrypt1(ByVal sCode As String) As String
        Dim nKeyLen As UInt32  '密钥字符串的长度
        Dim nLen As UInt32     '编码字符串的长度
        Dim nIndex1 As UInt32
        Dim nIndex2 As UInt32
        Dim nIndex3 As UInt32
        Dim nNum As UInt32
        Dim sRet As String = ""
        Dim sTmp As String       '临时存放变量

        Try
            ' Nothing compares equal to "" in Visual Basic, so both empty and Nothing input return
            ' an empty string.
            If sCode = "" Then
                EnCrypt1 = ""
                Exit Function
            End If

            nKeyLen = sCipherKey.Length
            nLen = sCode.Length
            '生成随机数
            Randomize()

            '加密过程:
            '取码表中的一个字符替换原字符串中的一个字
            '创建两个随机数字，以备编码后可以区分是加密的还是未加密的
            '其实就是是个特殊标记，因为某些情况下可能某个字符在码表中不存在，就不进行替换
            '这样通过解码就可以区分哪些字符是未加密的了
            Dim sNum1 As UInt32 = Int(Rnd(1) * 10)
            ' Two random digits from 0 to 9 seed the running offset and are written as the first
            ' and last characters of the result, so DeCrypt1 can rebuild the same offset.
            Dim sNum2 As UInt32 = Int(Rnd(2) * 10)
            nIndex3 = sNum1 + sNum2

            For nNum = 1 To nLen
                sTmp = sCode.Substring(nNum - 1, 1)
                ' 1-based position of the character in the codebook, or 0 when it is absent.
                nIndex2 = sCipherKey.IndexOf(sTmp) + 1

                If (nIndex2 > 0) Then
                    ' The position is shifted by the 1-based character index and the running
                    ' offset, wrapped into the codebook, and the character mirrored from the end
                    ' is emitted. Example: position 5, first character, digits 3 and 4 (offset 7)
                    ' give 13, so the output is the character at 1-based position nKeyLen-13.
                    nIndex1 = nIndex2 + nNum + nIndex3
                    nIndex1 = nIndex1 Mod nKeyLen
                    If nIndex1 < 0 Then nIndex1 = nKeyLen + nIndex1
                    sRet = sRet & sCipherKey.Substring(nKeyLen - nIndex1 - 1, 1)
                    ' The next offset is the emitted character's 1-based position (nKeyLen-13 in
                    ' the example), so each output depends on the one before and characters must
                    ' be decoded in order.
                    nIndex3 = nKeyLen - nIndex1
                Else
                    sRet = sRet & sTmp
                    ' A passed-through character resets the offset to its own index, which
                    ' DeCrypt1 repeats in its Else branch.
                    nIndex3 = nNum
                End If
            Next

            ' DeCrypt1 reads exactly one leading and one trailing character back as these digits.
            sRet = sNum1.ToString & sRet & sNum2.ToString
            EnCrypt1 = sRet
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "加密字符串时出错", "", False, True)
            EnCrypt1 = ""
        End Try
    End Function

    Public Function DeCrypt1(ByVal sCode As String) As String
        Dim nKeyLen As UInt32  '密钥字符串的长度
        Dim nLen As UInt32   '编码字符串的长度
        Dim nIndex1 As Long
        Dim nIndex2 As Long
        Dim nIndex3 As Long
        Dim nNum As Long
        Dim sRet As String = ""
        Dim sTmp As String   '临时存放变量

        Dim sNum1 As String
        Dim sNum2 As String

        Try
            If String.IsNullOrEmpty(sCode) Then
                DeCrypt1 = ""
                Exit Function
            End If

            Dim sTmpCode As String = sCode
            sNum1 = sTmpCode.Substring(0, 1)
            sNum2 = sTmpCode.Substring(sTmpCode.Length - 1, 1)

            ' Input that does not start and end with a digit is returned as it is.
            If Not IsNumeric(sNum1) Or Not IsNumeric(sNum2) Then
                DeCrypt1 = sCode
                Exit Function
            End If

            nKeyLen = sCipherKey.Length
            nLen = sTmpCode.Length

            ' Strips the two digits. A one-character input that is a digit makes nLen - 2 invalid
            ' and throws, so the Catch returns the input unchanged.
            sTmpCode = sTmpCode.Substring(1, nLen - 2)
            nLen = sTmpCode.Length

            '解码的时候要和加密取反
            '加密是用 Len + nIndex1 + nNum，解码就是用 Len - nIndex1 - Num
            nIndex3 = Integer.Parse(sNum1) + Integer.Parse(sNum2)

            For nNum = 1 To nLen
                sTmp = sTmpCode.Substring(nNum - 1, 1)
                nIndex2 = sCipherKey.IndexOf(sTmp) + 1

                If nIndex2 > 0 Then
                    ' Inverse of EnCrypt1: subtracting the offset and the index from nKeyLen minus
                    ' the found position recovers the original position. In the example, position
                    ' nKeyLen-13 gives nKeyLen-(nKeyLen-13)-7-1 = 5.
                    nIndex1 = nKeyLen - nIndex2 - nIndex3 - nNum
                    nIndex1 = nIndex1 Mod nKeyLen
                    If nIndex1 < 0 Then nIndex1 = nKeyLen + nIndex1
                    ' Positions are 1-based, so a wrapped result of 0 stands for the last codebook
                    ' character.
                    If nIndex1 = 0 Then nIndex1 = nKeyLen
                    sRet = sRet & sCipherKey.Substring(nIndex1 - 1, 1)
                    ' Same chaining as EnCrypt1: the encrypted character's own position is exactly
                    ' the offset EnCrypt1 used for the next character.
                    nIndex3 = nIndex2
                Else
                    sRet = sRet & sTmp
                    nIndex3 = nNum
                End If
            Next
            DeCrypt1 = sRet

        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "解密字符串时出错", "", False, False)
            DeCrypt1 = sCode
        End Try
    End Function

    Public Function EnDesA(ByVal sStr As String, Optional ByVal sKey As String = "Qualanix.Des", Optional bShowException As Boolean = False) As String
        '如果没有密钥就用Hctc.Des这组
        '密钥至少为8字符，不足8位则使用Hctc.Des，如果超过8位，只取前8位
        Try
            If sStr.Length = 0 Then
                EnDesA = ""
                Exit Function
            End If

            ' Keys shorter than 8 characters are replaced by the default key. Longer ones, the
            ' default included, are cut to their first 8 characters, since DES takes an 8-byte
            ' key.
            If sKey.Length < 8 Then
                sKey = "Qualanix.Des"
            End If

            If sKey.Length > 8 Then
                sKey = sKey.Substring(0, 8)
            End If

            Dim desp As New DESCryptoServiceProvider
            ' Encoding.Default is used here and in DeDesA, so text only round-trips where both
            ' sides share that encoding.
            Dim bs As Byte() = Encoding.Default.GetBytes(sStr)
            '密钥必须是8个字符，  
            desp.Key = Encoding.ASCII.GetBytes(sKey)
            '初始化向量必须是8个字符，  
            desp.IV = Encoding.ASCII.GetBytes(sKey)
            Dim ms As New MemoryStream()
            ' The same 8 key bytes serve as key and IV. With the provider's default CBC mode and
            ' PKCS7 padding, 5 input bytes become one 8-byte block.
            Dim cs As New CryptoStream(ms, desp.CreateEncryptor, CryptoStreamMode.Write)
            cs.Write(bs, 0, bs.Length)
            ' FlushFinalBlock writes the padded last block into ms; without it the output would
            ' lack that block.
            cs.FlushFinalBlock()

            Dim ret As New StringBuilder()
            Dim b As Byte
            For Each b In ms.ToArray()
                ' Each byte becomes two uppercase hex digits, so one 8-byte block gives 16
                ' characters.
                ret.AppendFormat("{0:X2}", b)
            Next
            EnDesA = ret.ToString()
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "DES加密字符串时出错", "", bShowException, False)
            EnDesA = ""
        End Try
    End Function

    Public Function DeDesA(ByVal sStr As String, Optional ByVal sKey As String = "Qualanix.Des", Optional bShowException As Boolean = False) As String
        Try
            '如果没有密钥就用Hctc.Des这组
            '密钥至少为8字符，不足8位则使用Hctc.Des，如果超过8位，只取前8位
            If sStr.Length = 0 Then
                DeDesA = ""
                Exit Function
            End If

            If sKey.Length < 8 Then
                sKey = "Qualanix.Des"
            End If

            If sKey.Length > 8 Then
                sKey = sKey.Substring(0, 8)
            End If

            Dim desp As New DESCryptoServiceProvider

            '把字符串放入byte数组
            Dim len As Integer
            ' Half the hex length minus one is the last array index: 16 hex characters give 7, an
            ' 8-byte array.
            len = sStr.Length / 2 - 1
            Dim bsDe As Byte() = New Byte(len) {}
            Dim i As Integer
            Dim tmp As Integer
            For i = 0 To len
                ' Each pair of hex digits is parsed base 16 into one byte. A non-hex pair, or
                ' ciphertext not made with this key and padding, throws, and the Catch returns an
                ' empty string.
                tmp = Convert.ToInt32(sStr.Substring(i * 2, 2), 16)
                bsDe(i) = tmp
            Next
            '密钥必须是8个字符，  
            desp.Key = Encoding.ASCII.GetBytes(sKey)
            '初始化向量必须是8个字符，  
            desp.IV = Encoding.ASCII.GetBytes(sKey)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, desp.CreateDecryptor, CryptoStreamMode.Write)
            cs.Write(bsDe, 0, bsDe.Length)
            cs.FlushFinalBlock()
            Dim ret As String = Encoding.Default.GetString(ms.ToArray)
            If String.IsNullOrEmpty(ret) Then
                ' An empty decryption result returns the hex input itself instead of an empty
                ' string.
                DeDesA = sStr
                Exit Function
            Else
                DeDesA = ret
            End If
        Catch ex As Exception
            poEx.Show(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, "DES解密字符串时出错", "", bShowException, False)
            DeDesA = ""
        End Try
    End Function

    Public Function GetDateFromKey(ByVal sKey As String, Optional ByVal btFlag As Byte = 0) As String
        Try
            Dim sRet As String = ""
            ' Only 44-character keys are read; Len gives 0 for Nothing, so Nothing also returns an
            ' empty string.
            If Len(sKey) <> 44 Then
                GetDateFromKey = ""
                Exit Function
            End If

            If btFlag = 0 Then
                ' Flag 0 takes two characters from each of the 1-based positions 1, 10, 19 and 28,
                ' and any other flag uses 7, 16, 25 and 34. This gives an eight-character code,
                ' which is decoded with the same flag.
                sRet = Mid(sKey, 1, 2) & Mid(sKey, 10, 2) & Mid(sKey, 19, 2) & Mid(sKey, 28, 2)
            Else
                sRet = Mid(sKey, 7, 2) & Mid(sKey, 16, 2) & Mid(sKey, 25, 2) & Mid(sKey, 34, 2)
            End If

            GetDateFromKey = DeStartOrEndDate(sRet, btFlag)

        Catch ex As Exception
            GetDateFromKey = ""
        End Try
    End Function

    Public Function GetDatePwdFromKey(ByVal sKey As String, Optional ByVal btFlag As Byte = 0) As String
        GetDatePwdFromKey = ""
        Try

            If Len(sKey) <> 44 Then
                Exit Function
            End If

            If btFlag = 0 Then
                ' Same positions as GetDateFromKey, but the code is returned without decoding.
                GetDatePwdFromKey = Mid(sKey, 1, 2) & Mid(sKey, 10, 2) & Mid(sKey, 19, 2) & Mid(sKey, 28, 2)
                Exit Function
            End If

            GetDatePwdFromKey = Mid(sKey, 7, 2) & Mid(sKey, 16, 2) & Mid(sKey, 25, 2) & Mid(sKey, 34, 2)
        Catch ex As Exception
            GetDatePwdFromKey = ""
        End Try
    End Function

    Public Function EnStartOrEndDate(ByVal sDate As String, Optional ByVal btFlag As Byte = 0) As String
        Try
            sDate = sDate.Replace("-", "")
            sDate = sDate.Replace("/", "")

            ' psDic1 works out to A4B3C2D1E0F and psDic2 to F1E2D3C4B5A. Digit d maps to the
            ' character at 1-based position d+1, so the eleventh character is never produced.
            Dim psDic1 As String = Mid(psDicString, 11, 1) & Mid(psDicString, 4, 1) & Mid(psDicString, 12, 1) & Mid(psDicString, 3, 1) & Mid(psDicString, 13, 1) & Mid(psDicString, 2, 1) & Mid(psDicString, 14, 1) & Mid(psDicString, 1, 1) & Mid(psDicString, 15, 1) & Mid(psDicString, 10, 1) & Mid(psDicString, 16, 1)
            Dim psDic2 As String = Mid(psDicString, 16, 1) & Mid(psDicString, 1, 1) & Mid(psDicString, 15, 1) & Mid(psDicString, 2, 1) & Mid(psDicString, 14, 1) & Mid(psDicString, 3, 1) & Mid(psDicString, 13, 1) & Mid(psDicString, 4, 1) & Mid(psDicString, 12, 1) & Mid(psDicString, 5, 1) & Mid(psDicString, 11, 1)

            Dim sDicString As String
            If btFlag = 0 Then
                sDicString = psDic1
            Else
                sDicString = psDic2
            End If

            Dim sRet As String = ""

            Dim i As UInt32
            Dim len_ As UInt32 = sDate.Length
            ' Only an eight-digit string, after removing dashes and slashes, is encoded; any other
            ' length returns an empty string.
            If len_ = 8 Then
                For i = 1 To len_
                    ' Example with flag 0: 12345678 becomes 4B3C2D1E. A non-digit makes Int throw,
                    ' and the Catch returns an empty string.
                    sRet = sRet & Mid(sDicString, Int(Mid(sDate, i, 1)) + 1, 1)
                Next
            End If

            EnStartOrEndDate = sRet
        Catch ex As Exception
            EnStartOrEndDate = ""
        End Try
    End Function

    Public Function DeStartOrEndDate(ByVal sDatePwd As String, Optional ByVal btFlag As Byte = 0) As String
        Try
            Dim psDic1 As String = Mid(psDicString, 11, 1) & Mid(psDicString, 4, 1) & Mid(psDicString, 12, 1) & Mid(psDicString, 3, 1) & Mid(psDicString, 13, 1) & Mid(psDicString, 2, 1) & Mid(psDicString, 14, 1) & Mid(psDicString, 1, 1) & Mid(psDicString, 15, 1) & Mid(psDicString, 10, 1) & Mid(psDicString, 16, 1)
            Dim psDic2 As String = Mid(psDicString, 16, 1) & Mid(psDicString, 1, 1) & Mid(psDicString, 15, 1) & Mid(psDicString, 2, 1) & Mid(psDicString, 14, 1) & Mid(psDicString, 3, 1) & Mid(psDicString, 13, 1) & Mid(psDicString, 4, 1) & Mid(psDicString, 12, 1) & Mid(psDicString, 5, 1) & Mid(psDicString, 11, 1)

            Dim sStr As String = ""
            Dim sRet As String = ""

            Dim i As UInt32

            If btFlag = 0 Then
                For i = 1 To Len(sDatePwd)
                    ' & binds looser than -, so each character appends its 0-based dictionary
                    ' index: 4B3C2D1E gives back 12345678. A character missing from the dictionary
                    ' appends -1, which shifts the digits that follow.
                    sRet = sRet & InStr(psDic1, Mid(sDatePwd, i, 1)) - 1
                Next
            Else
                Dim len As UInt32 = sDatePwd.Length
                For i = 1 To len
                    sRet = sRet & InStr(psDic2, Mid(sDatePwd, i, 1)) - 1
                Next
            End If

            ' The digits are split as year-month-day and returned only if IsDate accepts the
            ' result.
            sStr = Mid(sRet, 1, 4) & "-" & Mid(sRet, 5, 2) & "-" & Mid(sRet, 7, 2)

            If IsDate(sStr) Then
                DeStartOrEndDate = sStr
            Else
                DeStartOrEndDate = ""
            End If

        Catch ex As Exception
            DeStartOrEndDate = ""
        End Try
    End Function

    Public Function EnDateHas(ByVal sDate As String) As String
        EnDateHas = ""
        If IsDate(sDate) Then
            Try
                ' The date is formatted by poEx.FmtDate with pattern YYYYMMDD and encoded with
                ' flag 0. If that code is not eight characters, the Substring calls below throw
                ' and the result is empty.
                Dim sCode1 As String = Mod_Crypt.EnStartOrEndDate(poEx.FmtDate(sDate, False, "YYYYMMDD", False), 0)
                Dim sCode2 As String = sCode1
                ' MD5 applied twice, each time giving 32 hex characters, then uppercased and
                ' passed through Mod_Gen.StringReverseA; the interleave below reads it up to index
                ' 29.
                sCode2 = Mod_Gen.StringReverseA(Mod_Crypt.MD5(Mod_Crypt.MD5(sCode2, "MD5", 32), "MD5", 32).ToUpper, False)
                ' Six characters of sCode2, then two of sCode1, four times over. This places the
                ' date pairs at zero-based indexes 6, 14, 22 and 30 of the 32-character result.
                EnDateHas = sCode2.Substring(0, 6) & sCode1.Substring(0, 2) & sCode2.Substring(8, 6) & sCode1.Substring(2, 2) & sCode2.Substring(16, 6) & sCode1.Substring(4, 2) & sCode2.Substring(24, 6) & sCode1.Substring(6, 2)
            Catch ex As Exception
                EnDateHas = ""
            End Try
        End If
    End Function

    Public Function DeDateHas(ByVal sDateHas As String) As String
        DeDateHas = ""
        Try
            If sDateHas.Length <> 32 Then Exit Function
            ' Collects the four pairs from where EnDateHas placed them and decodes them as a date.
            Dim sCode1 As String = sDateHas.Substring(6, 2) & sDateHas.Substring(14, 2) & sDateHas.Substring(22, 2) & sDateHas.Substring(30, 2)
            sCode1 = DeStartOrEndDate(sCode1, 0)
            ' Rebuilding the whole string from the decoded date also checks the hash characters. A
            ' mismatch, or a code that did not decode to a date, leaves the result empty.
            If Mod_Crypt.EnDateHas(sCode1) = sDateHas Then DeDateHas = poEx.FmtDate(sCode1, False, "YYYY-MM-DD", False)
        Catch ex As Exception
            DeDateHas = ""
        End Try
    End Function

End Module
