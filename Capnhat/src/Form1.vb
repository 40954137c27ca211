Imports System.Linq
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms.Application
Imports System.Xml
Imports System.Xml.Linq
Imports System.Net
Imports System.ComponentModel
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Net.NetworkInformation.Ping
Imports System.Net.Sockets.TcpClient

Public Class Form1

    ''' <summary>
    ''' Ends every running irsetup and Capnhatphienbanmoi process and waits for each to exit. Only
    ''' then does it ping the server. If the server answers, it starts a chain of asynchronous
    ''' steps: Log1.xml download, Data1 comparison, Data1.zip download and extraction, then
    ''' hand-over. If there is no answer, it shows an error box, exits after it is closed, and
    ''' requests nothing.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim listProcesses_irsetup() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("irsetup")
        For Each p As Process In listProcesses_irsetup
            p.Kill()
            p.WaitForExit()
        Next
        ' Capnhatphienbanmoi is ended before any download so that it is not running when
        ' DownloadFileUnzip deletes and replaces its file. This happens even when the ping then
        ' fails.
        Dim listProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("Capnhatphienbanmoi")
        For Each p As Process In listProcesses
            p.Kill()
            p.WaitForExit()
        Next
        If CheckInternetConnection() = True Then
            Dim myWebClientLog1 As New WebClient
            Dim myUriLog1 As New Uri("http://" & My.Settings.Maychu & "/SaoluuHD/Update/Log1.xml")
            Dim myFilePathLog1 As String = Path.Combine(My.Settings.Thumuc, "Temp", "Log1.xml")
            ' WebClient raises these events on the thread that started the download, here the
            ' form's thread, so both handlers can set controls directly.
            AddHandler myWebClientLog1.DownloadProgressChanged, AddressOf DownloadProgressCallback
            AddHandler myWebClientLog1.DownloadFileCompleted, AddressOf DownloadFileCallBack
            myWebClientLog1.DownloadFileAsync(myUriLog1, myFilePathLog1)
        Else
            MessageBox.Show("Không kết nối được máy chủ. Không cập nhật được, hãy liên hệ 0900.123.456 để được trợ giúp!", "Lỗi cập nhật", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Sends one echo with a 32-byte buffer (New Byte(31) gives indexes 0 to 31) and a 5000 ms
    ''' timeout to My.Settings.Maychu. It returns True only for an IPStatus.Success reply. Any
    ''' exception, such as a host name that does not resolve, returns False, which Form1_Load treats
    ''' as no server.
    ''' </summary>
    Public Shared Function CheckInternetConnection() As Boolean
        Dim hostAddress As String = My.Settings.Maychu
        Dim timeout As Integer = 5000
        Dim buffer As Byte() = New Byte(31) {}

        Try
            Dim pingOptions As New System.Net.NetworkInformation.PingOptions()
            Using myPing As New System.Net.NetworkInformation.Ping()
                Dim reply As System.Net.NetworkInformation.PingReply = myPing.Send(hostAddress, timeout, buffer, pingOptions)

                Return reply.Status = System.Net.NetworkInformation.IPStatus.Success
            End Using
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both downloads report through this handler. A reported 37 sets the bar to 37 and the label
    ''' to "37%", and the bar starts over for the Data1.zip download.
    ''' </summary>
    Private Sub DownloadProgressCallback(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        pbrDownload.Value = e.ProgressPercentage
        lbxStatus.Text = e.ProgressPercentage.ToString + "%"
    End Sub

    ''' <summary>
    ''' Compares the Data1 value of the downloaded Log1.xml with that of the installed Log1.xml.
    ''' Equal values hand over, and different ones start CoreDownload. Any failure lands in Catch,
    ''' such as a missing installed Log1.xml or a missing element, and that also starts
    ''' Capnhatphienbanmoi.exe, so an unreadable version still hands over.
    ''' </summary>
    Private Sub DownloadFileCallBack(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        pbrDownload.Maximum = 100
        Try
            Dim newLog As XDocument = XDocument.Load(Path.Combine(My.Settings.Thumuc, "Temp", "Log1.xml"))
            Dim oldLog As XDocument = XDocument.Load(Path.Combine(My.Settings.Thumuc, "Log1.xml"))
            ' Descendants lists the root element first, so item 0 below is the root and each value
            ' comes from its version child. A missing element throws a NullReferenceException,
            ' which the Catch handles.
            Dim newVersions = From updater In newLog.Descendants
                                       Select New With {.Phienbanmoi = updater.Element("version").Element("Phienbanmoi").Value,
                                                        .Data1 = updater.Element("version").Element("Data1").Value,
                                                        .Data2 = updater.Element("version").Element("Data2").Value}

            Dim oldVersions = From updater In oldLog.Descendants
                                       Select New With {.Phienbanmoi = updater.Element("version").Element("Phienbanmoi").Value,
                                                       .Data1 = updater.Element("version").Element("Data1").Value,
                                                       .Data2 = updater.Element("version").Element("Data2").Value}
            Dim newVersion = newVersions(0)
            Dim oldVersion = oldVersions(0)
            corever.Text = "Phiên bản mới: " & newVersion.Data1
            yourcorever.Text = "Phiên bản hiện tại: " & oldVersion.Data1
            ' Only Data1 is compared, as plain strings: "2.0" against "1.0" differs and triggers
            ' the download, and "2.0" against "2.00" would also count as different. Phienbanmoi is
            ' read but not compared here.
            If newVersion.Data1 = oldVersion.Data1 Then
                corecompare.Text = "Không có phiên bản mới. Bạn không cần phải cập nhật!"
                BtCapnhat.Visible = False
                BtThoat.Enabled = True
                ' No update is needed, so control passes straight to Capnhatphienbanmoi.exe, which
                ' checks its own Log.xml.
                Process.Start(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe"))
                Application.Exit()
                Return
            End If
            CoreDownload()
        Catch
            Process.Start(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe"))
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' Starts the Data1.zip download into Temp and returns at once; DownloadFileUnzip handles the
    ''' result. If the request cannot even be started, the Catch hands over like the other error
    ''' paths.
    ''' </summary>
    Sub CoreDownload()
        Try
            Dim myWebClientData1 As New WebClient
            Dim myUriData1 As New Uri("http://" & My.Settings.Maychu & "/SaoluuHD/Update/Data1.zip")
            Dim myFilePathData1 As String = Path.Combine(My.Settings.Thumuc, "Temp", "Data1.zip")
            AddHandler myWebClientData1.DownloadProgressChanged, AddressOf DownloadProgressCallback
            AddHandler myWebClientData1.DownloadFileCompleted, AddressOf DownloadFileUnzip
            myWebClientData1.DownloadFileAsync(myUriData1, myFilePathData1)
        Catch
            Process.Start(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe"))
            Application.Exit()
        End Try

    End Sub

    Private Sub DownloadFileUnzip(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        pbrDownload.Maximum = 100
        Dim fz As New FastZip
        Try
            ' A download error, such as a file missing on the server, is rethrown into Catch,
            ' which hands over without touching the installed files.
            If e.Error IsNot Nothing Then Throw e.Error
            If File.Exists(Path.Combine(My.Settings.Thumuc, "Temp", "Data1.zip")) = True Then
                Using zf As New ZipFile(Path.Combine(My.Settings.Thumuc, "Temp", "Data1.zip"))
                    ' The whole archive is tested before anything is deleted, so a cut or corrupt
                    ' zip leaves the old Capnhatphienbanmoi.exe and Log1.xml in place. The Using
                    ' closes the ZipFile before FastZip opens the same file.
                    If Not zf.TestArchive(True) Then Throw New ZipException("Data1.zip")
                End Using
                If File.Exists(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe")) = True Then
                    File.Delete(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe"))
                End If
                ' The empty file filter extracts every entry into My.Settings.Thumuc.
                fz.ExtractZip(Path.Combine(My.Settings.Thumuc, "Temp", "Data1.zip"), My.Settings.Thumuc, "")
                Dim srcFile As String = Path.Combine(My.Settings.Thumuc, "Temp", "Log1.xml")
                Dim destFile As String = Path.Combine(My.Settings.Thumuc, "Log1.xml")
                ' The downloaded Log1.xml becomes the installed one only after extraction
                ' succeeded, so the next run finds equal Data1 values and skips the download.
                If File.Exists(srcFile) = True Then
                    File.Delete("Log1.xml")
                    File.Copy(srcFile, destFile, True)
                End If
                corecompare.Text = "Cập nhật thành công!"
                BtThoat.Enabled = True
                BtCapnhat.Visible = False
                ' Both temp files are removed before the new Capnhatphienbanmoi.exe is started and
                ' this program exits.
                File.Delete(Path.Combine(My.Settings.Thumuc, "Temp", "Data1.zip"))
                File.Delete(Path.Combine(My.Settings.Thumuc, "Temp", "Log1.xml"))
                Process.Start(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe"))
                Application.Exit()
            End If
        Catch
            Process.Start(Path.Combine(My.Settings.Thumuc, "Capnhatphienbanmoi.exe"))
            Application.Exit()
        End Try
    End Sub

    Private Sub BtCapnhat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtCapnhat.Click

    End Sub

    Private Sub BtThoat_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtThoat.Click
    End Sub
End Class
