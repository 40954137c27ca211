Imports System.IO
Imports Xunit

''' <summary>
''' Each job of the two programs, run from their start with mono, against the server's 2.0.
''' xdotool's search does not match accented letters, so the box titles ("Lỗi cập nhật",
''' "Thông báo") are matched with dots in their place.
''' </summary>
Public Class UpdateJobs
    Implements IClassFixture(Of Stands)

    ''' <summary>
    ''' Anchored at both ends so that only a whole window title matches.
    ''' </summary>
    Private Const ErrorBox = "^L.*i c.*p nh.*t$"
    Private Const Notice = "^Th.*ng b.*o$"
    Private ReadOnly s As Stands

    Public Sub New(stands As Stands)
        s = stands
    End Sub

    ''' <summary>
    ''' Joins the parts under the product folder; for example, ("Temp", "Data1.zip") gives
    ''' Folder/Temp/Data1.zip.
    ''' </summary>
    Private Function InFolder(ParamArray parts As String()) As String
        Return Path.Combine({s.Folder}.Concat(parts).ToArray())
    End Function

    ''' <summary>Runs test while the server has file missing, or cut to its first half, and puts it back after.</summary>
    Private Sub Spoiled(file As String, cut As Boolean, test As Action)
        ' The bytes are read before the change so that the Finally can restore the file even when
        ' an assertion fails. A cut keeps whole.Length \ 2 bytes by integer division, so 1001
        ' bytes become 500.
        Dim served = Path.Combine(s.Work, "server", "SaoluuHD", "Update", file)
        Dim whole = IO.File.ReadAllBytes(served)
        Try
            If cut Then IO.File.WriteAllBytes(served, whole.Take(whole.Length \ 2).ToArray()) Else IO.File.Delete(served)
            test()
        Finally
            IO.File.WriteAllBytes(served, whole)
        End Try
    End Sub

    <Fact>
    Public Sub Capnhat_ends_irsetup_and_Capnhatphienbanmoi()
        ' No server: Capnhat stops at its error box and starts no Capnhatphienbanmoi, which ends irsetup too.
        s.LayOut("nohost.invalid")
        ' These names are what Capnhat's GetProcessesByName looks for. Their ending within 5
        ' seconds shows that the kill happens before the failed ping.
        Dim running = {s.Sleeper("irsetup"), s.Sleeper("Capnhatphienbanmoi")}
        Dim p = s.Run("Capnhat/Capnhat.exe")
        Assert.True(s.CloseBox(ErrorBox))
        Assert.All(running, Sub(sleeper) Assert.True(sleeper.WaitForExit(5000)))
    End Sub

    <Theory>
    <InlineData("Capnhat/Capnhat.exe")>
    <InlineData("NEN_HD/Capnhatphienbanmoi.exe")>
    Public Sub Without_server_each_shows_error_and_ends_when_closed(exe As String)
        ' An unresolvable host makes the ping fail, so no file is ever requested.
        s.LayOut("nohost.invalid")
        Dim p = s.Run(exe)
        Assert.True(s.CloseBox(ErrorBox))
        Assert.True(p.WaitForExit(10000))
        Assert.Empty(s.Requests())
    End Sub

    <Fact>
    Public Sub Capnhat_same_Data1_starts_Capnhatphienbanmoi_without_download()
        s.LayOut()
        ' Data1 is set to 2.0, equal to the server's, and Log.xml's Phienbanmoi to 2.0 as well.
        ' Neither zip is asked for, so only the two logs are requested.
        s.Version("Log1.xml", "1.0", "2.0")
        s.Version("Log.xml", "2.0", "1.0")
        Assert.True(s.RunAll("Capnhat/Capnhat.exe"))
        Assert.Equal({"Log1.xml", "Log.xml"}, s.Requests())
    End Sub

    <Fact>
    Public Sub Capnhat_newer_Data1_extracts_into_folder_and_starts_new_Capnhatphienbanmoi()
        s.LayOut()
        s.Version("Log.xml", "2.0", "1.0")
        ' Deleted first, so that its presence afterwards can only come from the extracted
        ' Data1.zip.
        File.Delete(InFolder("Capnhatphienbanmoi.exe"))
        Assert.True(s.RunAll("Capnhat/Capnhat.exe"))
        Assert.Equal({"Log1.xml", "Data1.zip", "Log.xml"}, s.Requests())
        Assert.True(File.Exists(InFolder("Capnhatphienbanmoi.exe")))
        ' The installed Log1.xml now carries the downloaded Data1 value, and both temp files are
        ' gone.
        Assert.Contains("<Data1>2.0</Data1>", File.ReadAllText(InFolder("Log1.xml")))
        Assert.False(File.Exists(InFolder("Temp", "Data1.zip")))
        Assert.False(File.Exists(InFolder("Temp", "Log1.xml")))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Capnhat_failed_Data1_keeps_Log1_and_Capnhatphienbanmoi_and_hands_over(cut As Boolean)
        ' A missing zip fails the download, and a halved one fails TestArchive. Either way Capnhat
        ' hands over with Log1.xml still at 1.0 and Capnhatphienbanmoi.exe in place, so Log.xml is
        ' still requested.
        Spoiled("Data1.zip", cut,
            Sub()
                s.LayOut()
                s.Version("Log.xml", "2.0", "1.0")
                Assert.True(s.RunAll("Capnhat/Capnhat.exe"))
                Assert.Equal({"Log1.xml", "Data1.zip", "Log.xml"}, s.Requests())
                Assert.True(File.Exists(InFolder("Capnhatphienbanmoi.exe")))
                Assert.Contains("<Data1>1.0</Data1>", File.ReadAllText(InFolder("Log1.xml")))
            End Sub)
    End Sub

    <Fact>
    Public Sub Capnhat_without_Log1_in_folder_still_starts_Capnhatphienbanmoi()
        s.LayOut()
        ' Without the installed Log1.xml the load throws and the Catch hands over, so Data1.zip is
        ' never requested.
        File.Delete(InFolder("Log1.xml"))
        s.Version("Log.xml", "2.0", "1.0")
        Assert.True(s.RunAll("Capnhat/Capnhat.exe"))
        Assert.Equal({"Log1.xml", "Log.xml"}, s.Requests())
    End Sub

    <Fact>
    Public Sub Capnhatphienbanmoi_ends_irsetup_and_deletes_old_Update_exe()
        s.LayOut()
        s.Version("Log.xml", "2.0", "1.0")
        ' Capnhatphienbanmoi must delete this file at start. Log.xml at 2.0 keeps any new
        ' Update.exe from being extracted.
        File.WriteAllText(InFolder("Update.exe"), "old")
        Dim irsetup = s.Sleeper("irsetup")
        Assert.True(s.RunAll("NEN_HD/Capnhatphienbanmoi.exe"))
        Assert.True(irsetup.WaitForExit(5000))
        Assert.False(File.Exists(InFolder("Update.exe")))
    End Sub

    <Fact>
    Public Sub Capnhatphienbanmoi_same_version_asks_only_Log_and_ends()
        s.LayOut()
        ' With equal Phienbanmoi values the run stops after Log.xml.
        s.Version("Log.xml", "2.0", "1.0")
        Assert.True(s.RunAll("NEN_HD/Capnhatphienbanmoi.exe"))
        Assert.Equal({"Log.xml"}, s.Requests())
    End Sub

    <Fact>
    Public Sub Capnhatphienbanmoi_newer_version_extracts_and_starts_Update_exe()
        s.LayOut()
        ' Data1 at 2.0 means the program started as Update.exe finds no newer Data1. It asks only
        ' for Log1.xml and Log.xml, as the expected list shows.
        s.Version("Log1.xml", "1.0", "2.0")
        Assert.True(s.RunAll("NEN_HD/Capnhatphienbanmoi.exe"))
        ' Log1.xml and Log.xml again: the Update.exe stand-in (Capnhat) ran and handed back.
        Assert.Equal({"Log.xml", "Phienbanmoi.zip", "Log1.xml", "Log.xml"}, s.Requests())
        Assert.True(File.Exists(InFolder("Update.exe.config")))
        Assert.Contains("<Phienbanmoi>2.0</Phienbanmoi>", File.ReadAllText(InFolder("Log.xml")))
        Assert.False(File.Exists(InFolder("Temp", "Phienbanmoi.zip")))
    End Sub

    <Fact>
    Public Sub Capnhatphienbanmoi_failed_download_keeps_Log_and_shows_notice()
        ' The missing zip gives a download error, which is shown in the notice box. Once the box
        ' is closed, the program ends with Log.xml still at 1.0.
        Spoiled("Phienbanmoi.zip", False,
            Sub()
                s.LayOut()
                s.Version("Log1.xml", "1.0", "2.0")
                Dim p = s.Run("NEN_HD/Capnhatphienbanmoi.exe")
                Assert.True(s.CloseBox(Notice))
                Assert.True(p.WaitForExit(10000))
                Assert.Contains("<Phienbanmoi>1.0</Phienbanmoi>", File.ReadAllText(InFolder("Log.xml")))
            End Sub)
    End Sub

    <Fact>
    Public Sub Capnhatphienbanmoi_without_Log_in_folder_shows_notice_and_ends_when_closed()
        s.LayOut()
        ' Deleting the installed Log.xml makes its load throw, and the notice box reports that
        ' error.
        File.Delete(InFolder("Log.xml"))
        Dim p = s.Run("NEN_HD/Capnhatphienbanmoi.exe")
        Assert.True(s.CloseBox(Notice))
        Assert.True(p.WaitForExit(10000))
    End Sub
End Class
