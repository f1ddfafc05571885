Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Diagnostics
Imports System.Collections.Specialized

Public Class Loading2

#Region "Common Decalre"
    '----------------------------- Update link ---------------------------
    Dim _iSetup As String
    ''' <summary>
    ''' Name of the local file under the startup folder whose first line holds the installed version
    ''' as an integer; GetCurrentVersion reads it and MarkVersion rewrites it.
    ''' </summary>
    Private _versionFile As String = "version.txt"
    Private _baseURL As String = ""
    Private _updatePort As String = ""
    ''' <summary>
    ''' These defaults stay in use unless app.ini supplies non-empty encrypted U1/P1 values, which
    ''' GetAppInfo decrypts into these fields.
    ''' </summary>
    Private _username As String = "username"
    Private _password As String = "password"
    '----------------------------- Update link ---------------------------
    'store current application
    Private _baseLocalPath As String
    ''' <summary>
    ''' Executable launched after updating; GetAppInfo replaces it with the protocol/appName value
    ''' from app.ini.
    ''' </summary>
    Private _defaultAppMain As String = "GarlaRen.exe"
    Private _filename As String = ""
    ''' <summary>
    ''' Decrypt uses these bytes as both the DES key and the IV, so their count must fit DES or
    ''' CreateDecryptor throws.
    ''' </summary>
    Private Shared _key() As Byte = Encoding.ASCII.GetBytes("CHANGEME")

#End Region

