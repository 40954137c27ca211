Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' What start.sh sets up, for the tests: Xvfb, the stand-in update server of stubs/ (Data1 and
''' Phienbanmoi at 2.0) in a work folder, and a product folder laid out anew by each test.
''' </summary>
Public Class Stands
    Implements IDisposable

    Public ReadOnly Top As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "capnhat-tests")
    Public ReadOnly Folder As String = Path.Combine(Work, "NEN_HD")
    Private ReadOnly Display As String
    Private ReadOnly xvfb, server As Process
    Private mark As Integer

    Public Sub New()
        Directory.CreateDirectory(Work)
        xvfb = Start("Xvfb", "-displayfd", "1", "-noreset", "-screen", "0", "1024x768x24")
        Display = ":" & xvfb.StandardOutput.ReadLine()
        server = Bash("exec stubs/update-server.sh ""$1"" 2>""$1/server.log"" >/dev/null", Work)
        For i = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", 80)
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public Function Start(file As String, ParamArray args As String()) As Process
        Dim info As New ProcessStartInfo(file) With {.WorkingDirectory = Top, .RedirectStandardOutput = True}
        For Each a In args
            info.ArgumentList.Add(a)
        Next
        If Display IsNot Nothing Then info.Environment("DISPLAY") = Display
        Return Process.Start(info)
    End Function

    Public Function Bash(command As String, ParamArray args As String()) As Process
        Return Start("bash", {"-c", command, "bash"}.Concat(args).ToArray())
    End Function

    ''' <summary>A fresh product folder (Log1.xml and Log.xml at 1.0) whose copies point at maychu.</summary>
    Public Sub LayOut(Optional maychu As String = "localhost")
        Bash("pkill -f ""^[^ ]*mono[^ ]* $1/""; MAYCHU=$2 bash stubs/lay-out.sh product_folder ""$1""", Work, maychu).WaitForExit()
        mark += Requests().Length
    End Sub

    Public Sub Version(file As String, phienbanmoi As String, data1 As String)
        Bash("bash stubs/lay-out.sh version ""$1"" $2 $3 1.0", Path.Combine(Folder, file), phienbanmoi, data1).WaitForExit()
    End Sub

    ''' <summary>A copy of sleep running under the given name.</summary>
    Public Function Sleeper(name As String) As Process
        Dim file = Path.Combine(Work, name)
        IO.File.Delete(file)
        IO.File.Copy("/bin/sleep", file)
        Return Start(file, "600")
    End Function

    Public Function Run(exe As String) As Process
        Return Bash("cd ""$1"" && exec mono ""$1/$2"" >>""$1/run.log"" 2>&1", Work, exe)
    End Function

    ''' <summary>Runs exe and waits for it and every program that it hands over to; False if they do not end.</summary>
    Public Function RunAll(exe As String) As Boolean
        If Not Run(exe).WaitForExit(60000) Then Return False
        For i = 1 To 120
            Dim pgrep = Bash("pgrep -f ""^[^ ]*mono[^ ]* $1/""", Work)
            pgrep.WaitForExit()
            If pgrep.ExitCode <> 0 Then Return True
            Thread.Sleep(500)
        Next
        Return False
    End Function

    ''' <summary>The files requested from the server since the folder was laid out.</summary>
    Public Function Requests() As String()
        Return File.ReadAllLines(Path.Combine(Work, "server.log")).
            Where(Function(l) l.Contains("GET /SaoluuHD/Update/")).
            Select(Function(l) l.Split("GET /SaoluuHD/Update/")(1).Split(" ")(0)).Skip(mark).ToArray()
    End Function

    ''' <summary>Waits for a window whose title matches the pattern and presses Enter in it; False if none shows.</summary>
    Public Function CloseBox(title As String) As Boolean
        For i = 1 To 60
            Dim search = Start("xdotool", "search", "--name", title)
            Dim found = search.StandardOutput.ReadToEnd().Split(vbLf, StringSplitOptions.RemoveEmptyEntries)
            If found.Length > 0 Then
                Start("xdotool", "key", "--window", found(0), "Return").WaitForExit()
                Return True
            End If
            Thread.Sleep(500)
        Next
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Bash("pkill -f ""^[^ ]*mono[^ ]* $1/""; pkill -f ""^$1/""", Work).WaitForExit()
        server.Kill()
        xvfb.Kill()
    End Sub
End Class
