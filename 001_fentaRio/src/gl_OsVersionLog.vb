' Writes a text log that describes the machine: the operating system and processor from WMI, the
' .NET Framework versions registered under the NDP registry key with their Japanese language pack
' state, and the version and update time of every file under the application's folder. Output
' gathers the registry and file data into a seven-column DataTable through setDataTable, which
' adds each row through SetListTable. It then hands that table to outputFile, which picks the log
' location, writes the header and OS block, and prints the rows grouped by key and folder. Each
' step writes errors to the console with a GL_ERR prefix before rethrowing.
Imports System.Configuration
Imports System.Management
Imports System.Text
Imports System.IO

Imports Microsoft.Win32

Public Class gl_OsVersionLog

    ''' <summary>
    ''' One entry to be listed. Key chooses how setDataTable gathers rows: the registry for "FW" and
    ''' files for "APP". FileName and FilePath fill the name and path columns of every row that
    ''' entry produces.
    ''' </summary>
    Private Structure st_FileList
        Public Key As String
        Public FileName As String
        Public FilePath As String
    End Structure

    ''' <summary>
    ''' OSバージョンファイルパス
    ''' </summary>
    Public Property LogPath As String

    ''' <summary>
    ''' Folder of the executing assembly with a trailing separator: "C:\App\bin\x.dll" gives
    ''' "C:\App\bin\". This is the fallback folder for the log.
    ''' </summary>
    Dim strFullPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
    Dim strAppPath As String = Strings.Left(strFullPath, strFullPath.LastIndexOf(IO.Path.DirectorySeparatorChar)) & IO.Path.DirectorySeparatorChar


    ''' <summary>
    ''' OSバージョンファイル出力
    ''' </summary>
    Public Sub Output()
        ' Column order matters. setDataTable fills a seven-slot array in this order, and
        ' outputFile reads by index: 0 is the group key, 3 to 5 form the printed line and 6 is the
        ' full path.
        Dim tblListTbl As DataTable = New DataTable("listTbl")
        tblListTbl.Columns.Add("key")
        tblListTbl.Columns.Add("name")
        tblListTbl.Columns.Add("path")
        tblListTbl.Columns.Add("filename")
        tblListTbl.Columns.Add("fileversion")
        tblListTbl.Columns.Add("updatedate")
        tblListTbl.Columns.Add("fullname")

        Try
            ' The two steps run in order. If gathering fails, the exception is rethrown and no log
            ' file is opened or overwritten.
            setDataTable(tblListTbl)
        Catch ex As Exception
            Console.WriteLine("GL_ERR:" & ex.StackTrace.Trim)
            Console.WriteLine("GL_ERR:" & ex.Message.Trim)
            Throw ex
        End Try

        Try
            outputFile(tblListTbl)
        Catch ex As Exception
            Console.WriteLine("GL_ERR:" & ex.StackTrace.Trim)
            Console.WriteLine("GL_ERR:" & ex.Message.Trim)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' OSバージョン情報をDataTable化
    ''' </summary>
    Private Function setDataTable(ByRef tblListTbl As DataTable) As Boolean
        ' Only slots 3 and 4 are filled. Slots 0 to 2 keep a Nothing key, fall to Case Else and
        ' add no rows. Because the loop runs in index order, framework rows always come before
        ' application rows in the table.
        Dim aryDef(4) As st_FileList
        ' Reused row buffer with one slot per table column. Slots 3 to 6 are cleared for each
        ' entry and then overwritten in place for each row.
        Dim aryTemp(6) As String
        ' Opened read-only. If the key is absent this is Nothing, and the GetSubKeyNames call
        ' below throws into the FW catch, which adds a failure row.
        Dim regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP", False)
        Dim regValue As Microsoft.Win32.RegistryKey = Nothing

        ' The failure row of the FW part carries this path when no version was tried yet.
        Dim sRegPathName As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP"

        aryDef(3).Key = "FW"
        aryDef(3).FileName = "Microsoft Common Language Runtime Class Library"
        aryDef(3).FilePath = "\Microsoft.NET\Framework"
        aryDef(4).Key = "APP"
        aryDef(4).FileName = "application"
        ' The part of the assembly path before the separator that precedes the last "bin", matched
        ' case-insensitively: "C:\App\bin\x.dll" gives "C:\App". A path with no "bin" gives a
        ' length of -2, and Left throws.
        aryDef(4).FilePath = Left(strFullPath, LCase(strFullPath).LastIndexOf("bin") - 1)

        ' Checked before the loop, so a missing folder stops all gathering before any row is
        ' added.
        If Not FileIO.FileSystem.DirectoryExists(aryDef(4).FilePath) Then
            Throw New ArgumentException
        End If

        For i As Integer = 0 To UBound(aryDef)
            aryTemp(0) = aryDef(i).Key
            aryTemp(1) = aryDef(i).FileName
            aryTemp(2) = aryDef(i).FilePath
            aryTemp(3) = Nothing
            aryTemp(4) = Nothing
            aryTemp(5) = Nothing
            aryTemp(6) = Nothing

            Select Case aryDef(i).Key
                Case "FW"
                    'ﾚｼﾞｽﾄﾘ情報取得
                    Try
                        Dim arryNDP As String() = regKey.GetSubKeyNames
                        For ii As Integer = 0 To arryNDP.Length - 1
                            Dim sDirName As String = arryNDP(ii)
                            ' The previous version's key is closed before the next is opened.
                            If regValue IsNot Nothing Then regValue.Close()
                            ' Only subkeys whose names begin with "v" are treated as versions; any
                            ' other subkey is skipped.
                            If sDirName.StartsWith("v") Then
                                Select Case sDirName
                                    ' These versions keep Install directly on the version key. Any
                                    ' other version is read from its "client" subkey instead.
                                    Case "v1.1.4322", "v2.0.50727", "v3.0", "v3.5"
                                        sRegPathName = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\" & sDirName
                                        regValue = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & sDirName, False)
                                        aryTemp(3) = sDirName
                                        ' Registry.GetValue returns the default "0" when the value
                                        ' is missing, so such a version is reported as not
                                        ' installed.
                                        If Registry.GetValue(sRegPathName, "Install", "0").ToString = "1" Then
                                            aryTemp(4) = "インストール済"
                                        Else
                                            aryTemp(4) = "インストールされていない"
                                        End If

                                        aryTemp(5) = Nothing
                                        aryTemp(6) = sRegPathName
                                        SetListTable(aryTemp, tblListTbl)

                                    Case Else
                                        Try
                                            sRegPathName = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\" & sDirName & "\client"
                                            regValue = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & sDirName & "\client", False)
                                            aryTemp(3) = sDirName
                                            If regValue.GetValue("Install", "0").ToString = "1" Then
                                                aryTemp(4) = "インストール済"
                                            Else
                                                aryTemp(4) = "インストールされていない"
                                            End If

                                            aryTemp(5) = Nothing
                                            ' The stored path drops "\client" so the row shows the
                                            ' version key itself: "...\NDP\v4\client" is shown as
                                            ' "...\NDP\v4".
                                            aryTemp(6) = sRegPathName.Replace("\client", String.Empty)
                                            SetListTable(aryTemp, tblListTbl)

                                        Catch ex As Exception
                                            ' A version without a "client" key leaves regValue
                                            ' Nothing, and reading its Install value throws.
                                            ' That version, and its 1041 check, is then skipped.
                                            Continue For

                                        End Try
                                End Select

                                ' regValue is the version key for the listed versions and the
                                ' client key otherwise, so the 1041 subkey is looked for under
                                ' that same key. Exit For limits this to at most one extra row per
                                ' version.
                                For Each sDirName1 As String In regValue.GetSubKeyNames
                                    Select Case sDirName1
                                        Case "1041"
                                            ' This extends the path just used, so
                                            ' "...\NDP\v4\client" becomes
                                            ' "...\NDP\v4\client\1041". The stored path then
                                            ' strips both suffixes so that it matches the version
                                            ' row.
                                            sRegPathName = sRegPathName & "\1041"
                                            aryTemp(3) = sDirName
                                            If Registry.GetValue(sRegPathName, "Install", "0").ToString = "1" Then
                                                aryTemp(4) = "日本語化パックインストール済"
                                            Else
                                                aryTemp(4) = "日本語化パックインストールされていない"
                                            End If

                                            aryTemp(5) = Nothing
                                            aryTemp(6) = sRegPathName.Replace("\1041", "").Replace("\client", "")
                                            SetListTable(aryTemp, tblListTbl)
                                            Exit For
                                    End Select
                                Next
                            Else
                                Continue For
                            End If
                        Next
                    Catch ex As Exception
                        ' Any failure that reaches this catch ends the enumeration. Rows already
                        ' added stay, and one failure row is appended whose path is the last
                        ' registry path assigned.
                        aryTemp(3) = "取得できませんでした"
                        aryTemp(4) = String.Empty
                        aryTemp(5) = Nothing
                        aryTemp(6) = sRegPathName
                        SetListTable(aryTemp, tblListTbl)
                    End Try
                Case "APP"
                    Dim sFilePath As String = aryDef(i).FilePath

                    ' Every file in the folder and all its subfolders gets its own row, in the
                    ' order the enumeration returns them.
                    For Each sFile As String In FileIO.FileSystem.GetFiles(sFilePath, FileIO.SearchOption.SearchAllSubDirectories)
                        Dim fiFileInfo As IO.FileInfo = FileIO.FileSystem.GetFileInfo(sFile)
                        aryTemp(3) = fiFileInfo.Name
                        aryTemp(4) = GetVersionInfo(fiFileInfo)
                        aryTemp(5) = fiFileInfo.LastWriteTime.ToString
                        aryTemp(6) = fiFileInfo.FullName
                        SetListTable(aryTemp, tblListTbl)
                    Next
                Case Else

            End Select
        Next

        ' Only the last opened version key can still be open here, since earlier ones were closed
        ' inside the loop.
        If regValue IsNot Nothing Then regValue.Close()
        If regKey IsNot Nothing Then regKey.Close()
        regKey = Nothing
        Return True

    End Function

    ''' <summary>
    ''' ファイルバージョン
    ''' </summary>
    Private Function GetVersionInfo(ByVal fiFileInfo As IO.FileInfo) As String
        Dim sFileVersion As String

        Try
            ' This reports FileVersion. Files without a version resource give Nothing,
            ' which becomes empty so the padding in SetListTable does not fail.
            sFileVersion = FileVersionInfo.GetVersionInfo(fiFileInfo.FullName).FileVersion
            If sFileVersion Is Nothing Then
                sFileVersion = String.Empty
            End If

            Return sFileVersion
        Catch ex As Exception
            Console.WriteLine("GL_ERR:" & ex.StackTrace.Trim)
            Console.WriteLine("GL_ERR:" & ex.Message.Trim)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' DataTable格納
    ''' </summary>
    Private Sub SetListTable(ByRef arrTemp As System.Array, ByRef dataTbl As DataTable)
        Try

            Dim rowData As DataRow
            rowData = dataTbl.NewRow
            rowData.Item("key") = arrTemp(0)
            rowData.Item("name") = arrTemp(1)
            rowData.Item("path") = arrTemp(2)
            ' Fixed widths line the printed text up in columns. The name is padded or cut to 35
            ' characters and the version to 29, so "x.dll" becomes "x.dll" followed by 30 spaces.
            ' A Nothing in slot 3 or 4 would throw on ToString, which is why the callers pass
            ' empty strings there.
            rowData.Item("filename") = Left(arrTemp(3).ToString.PadRight(35, Space(1)), 35)
            rowData.Item("fileversion") = Left(arrTemp(4).ToString.PadRight(29, Space(1)), 29)
            rowData.Item("updatedate") = arrTemp(5)
            rowData.Item("fullname") = arrTemp(6)

            dataTbl.Rows.Add(rowData)

        Catch ex As Exception
            Console.WriteLine("GL_ERR:" & ex.StackTrace.Trim)
            Console.WriteLine("GL_ERR:" & ex.Message.Trim)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the log with Encoding.Default, overwriting any existing file. The target is LogPath
    ''' if it is set and its folder exists. If LogPath is empty, the target is OSVersion.log in
    ''' DIR_ROOT joined with DIR_LOG, when that folder exists. In every other case it is
    ''' OSVersion.log in the assembly's folder.
    ''' </summary>
    Private Sub outputFile(ByRef tblData As DataTable)
        Dim writer As StreamWriter = Nothing
        Try
            ' The two settings are joined as plain text with no separator added, so one of them
            ' must supply the separator between them.
            Dim sDirMbs As String = ConfigurationManager.AppSettings("DIR_ROOT")
            Dim sDirLog As String = ConfigurationManager.AppSettings("DIR_LOG")
            Dim sOsVerFilePath As String

            '--- OSﾊﾞｰｼﾞｮﾝﾌｧｲルパス
            If _LogPath = String.Empty Then
                '--- MBSﾌｫﾙﾀﾞ判定
                If FileIO.FileSystem.DirectoryExists(sDirMbs & sDirLog) Then
                    sOsVerFilePath = sDirMbs & sDirLog & "\OSVersion.log"
                Else
                    sOsVerFilePath = strAppPath & "OSVersion.log"
                End If
            Else
                If FileIO.FileSystem.DirectoryExists(System.IO.Path.GetDirectoryName(_LogPath)) Then
                    sOsVerFilePath = _LogPath
                Else
                    sOsVerFilePath = strAppPath & "OSVersion.log"
                End If
            End If

            writer = New StreamWriter(sOsVerFilePath, False, Encoding.Default)

            'ﾀｲﾄﾙ行
            Dim sTitle As String
            ' hh is the 12-hour clock with no AM/PM marker. The weekday name comes from the
            ' current culture.
            sTitle = Format(DateTime.Today, "yyyy/MM/dd") & "(" & WeekdayName(Weekday(Today)) & ") " & Format(DateTime.Now, "hh:mm:ss")

            writer.WriteLine(sTitle)
            writer.WriteLine(String.Empty)
            writer.WriteLine("◆ ＯＳ情報")
            writer.WriteLine(GetOSInfo())
            writer.WriteLine(String.Empty)
            writer.WriteLine("◆ ファイル情報")
            writer.WriteLine(String.Empty)
            ' This header is laid out for the 35- and 29-character columns built by SetListTable.
            writer.WriteLine(" ファイル名称                      ファイルバージョン           更新日時")
            writer.WriteLine("--------------------------------------------------------------------------------------")

            Dim sPreKey As String = Nothing
            Dim sPrePath As String = Nothing
            Dim sOutStr As String = Nothing

            For Each tblRow As DataRow In tblData.Rows
                ' A key heading such as "* -- [FW] -- *" is written whenever the key differs from
                ' the previous row, with a blank line before each heading except the first.
                ' Because FW rows come before APP rows, each key gets one heading.
                If sPreKey <> tblRow(0) Then
                    If sPreKey <> Nothing Then
                        writer.WriteLine()
                    End If
                    writer.WriteLine("* -- [" & tblRow(0) & "] -- *")
                End If
                ' This is the text up to the last backslash or path separator. For
                ' "HKEY_LOCAL_MACHINE\...\NDP\v4.0" that is "...\NDP", and for a file it is
                ' its folder. A sub-heading is written when this changes.
                Dim sPath As String = Left(tblRow(6).ToString, tblRow(6).ToString.LastIndexOfAny({"\"c, IO.Path.DirectorySeparatorChar}))
                If sPrePath <> sPath Then
                    writer.WriteLine("*** -- " & sPath & " -- ***")
                End If
                ' Slots 3 to 5 join into one line: name, version and update time.
                For i As Integer = 3 To 5
                    sOutStr &= tblRow(i)
                Next i
                writer.WriteLine(sOutStr)

                sPreKey = tblRow(0)
                sPrePath = sPath
                ' sPrePath is kept across a key change, so a folder heading is written only when
                ' the folder differs from that of the previous row.
                sOutStr = Nothing
            Next
        Catch ex As Exception
            Console.WriteLine("GL_ERR:" & ex.StackTrace.Trim)
            Console.WriteLine("GL_ERR:" & ex.Message.Trim)
            Throw ex
        Finally
            ' Closed on every path, so a failure while writing leaves no open file.
            If Not writer Is Nothing Then
                writer.Close()
            End If
        End Try
    End Sub

#Region "●OS情報"

    ''' <summary>
    ''' ●OS情報
    ''' </summary>
    ''' <remarks>
    '''  OS情報
    ''' </remarks>
    Private Function GetOSInfo() As String
        Dim sbState As StringBuilder = New StringBuilder()

        ' One block of lines is added for each Win32_OperatingSystem instance. The last line of a
        ' block, the processor name, has no line break, because the caller's WriteLine supplies
        ' it.
        Dim osCls As ManagementClass = New ManagementClass("Win32_OperatingSystem")
        Dim osClsMols As ManagementObjectCollection = osCls.GetInstances()
        For Each osClsMol As ManagementObject In osClsMols
            sbState.Append(Space(4))
            sbState.Append(osClsMol("Caption"))
            sbState.Append(Space(2))
            sbState.Append("(")
            sbState.Append(Space(1))
            sbState.Append(osClsMol("OSArchitecture"))
            sbState.Append(Space(1))
            sbState.Append(")")
            sbState.Append(ControlChars.CrLf)

            sbState.Append(Space(4))
            sbState.Append("Version.build".PadRight(20))
            sbState.Append(":")
            sbState.Append(Space(2))
            sbState.Append(osClsMol("Version"))
            ' CSDVersion, the service pack text, is appended only when WMI returns a value for it.
            If osClsMol("CSDVersion") Is Nothing Then
            Else
                sbState.Append(Space(2))
                sbState.Append(osClsMol("CSDVersion"))
            End If
            sbState.Append(ControlChars.CrLf)

            sbState.Append(Space(4))
            sbState.Append("System Directory".PadRight(20))
            sbState.Append(":")
            sbState.Append(Space(2))
            sbState.Append(osClsMol("SystemDirectory"))
            sbState.Append(ControlChars.CrLf)

            sbState.Append(Space(4))
            sbState.Append("Type Processor".PadRight(20))
            sbState.Append(":")
            sbState.Append(Space(2))
            ' GetCPUInfo runs a new WMI query for each OS instance.
            sbState.Append(GetCPUInfo)

            ' Each WMI object is disposed as soon as its properties have been read.
            osClsMol.Dispose()
        Next
        osClsMols.Dispose()
        osCls.Dispose()

        Return sbState.ToString()
    End Function

    ''' <summary>
    ''' CPU情報
    ''' </summary>
    Private Function GetCPUInfo() As String
        Dim sName As String = String.Empty
        Dim cmCls As ManagementClass = New ManagementClass("Win32_Processor")
        Dim cmClsMols As ManagementObjectCollection = cmCls.GetInstances()
        ' Each instance overwrites sName. With several processors only the last Name enumerated is
        ' returned, and with none the result is an empty string.
        For Each cmClsMol As ManagementObject In cmClsMols
            sName = cmClsMol("Name")
            cmClsMol.Dispose()
        Next
        cmClsMols.Dispose()
        cmCls.Dispose()

        Return sName
    End Function

#End Region

End Class