#Region "Common Function"

    ''' <summary>
    ''' Starts the background updater only when GetAppInfo returns True; on False, GetAppInfo has
    ''' already reported the problem, possibly launched the app, and called Application.Exit.
    ''' </summary>
    Private Sub AutoUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Hide()
        MyBase.Show()
        Try
            ' A failure reading the product version only leaves the label as designed; loading
            ' continues.
            lblVersion.Text = "SignApp auto update, ver: " & Application.ProductVersion.Trim()
        Catch ex As Exception
        End Try

        Dim ret As Boolean = GetAppInfo()
        If ret Then
            bwUpdater.RunWorkerAsync()
        End If


    End Sub


    '----------------------------------------------------------------------------------------------------
    Public Function Decrypt(ByVal encryptedString As String) As String
        ' Empty input throws instead of decrypting to an empty string; GetAppInfo only passes
        ' non-empty values.
        If String.IsNullOrEmpty(encryptedString) Then Throw New ArgumentNullException("Null Input String")
        Dim des As DESCryptoServiceProvider = New DESCryptoServiceProvider()
        ' Input is Base64 text of DES ciphertext; the decrypted stream is read back as a string by
        ' StreamReader.
        Dim memStream As MemoryStream = New MemoryStream(Convert.FromBase64String(encryptedString))
        Dim deCryptoStream As CryptoStream = New CryptoStream(memStream, des.CreateDecryptor(_key, _key), CryptoStreamMode.Read)
        Dim reader As StreamReader = New StreamReader(deCryptoStream)
        Return reader.ReadToEnd()
    End Function

    ''' <summary>
    ''' Fetches one server file to a local path and returns False instead of throwing, so callers
    ''' can keep going after a failed file.
    ''' </summary>
    Private Function DownloadFile(serverFilePath As String, saveAs As String, Optional counter As Integer = 0) As Boolean
        Try
            ' Creating the folder first lets nested entries such as "bin/a.dll" be saved; a bare
            ' file name gives an empty directory name and skips this.
            Dim dirname As String = Path.GetDirectoryName(saveAs)
            If Not dirname = "" Then
                Directory.CreateDirectory(dirname)
            End If
            ' Trimming leading slashes makes "/bin/a.dll" and "bin/a.dll" both become _baseURL &
            ' "/bin/a.dll".
            Dim urlFile As String = _baseURL & "/" & serverFilePath.TrimStart("/"c)
            With New WebClient()
                .Credentials = New NetworkCredential(_username, _password)

                .DownloadFile(New Uri(urlFile), saveAs)
            End With
            Return True
        Catch ex As Exception
            Logging.WriteLogs(False, "DownloadFile", serverFilePath & "->" & saveAs & ":" & ex.Message, Logging.CreateLogFile(Logging.LogType.ERROR), True)
            Return False
        End Try
    End Function




    Private Sub OnDownloadComplete(sender As Object, e As AsyncCompletedEventArgs)

        ' Shows success only when the transfer was neither cancelled nor ended with an error.
        If (Not e.Cancelled AndAlso e.Error Is Nothing) Then
            lblDownloadFileStatus.Text = "Download complete."

        Else
            lblDownloadFileStatus.Text = "Download Fail"
        End If
    End Sub


    Private Sub ShowDownloadProgress(sender As Object, e As DownloadProgressChangedEventArgs)


    End Sub

    ''' <summary>
    ''' Loads bin\app.ini into the URL, credential and executable fields and returns True only when
    ''' an update URL is configured.
    ''' </summary>
    Public Function GetAppInfo() As Boolean
        _baseLocalPath = Path.Combine(Application.StartupPath, "bin")
        Dim appcfg = Path.Combine(_baseLocalPath, "app.ini")
        If (Not File.Exists(appcfg)) Then
            Util.ShowMessage(Util.MessageType.Error, "Không tìm thấy file cài đặt update cho chương trình >>   app.ini", "", Nothing)
            Application.Exit()
            Return False
        End If
        Dim Myini As New MyINI.IniFile
        Myini.Load(appcfg)
        Dim tempData As String
        Dim section As String = "update"
        _baseURL = Myini.GetKeyValue(section, "updateURL")
        tempData = Myini.GetKeyValue(section, "U1")
        If Not String.IsNullOrEmpty(tempData) Then _username = Decrypt(tempData)
        tempData = Myini.GetKeyValue(section, "P1")
        If Not String.IsNullOrEmpty(tempData) Then _password = Decrypt(tempData)
        _defaultAppMain = Myini.GetKeyValue("protocol", "appName")


        ' With no URL the updater is bypassed: the main program is started directly and the loader
        ' exits.
        If String.IsNullOrEmpty(_baseURL) Then
            Logging.WriteLogs(False, "GetAppInfo", "No config update link found, no update.", Logging.CreateLogFile(Logging.LogType.ERROR), False)
            Try
                Process.Start(Path.Combine(Application.StartupPath, "bin", _defaultAppMain))
            Catch ex As Exception
                Util.ShowMessage(Util.MessageType.Error, ex.Message, "", Nothing)
            End Try
            Application.Exit()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes the local main executable, downloads "bin/&lt;appName&gt;" again and starts it; True
    ''' means only that Process.Start did not throw.
    ''' </summary>
    Public Function DownloadNRunMainExecFile(counter As Integer) As Boolean
        Dim _localAppMain = IO.Path.Combine(Application.StartupPath, "bin", _defaultAppMain)
        Try
            If IO.File.Exists(_localAppMain) Then
                IO.File.Delete(_localAppMain)
            End If
            DownloadFile("bin/" & _defaultAppMain, _localAppMain)
            Process.Start(_localAppMain)
            Return True
        Catch ex As Exception
            Logging.WriteLogs(False, "DownloadNRunMainExecFile", ex.Message, Logging.CreateLogFile(Logging.LogType.ERROR), False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing file, an empty file or a non-numeric first line all give 0, which the worker
    ''' treats as a fresh install.
    ''' </summary>
    Public Function GetCurrentVersion() As Int32
        Dim vFile = IO.Path.Combine(Application.StartupPath, _versionFile)
        Dim ret As Int32 = 0
        If (IO.File.Exists(vFile)) Then
            Dim ctx = IO.File.ReadAllLines(vFile)
            If Not ctx Is Nothing AndAlso ctx.Length > 0 Then
                ' TryParse leaves ret at 0 on failure, so both return paths yield 0 in that case.
                If Int32.TryParse(ctx(0), ret) Then
                    Return ret
                End If
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Turns a list entry into an absolute path under the startup folder, or Nothing when it
    ''' resolves elsewhere or cannot be parsed.
    ''' </summary>
    Private Function ResolveUpdatePath(relativePath As String) As String
        Try
            Dim basePath As String = Path.GetFullPath(Application.StartupPath)
            ' The trailing separator makes the prefix test match whole folder names: with base
            ' "C:\App\", the path "C:\AppOther\x" fails, whereas a base of "C:\App" would let it
            ' pass.
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath &= Path.DirectorySeparatorChar
            End If
            ' Example: "/bin/../../x.dll" is trimmed to "bin/../../x.dll", resolves to the parent
            ' of the startup folder, fails the StartsWith check and returns Nothing.
            Dim fullPath As String = Path.GetFullPath(Path.Combine(basePath, relativePath.TrimStart("/"c, "\"c)))
            If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If
            Return fullPath
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Called only after every listed file downloaded, so a partial update is retried on the next
    ''' run.
    ''' </summary>
    Public Sub MarkVersion(newVersion As String)
        Dim vFile = IO.Path.Combine(Application.StartupPath, _versionFile)
        System.IO.File.WriteAllText(vFile, newVersion)
    End Sub

    Private Function GetFileListUpdate(Optional isNewSetup As Boolean = False) As String()
        ' A local version of 0 requests the full list; any other version requests the incremental
        ' list.
        Dim hFile As String = IIf(isNewSetup, "listAll.cfg", "listUpdate.cfg")
        Dim fullPath = IO.Path.Combine(Application.StartupPath, hFile)
        DownloadFile(hFile, fullPath)
        ' If the download failed but an older copy of the list is on disk, that copy is still
        ' used.
        If System.IO.File.Exists(fullPath) Then
            Dim ctx = System.IO.File.ReadAllLines(fullPath)
            Dim ret As List(Of String) = New List(Of String)
            For Each s In ctx
                ' Blank lines and lines starting with "#" are skipped; every other line is one
                ' file path relative to the server root.
                If String.IsNullOrWhiteSpace(s) = False AndAlso s.StartsWith("#") = False Then
                    ret.Add(s)
                End If
            Next
            Return ret.ToArray()
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' POSTs action=&lt;action&gt; as form data with a Basic auth header built from the current
    ''' credentials; only "version" is handled, returning the parsed integer as text (0 for a
    ''' non-numeric body), and any other action returns Nothing.
    ''' </summary>
    Private Function CallWebAction(ByVal action As String) As String
        Dim wclient As New WebClient()
        Dim authToken = Convert.ToBase64String(Encoding.ASCII.GetBytes(_username & ":" & _password))
        wclient.Headers(Net.HttpRequestHeader.Authorization) = String.Format("Basic {0}", authToken)
        Dim data As New NameValueCollection() From {
            {"action", action}
        }
        If (Not _baseURL.StartsWith("http://") And Not _baseURL.StartsWith("https://")) Then
            _baseURL = ("http://" & _baseURL)
        End If
        Dim ret = wclient.UploadValues(_baseURL, "POST", data)
        Dim responseData = Encoding.UTF8.GetString(ret)
        Select Case action.ToLower()
            Case "version"
                Dim num = 0

                Int32.TryParse(responseData, num)
                Return CStr(num)
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Compares local and server versions, fetches the file list, downloads each resolved entry,
    ''' and records the new version only when all downloads succeed; each ReportProgress message
    ''' reaches the label through ProgressChanged.
    ''' </summary>
    Private Sub bwUpdater_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwUpdater.DoWork

        bwUpdater.ReportProgress(1, "Kiểm tra version...")
        Dim locV As Int32 = GetCurrentVersion()
        ' Call Web Action
        Dim srvV As Int32 = CInt(CallWebAction("version"))
        ' Any difference triggers an update, whether the server number is higher or lower.
        If locV = srvV Then
            bwUpdater.ReportProgress(100, "Không có bảng update mới.")
            Return
        End If
        bwUpdater.ReportProgress(1, "Lấy danh sách update...")
        Dim fUpdate = GetFileListUpdate(locV = 0)
        If fUpdate Is Nothing Then
            bwUpdater.ReportProgress(0, "ERR: Không lấy được danh sách update")
            Return
        End If
        bwUpdater.ReportProgress(1, "Tải update:")
        Dim tp As String = ""
        Dim allDownloaded As Boolean = True
        For Each s In fUpdate
            bwUpdater.ReportProgress(1, "Đang tải: " & s)
            ' Entries that resolve outside the startup folder are logged and skipped, and do not
            ' set allDownloaded to False.
            tp = ResolveUpdatePath(s)
            If tp Is Nothing Then
                Logging.WriteLogs(False, "bwUpdater_DoWork", "Invalid update path: " & s, Logging.CreateLogFile(Logging.LogType.ERROR), False)
                Continue For
            End If
            If Not DownloadFile(s, tp) Then allDownloaded = False
        Next
        If allDownloaded Then
            bwUpdater.ReportProgress(100, "Cập nhật thành công")
            MarkVersion(srvV.ToString())
        End If
    End Sub

    Private Sub bwUpdater_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bwUpdater.ProgressChanged
        Try
            ' UserState carries the message passed to ReportProgress; the percentage is not shown.
            lblDownloadFileStatus.Text = e.UserState.ToString()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the worker, whether it finished, returned early or threw; it
    ''' starts the main program and, if that fails, makes up to 5 download-and-start attempts before
    ''' showing an error and exiting.
    ''' </summary>
    Private Sub bwUpdater_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwUpdater.RunWorkerCompleted
        Dim _executePath As String = Path.Combine(Application.StartupPath, "bin", _defaultAppMain)
        Dim _done = False
        Try
            Process.Start(_executePath)
            _done = True
            Application.Exit()
        Catch ex As Exception
            lblDownloadFileStatus.Text = "Đang tải: " & _defaultAppMain
            For i As Integer = 1 To 5
                If DownloadNRunMainExecFile(i) = True Then
                    _done = True
                    Exit For
                End If
            Next
        End Try
        If _done Then
            Application.Exit()
        Else
            Util.ShowMessage(Util.MessageType.Error, "Không thể tải/ thực thi " & _defaultAppMain & vbCrLf & "Vui lòng liên hệ IT Support.", "", Nothing)
            Application.Exit()
        End If
    End Sub

#End Region

End Class
