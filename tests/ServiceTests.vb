Imports System.IO
Imports System.Reflection
Imports NUnit.Framework

' The service as Sub Main makes it, started through OnStart; Tick runs what the timer runs.
Class TestService
    Inherits Service1

    Sub Start()
        OnStart(Nothing)
        ' The timer is stopped at once so that ticks come only from Tick and each test controls
        ' exactly how many runs happen.
        Timer.Stop()
    End Sub

    ReadOnly Property Timer As Timers.Timer
        Get
            ' The field is looked up on Service1, not on Me.GetType, because reflection on a
            ' derived type does not return the base class's private instance fields.
            Return GetType(Service1).GetField("myTimer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Me)
        End Get
    End Property

    Sub Tick()
        ' The handler ignores its arguments here, so null sender and event args are passed in.
        GetType(Service1).GetMethod("myTimer_Elapsed", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Me, {Nothing, Nothing})
    End Sub
End Class

' Each test runs in a run folder laid as start.sh lays it, under MONO_IOMAP=all, with the CRM stand-in
' (stubs/crm, data in crm_data.txt: C001 signs in with secret1 and has orders 101 and 102; C002 with
' secret2 has gb_pty still being processed and no orders) as the proxy.
<TestFixture>
Public Class ServiceTests
    Dim root As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../.."))
    Dim crm As Process

    ''' <summary>
    ''' Blocks until the process exits, so the folder is fully deleted and laid before setup goes
    ''' on.
    ''' </summary>
    Private Sub Run(ByVal file As String, ByVal args As String, Optional ByVal folder As String = "")
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .WorkingDirectory = folder}
        Process.Start(info).WaitForExit()
    End Sub

    <SetUp>
    Sub LayRunFolder()
        Dim folder As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "runs", TestContext.CurrentContext.Test.Name)
        ' Clears whatever an earlier run of the same test left, so file-existence assertions start
        ' from a clean folder.
        Run("rm", "-rf """ & folder & """")
        Run("bash", """" & root & "/start.sh"" lay """ & folder & """")
        Directory.CreateDirectory(folder & "/crm")
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim info As New ProcessStartInfo("mono", """" & root & "/stubs/crm/bin/Debug/net48/crm.exe"" " & port) With {.UseShellExecute = False, .WorkingDirectory = folder & "/crm"}
        crm = Process.Start(info)
        For tries As Integer = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", port)
        ' Makes the relative paths used by the helpers and assertions resolve inside the run
        ' folder.
        Directory.SetCurrentDirectory(folder)
    End Sub

    <TearDown>
    Sub StopCrm()
        crm.Kill()
    End Sub

    ' A schedule line: p0 its next run, p2 gb_SERV.EXE's folder, p4 the GainBook root, p6 the period
    ' (0 days, 1 minutes), p7 and p44 the CRM customer and password, p8 the frequency.
    Private Function Line(ByVal entid As String, ByVal p0 As String, Optional ByVal cust As String = "C001", Optional ByVal pwd As String = "secret1", Optional ByVal period As String = "1", Optional ByVal freq As String = "1") As String
        ' Indexes 0 to 45 give 46 fields. Unset ones join as empty, so Line("igb_pty", "Next")
        ' gives "igb_pty=Next||c:\gb_serv||c:\gainbook||1|C001|1|...|secret1|N".
        Dim p(45) As String
        p(0) = p0 : p(2) = "c:\gb_serv" : p(4) = "c:\gainbook" : p(6) = period : p(7) = cust : p(8) = freq : p(44) = pwd : p(45) = "N"
        Return entid & "=" & Join(p, "|")
    End Function

    Private Function Started(ByVal ParamArray lines() As String) As TestService
        File.WriteAllLines("c:/cntr_dir/gb_service.txt", lines)
        Dim service As New TestService
        service.Start()
        Return service
    End Function

    Private Function Schedule() As String()
        Return File.ReadAllLines("c:/cntr_dir/gb_service.txt")
    End Function

    Private Function Log() As String
        Return New SimpleEncClass("q").DecryptData(File.ReadAllText("C:/cntr_dir/gb_Logfile.txt"))
    End Function

    Private Function Processed(ByVal kind As String) As Integer
        Return Directory.GetFiles("c:/gainbook/GainBook/Processed", kind & "_*.txt").Count
    End Function

    <Test>
    Sub OnStartSetsTheIntervalToTheLinesCommonFactor()
        Dim service = Started(Line("igb_pty", "Next", freq:="4"), Line("igb_pro", "Next", freq:="2"), Line("igb_ord", "Next", freq:="6"))
        ' The frequencies 4, 2 and 6 minutes have a common factor of 2 minutes, so the interval is
        ' 2 × 60000 = 120000 ms.
        Assert.That(service.Timer.Interval, [Is].EqualTo(120000))
    End Sub

    <Test>
    Sub AWrongPasswordFetchesNoAuthkey()
        Dim lines = {Line("igb_pty", "Next", pwd:="wrong")}
        Started(lines).Tick()
        Assert.That(Log(), Does.Contain("Authkey not fetched C001"))
        Assert.That(Schedule(), [Is].EqualTo(lines))
    End Sub

    <Test>
    Sub PartiesAreUploaded()
        Started(Line("igb_pty", "Next")).Tick()
        ' The two party records from gb_data.txt arrive joined by "!!!" exactly as the exporter
        ' wrote them.
        Assert.That(File.ReadAllText("crm/C001_gb_pty.txt"), [Is].EqualTo("P001|Shree Traders|Pune|27AAACS1234A1Z5!!!P002|Om Medicals|Nashik|27AAACO5678B1Z2"))
        Assert.That(File.ReadAllText("c:/cntr_dir/gb_succ.txt"), [Is].EqualTo("True"))
        Assert.That(File.Exists("c:\gainbook\GainBook\Export\gb_pty.txt"), [Is].False)
        Assert.That(Processed("gb_pty"), [Is].EqualTo(1))
    End Sub

    <Test>
    Sub ProductsAndBatchesAreUploaded()
        Started(Line("igb_pro", "Next")).Tick()
        Assert.That(File.ReadAllText("crm/C001_gb_pro.txt"), Does.Contain("I002|Cough Syrup 100ml"))
        Assert.That(File.ReadAllText("crm/C001_gb_bch.txt"), Does.Contain("I002|B2302"))
        Assert.That({Processed("gb_pro"), Processed("gb_bch")}, [Is].EqualTo({1, 1}))
    End Sub

    <Test>
    Sub OrdersAreImportedAndTheLastConfirmed()
        Started(Line("igb_ord", "Next")).Tick()
        Assert.That(File.ReadAllLines("c:/gainbook/GainBook/Import/gb_ord/gb_ord.txt"), [Is].EqualTo({"party|ordno|itemcode|qty", "P001|101|I001|10", "P002|102|I002|4"}))
        ' The exporter skips the header line, so only the two order rows are imported, and the
        ' last order number, 102, is confirmed.
        Assert.That(File.ReadAllLines("c:/gb_serv/gb_imported.txt"), [Is].EqualTo({"P001|101|I001|10", "P002|102|I002|4"}))
        Assert.That(File.ReadAllText("crm/confirmed_C001.txt"), [Is].EqualTo("102"))
    End Sub

    <Test>
    Sub ALineThatRanIsMovedOnAndOneNotDueIsKept()
        Dim before As String = Now.ToString("yyyyMMddHHmmss")
        Started(Line("igb_pty", "20260101"), Line("igb_pro", "20991231")).Tick()
        ' The first line's fields are p0 onward, taken after the "=".
        Dim ran As String() = Schedule()(0).Split("=")(1).Split("|")
        ' The old next-run value "20260101" becomes p1, padded to 14 digits.
        Assert.That(ran(1), [Is].EqualTo("20260101000000"))
        ' Both strings are 14-digit timestamps, so string order matches time order.
        Assert.That(ran(0), [Is].GreaterThan(before).And.Length.EqualTo(14))
        Assert.That(Schedule()(1), [Is].EqualTo(Line("igb_pro", "20991231")))
    End Sub

    <Test>
    Sub TheLogIsEncryptedAndTellsOfTheLastTick()
        Dim service = Started(Line("igb_pty", "Next"))
        service.Tick()
        Assert.That(Log(), Does.StartWith("onstart ").And.Contain("msuccess  True").And.Contain("timer ends"))
        service.Tick()
        ' The log holds only the latest tick, so after the second tick it starts with that tick's
        ' entry rather than "onstart".
        Assert.That(Log(), Does.StartWith("myProcess starts  serviceno 2"))
    End Sub

    <Test>
    Sub ARunThatFailsLeavesTheTimerToRunTheNext()
        ' Hiding the exporter makes the first tick fail.
        File.Move("c:/gb_serv/gb_SERV.EXE", "gb_SERV.EXE")
        Dim service = Started(Line("igb_pty", "Next"))
        service.Tick()
        File.Move("gb_SERV.EXE", "c:/gb_serv/gb_SERV.EXE")
        service.Timer.Interval = 100
        service.Timer.Start()
        ' Waits up to about ten seconds for the real timer to run the line and move it on.
        For tries As Integer = 1 To 100
            If Schedule()(0) <> Line("igb_pty", "Next") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        service.Timer.Stop()
        ' Stopping a Timers.Timer does not wait for a handler already running on a pool thread, so
        ' this gives it time to finish.
        Threading.Thread.Sleep(500)
        Assert.That(File.Exists("crm/C001_gb_pty.txt"), [Is].True)
    End Sub

    <Test>
    Sub Helpers()
        Dim service As New Service1
        Assert.That(service.DecompressString(service.CompressString("{""gb_pty"":""P001|Shree!!!P002""}")), [Is].EqualTo("{""gb_pty"":""P001|Shree!!!P002""}"))
        Assert.That(service.getjsonStr("custcode", "C001", "string"), [Is].EqualTo("""custcode"":""C001"""))
        ' With the last argument True, the quotes come out backslash-escaped so the pair can sit
        ' inside another JSON string.
        Assert.That(service.getjsonStr("compdata", "H4sI", "string", True), [Is].EqualTo("\""compdata\"":\""H4sI\"""))
        Assert.That(service.getjsonStr("websessions_key", "5001", "num"), [Is].EqualTo("""websessions_key"":5001"))
        service.StringWriteLine("lines.txt", "one")
        service.StringWriteLine("lines.txt", "two")
        Assert.That(File.ReadAllLines("lines.txt"), [Is].EqualTo({"one", "two"}))
    End Sub

    <Test>
    Sub ATableStillBeingProcessedLeavesTheUploadUndone()
        Dim lines = {Line("igb_pty", "Next", "C002", "secret2")}
        Started(lines).Tick()
        Assert.That(File.Exists("crm/C002_gb_pty.txt"), [Is].False)
        Assert.That(Schedule(), [Is].EqualTo(lines))
    End Sub

    <Test>
    Sub AnExportWithoutSeparatorsIsNotUploaded()
        ' A single record has no "!!!" separator.
        File.WriteAllText("c:/gb_serv/gb_data.txt", "gb_pty|P001|Shree Traders|Pune|27AAACS1234A1Z5")
        Dim lines = {Line("igb_pty", "Next")}
        Started(lines).Tick()
        Assert.That(File.Exists("crm/C001_gb_pty.txt"), [Is].False)
        Assert.That(Schedule(), [Is].EqualTo(lines))
    End Sub

    <Test>
    Sub ProcessedKeepsAtMostFiveOfAKind()
        For n As Integer = 1 To 5
            ' Five old gb_pty files already exist. After one more run, the count must still be
            ' five.
            File.WriteAllText("c:/gainbook/GainBook/Processed/gb_pty_2026010100000" & n & ".txt", "")
        Next
        Started(Line("igb_pty", "Next")).Tick()
        Assert.That(Processed("gb_pty"), [Is].EqualTo(5))
    End Sub

    <Test>
    Sub PeriodZeroComparesDaysAndOneMinutes()
        Dim lastSecond As String = Today.ToString("yyyyMMdd") & "235959"
        ' With lastSecond at today's 23:59:59, period 0 compares only days, so the line is due now
        ' and moves to tomorrow at 000000. Period 1 compares minutes, so the same value lies in
        ' the future and that line is kept as it is.
        Started(Line("igb_pty", lastSecond, period:="0"), Line("igb_pro", lastSecond)).Tick()
        Assert.That(Schedule()(0).Split("|")(0), [Is].EqualTo("igb_pty=" & Today.AddDays(1).ToString("yyyyMMdd") & "000000"))
        Assert.That(Schedule()(1), [Is].EqualTo(Line("igb_pro", lastSecond)))
    End Sub

    <Test>
    Sub AnOrderAnswerWithTheHeaderAloneConfirmsNothing()
        ' C002 has no orders, so the answer carries only the header row.
        Started(Line("igb_ord", "Next", "C002", "secret2")).Tick()
        Assert.That(File.ReadAllLines("c:/gainbook/GainBook/Import/gb_ord/gb_ord.txt"), [Is].EqualTo({"party|ordno|itemcode|qty"}))
        Assert.That(File.Exists("crm/confirmed_C002.txt"), [Is].False)
    End Sub
End Class
