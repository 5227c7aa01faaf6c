Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Xml
Imports CfdDataLoaderSys.AppController

Namespace BusinessLogic
''' <summary>
''' Checks an HTTP manifest for a newer application version and downloads the listed files over FTP
''' into the installation folder. It can also copy the installation into the update folder, start
''' the separate update handler from there, and empty that folder afterwards.
''' </summary>
Public Class SoftwareUpdateController
    Private _MyAppLog As ApplicationTraceListener
    Private _MyAppPath As ApplicationPfade
    Private _IsUpdateRequired As Boolean
    Private _AvailableVersion As String
    Private _deployedAt As String
    Private _FilesToDownload As List(Of String)


#Region "Properties"
    Public ReadOnly Property IsUpdateRequired As Boolean
        Get
            Return _IsUpdateRequired
        End Get
    End Property

    Public ReadOnly Property AvailableVersion As String
        Get
            Return _AvailableVersion
        End Get
    End Property

    Public ReadOnly Property deployedAt As String
        Get
            Return _deployedAt
        End Get
    End Property

    ''' <summary>
    ''' Creates the list on its first read. Nothing in this class clears it, so each call of
    ''' CheckUpdateReqired adds its file names to the names already there.
    ''' </summary>
    Public ReadOnly Property FilesToDownload As List(Of String)
        Get
            If IsNothing(_FilesToDownload) Then _FilesToDownload = New List(Of String)
            Return _FilesToDownload
        End Get
    End Property
#End Region


#Region "Constructors"
    Public Sub New(ByVal AppPfade As ApplicationPfade, ByVal AppTraceListener As ApplicationTraceListener)
        _MyAppPath = AppPfade
        _MyAppLog = AppTraceListener
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Downloads the manifest, parses it, and reads the text of the first "version" and
    ''' "deployedAt" elements. There is no Try here, so network and XML errors reach the caller. A
    ''' manifest without either element makes Item(0) return Nothing, which ends in a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub CheckUpdateReqired()
        Dim request = DirectCast(WebRequest.Create(ApplicationConstants.UpdateManifestURL), HttpWebRequest)
        Dim response = DirectCast(request.GetResponse(), HttpWebResponse)
        Dim xmlContent = New StreamReader(response.GetResponseStream()).ReadToEnd()
        response.Close()

        Dim XmlDoc As New XmlDocument
        XmlDoc.LoadXml(xmlContent)
        _AvailableVersion = XmlDoc.GetElementsByTagName("version").Item(0).InnerText
        _deployedAt = XmlDoc.GetElementsByTagName("deployedAt").Item(0).InnerText
        If "2.0.9.3" = AvailableVersion Then
            _IsUpdateRequired = False
            _MyAppLog.WriteLine("Check-For-Update completed. No Updates available", System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
        Else
            _IsUpdateRequired = True
            Dim FilesToDownload As XmlNodeList = XmlDoc.GetElementsByTagName("file")
            For Each DownloadFile As XmlNode In FilesToDownload
                ' Takes each "file" element's "filename" attribute. An element without that
                ' attribute makes Attributes("filename") return Nothing, so reading .Value throws.
                Me.FilesToDownload.Add(DownloadFile.Attributes("filename").Value)
            Next
            _MyAppLog.WriteLine(String.Format("Check-For-Update completed. Update {0} available.", AvailableVersion), System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Downloads the files in list order. DownloadFile logs its own failures, so one failed file
    ''' does not stop the rest.
    ''' </summary>
    Public Sub DownloadFiles()
        For Each FileToDownload As String In FilesToDownload
            DownloadFile(FileToDownload)
        Next
    End Sub

    Private Sub DownloadFile(ByVal FileName As String)
        _MyAppLog.WriteLine(String.Format("Downloading {0}", FileName), System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
        ' The address is the FTP entry point followed by a slash and the file name. The name is
        ' not escaped, so it must already be valid inside an address.
        Dim request = DirectCast(WebRequest.Create(_MyAppPath.FtpUserEntryPointURL & "/" & FileName), FtpWebRequest)
        request.Method = WebRequestMethods.Ftp.DownloadFile
        request.Credentials = New NetworkCredential(_MyAppPath.FtpUserName, _MyAppPath.FtpUserPwd)
        ' The file is downloaded beside the installed one, which is replaced only once the download is complete.
        Dim InstalledFile As String = System.IO.Path.Combine(_MyAppPath.InstallationPath, FileName)
        Dim DownloadedFile As String = InstalledFile & ".download"
        Try
            Using response = DirectCast(request.GetResponse(), FtpWebResponse)
                Using responseStream = response.GetResponseStream()
                    Using fs = New System.IO.FileStream(DownloadedFile, System.IO.FileMode.Create)
                        ' In VB the bound in New Byte(1024) is the upper index, so the buffer
                        ' holds 1025 bytes.
                        Dim buffer = New Byte(1024) {}
                        Dim bytesRead As Integer
                        Do
                            bytesRead = responseStream.Read(buffer, 0, buffer.Length)
                            ' Each block is written before the loop condition is tested. The last
                            ' Read returns 0 and writes nothing, which ends the loop.
                            fs.Write(buffer, 0, bytesRead)
                        Loop While bytesRead > 0
                    End Using
                End Using
            End Using
            ' Runs only after the Using blocks have closed the file, so the installed file is
            ' overwritten with the complete download.
            File.Copy(DownloadedFile, InstalledFile, True)
        Catch ex As Exception
            _MyAppLog.WriteLine(String.Format("Download failed. {0}", ex.Message), System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
        End Try
        ' Runs on success and on failure. File.Delete does not throw when the file is missing,
        ' which covers a request that failed before the file was created.
        File.Delete(DownloadedFile)
    End Sub

    ''' <summary>
    ''' Deletes only the files directly in UpdatePath. Subfolders and their contents are left in
    ''' place.
    ''' </summary>
    Public Sub DeleteTempFiles()
        'Lösche alle Dateien in UpdateFolder
        _MyAppLog.WriteLine("Cleanup temp UpdateFiles", System.Reflection.MethodBase.GetCurrentMethod.Name.ToString)
        For Each TempFile As String In Directory.GetFiles(_MyAppPath.UpdatePath)
            File.Delete(TempFile)
        Next
    End Sub

    ''' <summary>
    ''' Copies every top-level file of the installation folder into UpdatePath, overwriting older
    ''' copies, then starts UpdateHandler.exe from UpdatePath. It passes that program the arguments
    ''' built by the startup parameters.
    ''' </summary>
    Public Sub StartUpdateHandler(ByVal StartupParams As ApplicationStartupParams)
        ' The copying finishes before the process starts, so the handler finds the installation
        ' files in UpdatePath when it begins.
        For Each file As String In Directory.GetFiles(_MyAppPath.InstallationPath)
            CopyFileToUpdateLogic(file)
        Next

        Dim UpdateAssistant As New Process With {
            .StartInfo = New ProcessStartInfo() With {
                .FileName = Path.Combine(_MyAppPath.UpdatePath, "UpdateHandler.exe"),
                .Arguments = StartupParams.ProcessArgumentsForUpdater,
                .WindowStyle = ProcessWindowStyle.Minimized
            }
        }

        ' Returns as soon as the process has been launched. It does not wait for the update
        ' handler to exit.
        UpdateAssistant.Start()
    End Sub
    Private Sub CopyFileToUpdateLogic(ByVal FileFullPath As String)
        File.Copy(FileFullPath, Path.Combine(_MyAppPath.UpdatePath, Path.GetFileName(FileFullPath)), True)
    End Sub

#End Region

End Class
End Namespace
