Imports Microsoft.Win32
Namespace Global.PublisherProcessSP
    ''' <summary>
    ''' Settings kept under one fixed key below HKEY_CURRENT_USER. A key of "" is that base key;
    ''' any other key is a subkey path whose parts were made by EncodeFolderPath.
    ''' </summary>
    Public Module PublisherAdmin

        Private Const BASE_KEY As String = "Software\PublisherOutlookToSharePoint"

        Private Function FullKeyPath(ByVal strKey As String) As String
            If strKey = "" Then Return BASE_KEY
            Return BASE_KEY & "\" & strKey
        End Function

        ''' <summary>
        ''' Returns strDefault when the key or the value does not exist.
        ''' </summary>
        Public Function ReadSettingFromRegistry(ByVal strKey As String, ByVal strName As String, ByVal strDefault As String) As String
            Using rkKey As RegistryKey = Registry.CurrentUser.OpenSubKey(FullKeyPath(strKey))
                If rkKey Is Nothing Then Return strDefault
                Return CStr(rkKey.GetValue(strName, strDefault))
            End Using
        End Function

        Public Sub WriteSettingToRegistry(ByVal strKey As String, ByVal strName As String, ByVal strValue As String)
            Using rkKey As RegistryKey = Registry.CurrentUser.CreateSubKey(FullKeyPath(strKey))
                rkKey.SetValue(strName, If(strValue, ""))
            End Using
        End Sub

        ''' <summary>
        ''' Turns a folder path or a site/list path into one key name: every character other than a
        ''' letter, digit, space, '.', '-' or '_' becomes %XX, so "\" and "/" never split the key.
        ''' </summary>
        Public Function EncodeFolderPath(ByVal strPath As String) As String
            Dim sb As New System.Text.StringBuilder
            For Each ch As Char In strPath
                If Char.IsLetterOrDigit(ch) Or ch = " "c Or ch = "."c Or ch = "-"c Or ch = "_"c Then
                    sb.Append(ch)
                Else
                    For Each b As Byte In System.Text.Encoding.UTF8.GetBytes(ch)
                        sb.Append("%" & b.ToString("X2"))
                    Next
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Deletes the settings of one common site/list key. False when the key cannot be removed.
        ''' </summary>
        Public Function DeleteCommonRegistryKey(ByVal strKey As String) As Boolean
            Try
                Using rkBase As RegistryKey = Registry.CurrentUser.CreateSubKey(BASE_KEY)
                    rkBase.DeleteSubKeyTree(EncodeFolderPath(strKey), False)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Module
End Namespace
