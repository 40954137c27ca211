Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports ICSharpCode.SharpZipLib.Zip

Public Class Form1
    ''' <summary>
    ''' Set True when a newer Phienbanmoi is found and its download starts or finishes. Set False
    ''' when the versions match or the download cannot be started.
    ''' </summary>
    Public Shared Kt_update As Boolean = False
    ''' <summary>
    ''' Ends irsetup and deletes any Update.exe left in My.Settings.Thumuc. It then pings the server
    ''' and downloads Log.xml into Temp. If there is no answer, it shows an error box and exits
    ''' after it is closed.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim procs As Process() = Process.GetProcessesByName("irsetup")
        For Each proc As Process In procs
            proc.Kill()
            proc.WaitForExit()
        Next
        If File.Exists(Path.Combine(My.Settings.Thumuc, "Update.exe")) Then
            File.Delete(Path.Combine(My.Settings.Thumuc, "Update.exe"))
        End If
        If CheckInternetConnection() = True Then
            Dim wc As New WebClient
            Dim uri As New Uri("http://" & My.Settings.Maychu & "/SaoluuHD/Update/Log.xml")
            Dim output As String = Path.Combine(My.Settings.Thumuc, "Temp", "Log.xml")
            AddHandler wc.DownloadProgressChanged, AddressOf DownloadProgressCallback
            AddHandler wc.DownloadFileCompleted, AddressOf DownloadFileCallBack
            wc.DownloadFileAsync(uri, output)
        Else
            MessageBox.Show("Không kết nối được máy chủ. Không cập nhật được, hãy liên hệ 0900.000.000 để được trợ giúp!", "Lỗi cập nhật", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Same check as Capnhat's: one 32-byte echo with a 5000 ms timeout, True only on
    ''' IPStatus.Success and False on any exception.
    ''' </summary>
    Public Shared Function CheckInternetConnection() As Boolean
        Try
            Dim myPing As New Ping()
            Dim host As String = My.Settings.Maychu
            Dim buffer As Byte() = New Byte(31) {}
            Dim timeout As Integer = 5000
            Dim pingOptions As New PingOptions()
            Using myPing
                Dim reply As PingReply = myPing.Send(host, timeout, buffer, pingOptions)
                Return (reply.Status = IPStatus.Success)
            End Using
        Catch e As System.Exception
            Return False
        End Try
    End Function

    Private Sub DownloadProgressCallback(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        pbrDownload.Value = e.ProgressPercentage
        lbxStatus.Text = e.ProgressPercentage.ToString() + "%"
    End Sub
    ''' <summary>
    ''' Unlike Capnhat, this compares the Phienbanmoi values of the downloaded and installed
    ''' Log.xml. Equal strings end the program without starting anything, and different ones start
    ''' CoreDownload. Errors, including a missing installed Log.xml, show their message in a notice
    ''' box, and the program exits once the box is closed.
    ''' </summary>
    Private Sub DownloadFileCallBack(ByVal sender As Object, ByVal e As ComponentModel.AsyncCompletedEventArgs)
        pbrDownload.Maximum = 100
        Try
            Dim newLog As XDocument = XDocument.Load(Path.Combine(My.Settings.Thumuc, "Temp", "Log.xml"))
            Dim oldLog As XDocument = XDocument.Load(Path.Combine(My.Settings.Thumuc, "Log.xml"))
            ' Item 0 of Descendants is the root element, so each value is read from the root's
            ' version child.
            Dim newVersions = From updater In newLog.Descendants() Select Phienbanmoi = updater.Element("version").Element("Phienbanmoi").Value, Data1 = updater.Element("version").Element("Data1").Value, Data2 = updater.Element("version").Element("Data2").Value
            Dim oldVersions = From updater In oldLog.Descendants() Select Phienbanmoi = updater.Element("version").Element("Phienbanmoi").Value, Data1 = updater.Element("version").Element("Data1").Value, Data2 = updater.Element("version").Element("Data2").Value
            Dim newVersion = newVersions(0)
            Dim oldVersion = oldVersions(0)
            corever.Text = "Phiên bản mới: " + newVersion.Phienbanmoi
            yourcorever.Text = "Phiên bản hiện tại: " + oldVersion.Phienbanmoi
            If newVersion.Phienbanmoi = oldVersion.Phienbanmoi Then
                Kt_update = False
                corecompare.Text = "Cập nhật phần mềm Sao lưu HD không có phiên bản mới!"
                ' Nothing is started when the versions match, so the hand-over chain ends here.
                Application.Exit()
            Else
                CoreDownload()
                Kt_update = True
            End If
        Catch except As Exception
            MessageBox.Show(except.Message + ". Liên hệ 0900.000.000 để được trợ giúp!", "Thông báo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try

    End Sub
    ''' <summary>
    ''' Starts the Phienbanmoi.zip download into Temp and returns before it finishes;
    ''' DownloadFileUnzip handles the result.
    ''' </summary>
    Public Sub CoreDownload()
        Try
            Dim client2 As New WebClient
            AddHandler client2.DownloadProgressChanged, AddressOf DownloadProgressCallback
            AddHandler client2.DownloadFileCompleted, AddressOf DownloadFileUnzip
            Dim uri2 As New Uri("http://" & My.Settings.Maychu & "/SaoluuHD/Update/Phienbanmoi.zip")
            Dim output2 As String = Path.Combine(My.Settings.Thumuc, "Temp", "Phienbanmoi.zip")
            client2.DownloadFileAsync(uri2, output2)
            Kt_update = True
            client2.Dispose()
        Catch e As Exception
            MessageBox.Show(e.Message + ". Liên hệ 0900.000.000 để được trợ giúp!", "Thông báo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Kt_update = False
            Application.Exit()
        End Try
    End Sub
    Private Sub DownloadFileUnzip(ByVal sender As Object, ByVal e As ComponentModel.AsyncCompletedEventArgs)
        pbrDownload.Maximum = 100
        Dim unzip As New FastZip
        Try
            ' A failed download, such as a file missing on the server, is rethrown into Catch, so
            ' the installed Log.xml stays unchanged.
            If e.Error IsNot Nothing Then Throw e.Error
            If File.Exists(Path.Combine(My.Settings.Thumuc, "Temp", "Phienbanmoi.zip")) Then
                ' Update.exe is removed before extraction, so the file started afterwards can only
                ' come from this archive.
                If File.Exists(Path.Combine(My.Settings.Thumuc, "Update.exe")) Then File.Delete(Path.Combine(My.Settings.Thumuc, "Update.exe"))
                unzip.ExtractZip(Path.Combine(My.Settings.Thumuc, "Temp", "Phienbanmoi.zip"), My.Settings.Thumuc, "")
                Dim sourceFile As String = Path.Combine(My.Settings.Thumuc, "Temp", "Log.xml")
                Dim destinationFile As String = Path.Combine(My.Settings.Thumuc, "Log.xml")
                ' Copying the downloaded Log.xml after extraction records the new Phienbanmoi, so
                ' the next run finds equal values and stops.
                If File.Exists(sourceFile) Then
                    File.Delete("Log.xml")
                    File.Copy(sourceFile, destinationFile, True)
                End If
                Kt_update = True
                File.Delete(Path.Combine(My.Settings.Thumuc, "Temp", "Phienbanmoi.zip"))
                File.Delete(Path.Combine(My.Settings.Thumuc, "Temp", "Log.xml"))
                ' Hands control to the extracted Update.exe, then exits.
                Process.Start(Path.Combine(My.Settings.Thumuc, "Update.exe"))
                Application.Exit()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message + ". Liên hệ 0900.000.000 để được trợ giúp!", "Thông báo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try

    End Sub
End Class
