' Runs as a Windows service that, on a timer, walks a parameter file of scheduled jobs. For each
' due entry it runs an external executable, exchanges that program's output with a remote web API
' and writes the entry's next run time back into the file. OnStart reads every line's interval
' field, SchedulerProcess sets the timer period to the highest common factor of those intervals,
' and each tick calls myProcess through myTimer_Elapsed. myProcess detaches the tick handler while
' it works, and the tick handler's Finally always leaves exactly one handler attached afterwards.
' Every step appends to the shared loglist, which is joined, passed through simpleEnc.EncryptData
' and written over the log file. The helper functions build JSON fragments, produce gzip and
' Base64 payloads, and issue HTTP GET and POST calls.
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Web
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Log file path, set in OnStart; every flush overwrites this file with the whole current
    ''' loglist after passing it through simpleEnc.EncryptData.
    ''' </summary>
    Dim Logfile As String = ""
    Dim ServiceType As String = ""
    ''' <summary>
    ''' Single timer shared by all ticks; its period is set once in SchedulerProcess, and its
    ''' Elapsed handler is detached and reattached around each myProcess run.
    ''' </summary>
    Dim myTimer As New Timers.Timer()
    ''' <summary>
    ''' Interval field (index 8) of each parameter line, collected in OnStart; GetHCF sorts this
    ''' list in place.
    ''' </summary>
    Dim IntervalList As New List(Of Integer)
    ''' <summary>
    ''' Parameter file with one job per line in the form key=field0|field1|...; OnStart reads it,
    ''' and myProcess rereads it and rewrites it.
    ''' </summary>
    Dim paramfile As String = "c:\cntr_dir\gb_service.txt"
    ''' <summary>
    ''' Count of myProcess runs since the service object was created; it is only written to the log.
    ''' </summary>
    Dim serviceno As Integer = 0
    ''' <summary>
    ''' Log lines for the current tick; cleared at OnStart and after each tick, so each flush holds
    ''' only the entries added since the last clear.
    ''' </summary>
    Dim loglist As New List(Of String)
    ''' <summary>
    ''' Shared instance used for every EncryptData and DecryptData call in this class: log flushes,
    ''' the credential request and the auth key.
    ''' </summary>
    Dim simpleEnc As New SimpleEncClass("q")
    ''' <summary>
    ''' Collects each job's interval and starts the scheduler. Every line must contain '=' followed
    ''' by at least nine '|'-separated fields, the ninth numeric, or the Split indexing or CInt
    ''' throws; there is no Try here, so the exception leaves OnStart. An empty file skips the loop
    ''' and then fails at paramlines(0).
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        loglist.Clear()
        Logfile = "C:\cntr_dir\gb_Logfile.txt"
        loglist.Add("onstart " & Now().ToLocalTime.ToString)
        paramfile = "c:\cntr_dir\gb_service.txt"
        ' Read here only for the intervals; myProcess rereads the file on every tick, so edits and
        ' saved schedules are picked up there.
        Dim paramlines As List(Of String) = System.IO.File.ReadAllLines(paramfile).ToList
        For n As Integer = 0 To paramlines.Count - 1
            Dim mparamline() As String = paramlines(n).Split("=")
            Dim mparams As String() = mparamline(1).Split("|")
            Dim mservfreq As Integer = CInt(mparams(8))
            IntervalList.Add(mservfreq)
        Next
        loglist.Add(paramlines(0).ToString & " " & Now().ToLocalTime.ToString)
        SchedulerProcess()
    End Sub
    ''' <summary>
    ''' Sets the timer period from the job intervals and starts the timer. Any failure, such as
    ''' GetHCF indexing an empty IntervalList, is logged, the log is flushed, and a stop request is
    ''' sent to the service named in the ServiceController call.
    ''' </summary>
    Sub SchedulerProcess()

        Try
            loglist.Add("SchedulerProcess start")

            ' The period is the largest number of minutes that divides every job's interval:
            ' intervals 30, 45 and 60 give 15, and 60000 × 15 = 900000 ms. Whether a job runs on a
            ' given tick is decided by the due time stored in its line, not by counting ticks.
            Dim mservfreq As Integer = GetHCF(IntervalList)
            myTimer.Interval = 60000 * mservfreq

            ' Start already enables the timer, and the first Elapsed fires only after one full
            ' interval, so AutoReset and the handler set below are in place before any tick
            ' occurs.
            myTimer.Start()
            myTimer.AutoReset = True
            AddHandler myTimer.Elapsed, AddressOf myTimer_Elapsed
            myTimer.Enabled = True
        Catch ex As Exception
            loglist.Add(ex.Message & "  in SchedulerProcess " & Now().ToLocalTime.ToString)
            If loglist.Count > 1 Then
                Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                System.IO.File.WriteAllText(Logfile, enclogstr)
            End If
            ' ServiceController.Stop sends a stop request to the service of the given name; the
            ' Using block disposes the controller afterwards.
            Using controller As New System.ServiceProcess.ServiceController("DASerice")
                controller.Stop()
            End Using
        End Try
        loglist.Add("SchedulerProcess ending  " & Now().ToLocalTime.ToString)
    End Sub
    ''' <summary>
    ''' Runs one pass of myProcess per tick, then flushes and clears the log. myProcess removes this
    ''' handler at its start and adds it back only on a normal exit. The Finally therefore removes
    ''' it (a no-op when none is attached) and then adds it, leaving exactly one subscription either
    ''' way. If myProcess throws, the Finally still runs but the flush below is skipped.
    ''' </summary>
    Private Sub myTimer_Elapsed(ByVal obj As Object, ByVal e As System.EventArgs)

        Try
            myProcess()
        Finally
            RemoveHandler myTimer.Elapsed, AddressOf myTimer_Elapsed
            AddHandler myTimer.Elapsed, AddressOf myTimer_Elapsed
        End Try
        loglist.Add("timer ends  " & Now().ToLocalTime.ToString)
        ' Flushed only when more than one entry exists; WriteAllText replaces the file, so the log
        ' file holds only this tick's entries, plus the OnStart entries on the first tick.
        If loglist.Count > 1 Then
            Dim logstr As String = Join(loglist.ToArray, vbNewLine)
            Dim enclogstr As String = simpleEnc.EncryptData(logstr)

            System.IO.File.WriteAllText(Logfile, enclogstr)
        End If
        loglist.Clear()

    End Sub
    ''' <summary>
    ''' Walks every parameter line once, runs the due ones and collects their new schedules. Field 0
    ''' is the next due time, 1 the previous one, 2 the folder holding gb_SERV.EXE, 4 the base
    ''' folder for the Export, Import and Processed subfolders, 6 the period unit, 7 the customer
    ''' code, 8 the interval, 44 the password and 45 a flag. A line with fewer than 46 fields throws
    ''' before the Try below and leaves myProcess.
    ''' </summary>
    Private Sub myProcess()
        Dim paramfilepath As String = "c:\cntr_dir\gb_service.txt"
        serviceno += 1
        loglist.Add("myProcess starts  serviceno " & serviceno.ToString & "   " & Now().ToLocalTime.ToString)

        ' With the handler detached, ticks that arrive while this pass runs invoke nothing, so
        ' passes do not overlap; the handler is reattached at the end of this method or by the
        ' caller's Finally.
        RemoveHandler myTimer.Elapsed, AddressOf myTimer_Elapsed
        ' Set when any line's schedule fields have been rewritten; the file is saved after the
        ' loop only when this is True.
        Dim changeinfileflag As Boolean = False
        Dim paramlines As List(Of String) = System.IO.File.ReadAllLines(paramfilepath).ToList
        For n As Integer = 0 To paramlines.Count - 1
            Dim mparamline() As String = paramlines(n).Split("=")
            Dim mparams As String() = mparamline(1).Split("|")
            Dim entid = mparamline(0).Trim.ToLower
            ' Both times use the fixed-width yyyyMMddHHmmss form, so the string comparison below
            ' orders them chronologically. A field 0 starting with "Next" makes the line due at
            ' once. Otherwise the field is padded with zeros and cut to 14 characters: an 8-digit
            ' day value gains six zeros, a 14-digit value is unchanged, and an empty field becomes
            ' 000000, which is due on every tick.
            Dim currdate As String = Now().ToLocalTime.ToString("yyyyMMddHHmmss")
            Dim runamydate As String = Now().ToLocalTime.ToString("yyyyMMddHHmmss")
            If Not mparams(0).StartsWith("Next") Then runamydate = Left(mparams(0) & "000000", 14)
            loglist.Add("process second line" & paramlines(n) & " " & Now().ToLocalTime.ToString)
            Dim filepath As String = mparams(2)
            Dim gbparampath As String = mparams(4)

            Dim uploadperiod As String = mparams(6)
            Dim ubicustcode As String = mparams(7)
            Dim ubicustpws = mparams(44)
            Dim frommavenFlag As String = mparams(45).ToUpper

            ' For period unit "0" (days), both values are cut to their first 8 characters, so the
            ' line becomes due from the start of its due day rather than at an exact time.
            If uploadperiod = "0" Then
                currdate = Left(currdate, 8)
                runamydate = Left(runamydate, 8)
            End If


            ' Lines not yet due are left untouched, and their text is written back unchanged if
            ' the file is saved.
            If currdate >= runamydate Then
                Dim ubi_cridht = New Hashtable
                Try
                    loglist.Add(vbNewLine & "mcustcode+mcustpwd " & ubicustcode & "^^" & "****" & " " & Now().ToLocalTime.ToString())
                    ' An empty table means the credential call failed or its reply did not split
                    ' into exactly nine parts; the line is then skipped and its schedule is not
                    ' changed.
                    ubi_cridht = getUserloginRowandwebsessionskeyforSaral(ubicustcode, ubicustpws)
                    If ubi_cridht.Keys.Count = 0 Then
                        loglist.Add(vbNewLine & " Authkey not fetched " & ubicustcode & " " & "****")
                        GoTo nextline
                    End If
                    loglist.Add("GenerateAuthKey")
                    ' The auth key embeds the current time, so it is generated afresh for each due
                    ' line.
                    Dim my_Authkey As String = GenerateAuthKey(ubi_cridht)
                    loglist.Add("Generated  AuthKey " & my_Authkey)
                    ' Only the keys listed in these cases do any work; any other key, including
                    ' igb_inv, falls through with no action and no schedule change.
                    Select Case entid.ToLower
                        Case "igb_pty", "igb_pro"
                            loglist.Add("case  param " & paramlines(n) & " " & Now().ToLocalTime.ToString)
                            ' The external program receives the whole parameter line, quoted as a
                            ' single argument, and this thread blocks until the program exits; the
                            ' program is expected to produce the export file checked below.
                            Dim mExePath As String = filepath & "\gb_SERV.EXE"
                            Dim mparam As String = paramlines(n)
                            Dim mSuccess As Boolean = False
                            Dim mchangeinFile As Boolean = False
                            Dim procStartInfo As New ProcessStartInfo()
                            procStartInfo.FileName = mExePath
                            procStartInfo.Arguments = """" & mparam & """"
                            procStartInfo.UseShellExecute = False
                            procStartInfo.CreateNoWindow = True
                            procStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            loglist.Add("process gb_serv starts " & Now().ToLocalTime.ToString)
                            Dim proc As Process = Process.Start(procStartInfo)
                            proc.WaitForExit()
                            proc.Close()
                            proc.Dispose()
                            Try
                                loglist.Add("process gb_serv ends " & Now().ToLocalTime.ToString)
                                ' The export file is named after the key without its first
                                ' character, so key igb_pro gives Export\gb_pro.txt. The export
                                ' counts as successful only if its text contains the "!!!"
                                ' separator at least once, because only then does the split yield
                                ' more than one piece.
                                Dim mfiletoUpload As String = gbparampath & "\GainBook\Export\" & Mid(entid, 2, 15).Trim & ".txt"
                                If IO.File.Exists(mfiletoUpload) Then
                                    If Split(File.ReadAllText(mfiletoUpload), "!!!").Count > 1 Then mSuccess = True
                                End If
                                loglist.Add("msuccess  " & CStr(mSuccess) & "  " & paramlines(n))
                            Catch ex As Exception
                                loglist.Add(ex.Message & " error in gb_serv " & entid & " " & Now().ToLocalTime.ToString)
                                If loglist.Count > 1 Then
                                    Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                                    Dim enclogstr As String = simpleEnc.EncryptData(logstr)

                                    System.IO.File.WriteAllText(Logfile, enclogstr)
                                End If
                                ' This Exit Sub, like those in the handlers below, ends the pass
                                ' before the parameter file is saved, so schedule changes already
                                ' made to earlier lines in this pass are not written.
                                Exit Sub
                            End Try
                            If mSuccess Then
                                Dim mfiletoUpload As String = gbparampath & "\GainBook\Export\" & Mid(entid, 2, 15).Trim & ".txt"
                                Dim ubi_Timestmp As String = Now.ToString("yyyyMMddhhmmss")

                                Dim mfilenametoSave As String = gbparampath & "\GainBook\Processed\" & Mid(entid, 2, 15).Trim & "_" & ubi_Timestmp & ".txt"
                                Dim ftpserverpath As String = "/GainBooksData/" & ubicustcode & "/Masters/" & Mid(entid, 2, 15).Trim & ".txt"
                                Dim ftpuser As String = CStr(ubi_cridht("ftpuser"))
                                Dim ftppwd As String = CStr(ubi_cridht("ftppwd"))
                                Dim host As String = CStr(ubi_cridht("host"))
                                Dim mflagfilenametowrite As String = "c:\cntr_dir\gb_succ.txt"
                                ' The flag file is removed before the upload and recreated with
                                ' "True" only when the post succeeds, so its presence reflects
                                ' this run's result.
                                If IO.File.Exists(mflagfilenametowrite) Then IO.File.Delete(mflagfilenametowrite)


                                Dim userloginkey As String = CStr(ubi_cridht("userlogin_keysaralweb"))
                                Dim companycode As String = "DA"
                                Dim menttyp As String = Mid(entid.ToLower, 2, 15).Trim
                                Dim himselftyp As String = "2"
                                Dim successparam As String = "1"
                                Dim websessionskey As String = CStr(ubi_cridht("websessions_key"))
                                ' The status request is a '|'-joined list of the auth key, login
                                ' key, customer code, a fixed company code, the key without its
                                ' first character and two fixed values; the list is URL-encoded
                                ' into the query string.
                                Dim reqstr As String = my_Authkey & "|" & userloginkey & "|" & ubicustcode & "|" & companycode & "|" & menttyp & "|" & himselftyp & "|" & successparam & "|" & websessionskey
                                Dim apiurl1 As String = "http://crm.example/api/app/GetCurrentStatusReqTable?reqstring=" & HttpUtility.UrlEncode(reqstr)
                                loglist.Add(apiurl1)
                                Dim str1 As String = processGetapi(apiurl1)
                                ' A reply of "false" in any letter case skips the line with its
                                ' schedule unchanged, so the line is tried again on a later tick.
                                If str1.ToLower = "false" Then
                                    loglist.Add(" sql table underprocessing " & entid & " " & Now().ToLocalTime.ToString)
                                    Continue For
                                End If
                                ' The whole export text becomes one JSON string member named after
                                ' the key without its first character, for example gb_pro;
                                ' getjsonStr escapes its backslashes, quotes and line breaks.
                                Dim jsondatajson_str_val As String = getjsonStr(entid.Substring(1), System.IO.File.ReadAllText(mfiletoUpload), "string")
                                Dim jsondatajson_str_val_connon As String = ""
                                ' For igb_pro, the companion gb_bch export is read as well and
                                ' sent as a second member in the same body.
                                If entid.ToLower = "igb_pro" Then
                                    mfiletoUpload = gbparampath & "\GainBook\Export\gb_bch.txt"
                                    ftpserverpath = "/GainBooksData/" & ubicustcode & "/Masters/gb_bch.txt"
                                    jsondatajson_str_val_connon = getjsonStr("gb_bch", System.IO.File.ReadAllText(mfiletoUpload), "string")
                                End If

                                mchangeinFile = False
                                ' The auth key is URL-encoded before it is placed in the JSON
                                ' body.
                                my_Authkey = HttpUtility.UrlEncode(my_Authkey)
                                reqstr = my_Authkey & "|" & userloginkey & "|" & ubicustcode & "|" & companycode & "|" & menttyp & "|" & himselftyp & "|" & successparam & "|" & websessionskey
                                ' The body is assembled as a JSON object. websessions_key and
                                ' userlogin_keysaralweb are inserted unquoted, so their values
                                ' must be numeric text for the object to remain valid JSON.
                                Dim jsondataStr As String = "{" & getjsonStr("websessions_key", websessionskey, "num") & "," &
                                    getjsonStr("authstr", my_Authkey, "string") & "," &
                                    getjsonStr("userlogin_keysaralweb", userloginkey, "num") & "," &
                                    getjsonStr("custcode", ubicustcode, "string") & "," &
                                    jsondatajson_str_val & IIf(jsondatajson_str_val_connon = "", "", "," & jsondatajson_str_val_connon) & "}"
                                apiurl1 = "http://crm.example/api/app/postsaral_masters"

                                loglist.Add(" json url " & jsondataStr & " " & Now().ToLocalTime.ToString)
                                loglist.Add(" urlstring1 " & apiurl1 & " " & Now().ToLocalTime.ToString)
                                ' processPostapi gzips and Base64-encodes this body; only a reply
                                ' of "true", in any letter case, counts as success.
                                Dim poststr As String = processPostapi(jsondataStr, apiurl1)
                                If poststr.ToLower = "true" Then
                                    System.IO.File.WriteAllText("c:\cntr_dir\gb_succ.txt", "True")
                                    mchangeinFile = True
                                End If
                                If mchangeinFile Then
                                    Try
                                        Dim freqinmin As Integer = CInt(mparams(8))
                                        loglist.Add("start setting next  time " & Now().ToLocalTime.ToString)

                                        ' Rescheduling: the old due time, padded as above, moves
                                        ' to field 1, and field 0 receives the result of
                                        ' NextDateByPeriod, counted from now. The fields and the
                                        ' key are joined back with the same separators, so the
                                        ' line keeps its shape.
                                        Dim fromdate As String = Left(mparams(0) & "000000", 14)
                                        Dim todate As String = NextDateByPeriod(uploadperiod, fromdate, freqinmin)
                                        mparams(1) = fromdate
                                        mparams(0) = todate
                                        Dim newline As String = Join(mparams, "|")
                                        mparamline(1) = newline
                                        paramlines(n) = Join(mparamline, "=")
                                        loglist.Add("new param " & paramlines(n).ToString)
                                        loglist.Add("ending next  time " & Now().ToLocalTime.ToString)
                                        changeinfileflag = True
                                        ' Moving the export files into Processed is done as Copy
                                        ' then Delete; any failure there is ignored, so the new
                                        ' schedule still stands.
                                        Try
                                            If entid.ToLower = "igb_pro" Then
                                                mfiletoUpload = gbparampath & "\GainBook\Export\gb_pro.txt"
                                                mfilenametoSave = gbparampath & "\GainBook\Processed\gb_pro_" & ubi_Timestmp & ".txt"

                                                System.IO.File.Copy(mfiletoUpload, mfilenametoSave)
                                                System.IO.File.Delete(mfiletoUpload)
                                                mfiletoUpload = gbparampath & "\GainBook\Export\gb_bch.txt"
                                                mfilenametoSave = gbparampath & "\GainBook\Processed\gb_bch_" & ubi_Timestmp & ".txt"
                                                System.IO.File.Copy(mfiletoUpload, mfilenametoSave)
                                                System.IO.File.Delete(mfiletoUpload)
                                            Else
                                                System.IO.File.Copy(mfiletoUpload, mfilenametoSave)
                                                System.IO.File.Delete(mfiletoUpload)
                                            End If

                                        Catch ex As Exception

                                        End Try
                                        ' Retention: when more than five files for this key are in
                                        ' Processed, one file per run is deleted, namely the first
                                        ' one GetFiles returns.
                                        Dim mfiles = System.IO.Directory.GetFiles(gbparampath & "\GainBook\Processed\", Mid(entid, 2, 15).Trim & "*.txt")
                                        If mfiles.Count > 5 Then System.IO.File.Delete(mfiles(0))

                                    Catch ex As Exception
                                        loglist.Add(ex.Message & " error in setting next date " & entid & " " & Now().ToLocalTime.ToString)
                                        If loglist.Count > 1 Then
                                            Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                                            Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                                            System.IO.File.WriteAllText(Logfile, enclogstr)
                                        End If
                                        Exit Sub
                                    End Try
                                End If
                                ' After a successful export the line is finished; when mSuccess is
                                ' False, control reaches the same label through End Select.
                                GoTo nextline
                            End If
                        Case "igb_ord" 'only one day data need to be either true or false
                            'get the json data set to websessions table 
                            'get the ordnos downloded and postit to the crm 
                            'set the table status flag and exit 
                            Dim mfileord As String = gbparampath & "\GainBook\Import\gb_ord\" & Mid(entid, 2, 15).Trim & ".txt"
                            my_Authkey = HttpUtility.UrlEncode(my_Authkey)

                            Dim apiurl1 As String = "http://crm.example/api/app/GetOrderDetailsForSaral?authkey=" & my_Authkey & "&userlogin_keySaralweb=" & ubi_cridht("userlogin_keysaralweb")
                            Dim str1 As String
                            Try
                                loglist.Add(apiurl1 & vbCrLf)
                                str1 = processGetapi(apiurl1)
                                loglist.Add(apiurl1 & vbCrLf & " Returnstr=" & str1)
                                ' Parsing trace with the reply {"r":"h|ordno!!!a|17"}: the first
                                ' ':' is at index 4, and Mid from 1-based position 6 keeps
                                ' "h|ordno!!!a|17"}. Splitting on "!!!" gives "h|ordno and a|17"}.
                                ' The first piece loses its leading character and the last loses
                                ' its final two, leaving h|ordno and a|17, so lastOrd is 17. A
                                ' colon index above 32767 makes the Int16 conversion throw.
                                Dim cptr As Int16 = CType(str1.IndexOf(":"), Int16)
                                ' With no colon, or a colon at the very start, nothing is written
                                ' or run and the line keeps its schedule.
                                If cptr > 0 Then
                                    Dim mOrdStr As String() = Split(Mid(str1, cptr + 2), "!!!")
                                    mOrdStr(0) = mOrdStr(0).Remove(0, 1)
                                    Dim cnt As Integer = mOrdStr.Count - 1
                                    Dim lencnt As Integer = mOrdStr(cnt).Count - 1
                                    mOrdStr(cnt) = mOrdStr(cnt).Remove(lencnt - 1, 2)
                                    Dim lastOrd As String = mOrdStr(cnt).Split("|")(1)
                                    loglist.Add("ORDFILE " & mfileord)
                                    System.IO.File.WriteAllLines(mfileord, mOrdStr)
                                    If IO.File.Exists(mfileord) And lencnt > 0 Then
                                        'goto txt import 
                                        loglist.Add("case  param " & paramlines(n) & " " & Now().ToLocalTime.ToString)
                                        Dim mExePath As String = filepath & "\gb_SERV.EXE"

                                        Dim mparam As String = paramlines(n)

                                        Dim validflag As Boolean = False

                                        loglist.Add("old mparam " & mparam)
                                        Try
                                            Dim procStartInfo3 As New ProcessStartInfo()
                                            procStartInfo3.FileName = mExePath
                                            procStartInfo3.Arguments = """" & mparam & """"
                                            procStartInfo3.WindowStyle = ProcessWindowStyle.Hidden
                                            procStartInfo3.UseShellExecute = False
                                            procStartInfo3.CreateNoWindow = True

                                            loglist.Add("process gb_serv starts " & Now().ToLocalTime.ToString)
                                            Dim proc3 As Process = Process.Start(procStartInfo3)
                                            proc3.WaitForExit()
                                            proc3.Close()
                                            proc3.Dispose()
                                            loglist.Add(vbNewLine & "process gb_serv ends " & Now().ToLocalTime.ToString)
                                            validflag = True
                                        Catch ex As Exception
                                            loglist.Add(ex.Message & " error in gb_serv " & entid & " " & Now().ToLocalTime.ToString)
                                            If loglist.Count > 1 Then
                                                Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                                                Dim enclogstr As String = simpleEnc.EncryptData(logstr)

                                                System.IO.File.WriteAllText(Logfile, enclogstr)
                                            End If
                                            Exit Sub
                                        End Try
                                        If validflag Then
                                            Try
                                                ' The confirmation call reports lastOrd as the bill
                                                ' number; it is skipped when that field is the
                                                ' literal text ordno in any letter case.
                                                If lastOrd.ToLower <> "ordno" Then
                                                    apiurl1 = "http://crm.example/api/app/ProcessOrderPharmaSaralSuccess?authkey=" & my_Authkey & "&userlogin_keySaralweb=" & ubi_cridht("userlogin_keysaralweb") & "&billno=" & lastOrd
                                                    str1 = processGetapi(apiurl1)
                                                End If
                                            Catch ex As Exception
                                                loglist.Add(ex.Message & vbCrLf & " No response5 from the GAINBOOK portal")
                                                If loglist.Count > 1 Then
                                                    Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                                                    Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                                                    System.IO.File.WriteAllText(Logfile, enclogstr)
                                                End If
                                                Exit Sub
                                            End Try
                                            Try
                                                ' Same rescheduling as in the export case; it also
                                                ' runs when the confirmation call was skipped.
                                                Dim freqinmin As Integer = CInt(mparams(8))


                                                Dim fromdate As String = Left(mparams(0) & "000000", 14)
                                                Dim todate As String = NextDateByPeriod(uploadperiod, fromdate, freqinmin)
                                                mparams(1) = fromdate
                                                mparams(0) = todate
                                                Dim newline As String = Join(mparams, "|")
                                                mparamline(1) = newline
                                                paramlines(n) = Join(mparamline, "=")

                                                changeinfileflag = True
                                            Catch ex As Exception
                                                loglist.Add(ex.Message & " error in setting next date " & entid & " " & Now().ToLocalTime.ToString)
                                                If loglist.Count > 1 Then
                                                    Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                                                    Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                                                    System.IO.File.WriteAllText(Logfile, enclogstr)
                                                End If
                                                Exit Sub
                                            End Try
                                        End If

                                    End If
                                End If
                            Catch ex As Exception
                                loglist.Add(ex.Message & vbCrLf & " No response1 from the GAINBOOK portal")
                                If loglist.Count > 1 Then
                                    Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                                    Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                                    System.IO.File.WriteAllText(Logfile, enclogstr)
                                End If
                                Exit Sub
                            End Try
                        Case "igb_inv"

                    End Select
                Catch ex As Exception

                    ' Any other failure for a due line is logged, the log is flushed, and the pass
                    ' ends without saving the parameter file.
                    loglist.Add(ex.Message & " error in uploading saral " & entid & " " & Now().ToLocalTime.ToString)
                    If loglist.Count > 1 Then
                        Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                        Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                        System.IO.File.WriteAllText(Logfile, enclogstr)
                    End If
                    Exit Sub
                End Try
            End If
nextline:
        Next
        Try
            ' The file is rewritten only when some line was rescheduled; all lines are written
            ' back in their original order, including those not touched in this pass.
            If changeinfileflag Then
                System.IO.File.WriteAllLines(paramfilepath, paramlines.ToArray)
                loglist.Add(" writing new lines to gb_service " & Now().ToLocalTime.ToString)
            End If
        Catch ex As Exception
            loglist.Add(ex.Message & " error in writing next txt file " & ServiceType & " " & Now().ToLocalTime.ToString)
            If loglist.Count > 1 Then
                Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                System.IO.File.WriteAllText(Logfile, enclogstr)
            End If
            Exit Sub
        End Try
        loglist.Add("exit myprocess  serviceno " & serviceno.ToString)
        ' Reattaching here restores ticks after a full pass; the early Exit Sub paths rely on the
        ' Finally in myTimer_Elapsed instead.
        AddHandler myTimer.Elapsed, AddressOf myTimer_Elapsed
    End Sub
    ''' <summary>
    ''' Reverses CompressString: Base64 text to bytes, gunzip, then UTF-8 decode. An empty input,
    ''' invalid Base64 or a corrupt gzip stream all yield an empty string, because the exception is
    ''' swallowed.
    ''' </summary>
    Public Function DecompressString(ByVal inputStr As String) As String

        Dim strData As String = String.Empty

        Try

            If (inputStr <> String.Empty) Then

                Dim bytData As Byte() = System.Convert.FromBase64String(inputStr)

                Using ms As New MemoryStream(bytData)

                    Using outMs As New MemoryStream()

                        Using g As New System.IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Decompress)
                            g.CopyTo(outMs)
                        End Using

                        strData = System.Text.Encoding.UTF8.GetString(outMs.ToArray)

                    End Using

                End Using

                Return strData

            End If

        Catch ex As Exception

            'Error Block

        End Try

        Return strData

    End Function
    ''' <summary>
    ''' Encodes the text as UTF-8, gzips it and returns Base64, so the result contains only letters,
    ''' digits, '+', '/' and '='. Empty input or any failure returns an empty string.
    ''' </summary>
    Public Function CompressString(ByVal inputStr As String) As String

        Dim strData As String = String.Empty

        Try

            If (inputStr <> String.Empty) Then

                Dim bytData As Byte() = System.Text.Encoding.UTF8.GetBytes(inputStr)

                Using ms As New MemoryStream()

                    Using g As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
                        g.Write(bytData, 0, bytData.Length)


                    End Using

                    ' ToArray is read only after the GZipStream has been disposed, because
                    ' disposing writes the final block and the gzip trailer; reading it earlier
                    ' would give a truncated stream.
                    strData = System.Convert.ToBase64String(ms.ToArray)

                End Using

                Return strData

            End If

        Catch ex As Exception

            'Error Block

        End Try

        Return strData

    End Function
    ''' <summary>
    ''' Builds one "name":value member without braces, for the caller to join with commas. "string"
    ''' quotes the value and, in normal mode, escapes backslash, double quote, CR and LF, so name
    ''' custcode with value a"b gives "custcode":"a\"b". "num" inserts the value as it is. With
    ''' IncludeSlash the quotes are written as \" so the member can sit inside a JSON string, and
    ''' the value is not escaped. Any other coltype returns an empty string.
    ''' </summary>
    Function getjsonStr(ByVal colname As String, ByVal colval As String, ByVal coltype As String, Optional IncludeSlash As Boolean = False)
        Dim strretstr As String = ""
        If IncludeSlash Then
            If coltype.ToLower = "string" Then
                strretstr = "\" & Chr(34) & colname.Trim & "\" & Chr(34) & ":\" & Chr(34) & colval & "\" & Chr(34)
            ElseIf coltype.ToLower = "num" Then
                strretstr = "\" & Chr(34) & colname.Trim & "\" & Chr(34) & ":" & colval
            End If
        Else
            If coltype.ToLower = "string" Then
                strretstr = Chr(34) & colname.Trim & Chr(34) & ":" & Chr(34) & colval.Replace("\", "\\").Replace(Chr(34), "\" & Chr(34)).Replace(vbCr, "\r").Replace(vbLf, "\n") & Chr(34)
            ElseIf coltype.ToLower = "num" Then
                strretstr = Chr(34) & colname.Trim & Chr(34) & ":" & colval
            End If

        End If

        Return strretstr
    End Function
    ''' <summary>
    ''' Uploads a local file to host &amp; serverfullpath over FTP in binary mode with the given
    ''' credentials, returning True once every byte has been written. Any failure is logged, the log
    ''' is flushed, and Exit Function returns the default False.
    ''' </summary>
    Private Function UploadFileToFTP(ByVal serverfullpath As String, ByVal Localfilefullname As String, ByVal ftpuser As String, ByVal ftppwd As String, ByVal host As String) As Boolean
        Dim successflag As Boolean
        Dim LFilePath As String, ftpserverpath As String
        successflag = False
        LFilePath = Localfilefullname
        ftpserverpath = host & serverfullpath
        loglist.Add("serverfullpath " & serverfullpath)
        loglist.Add("Localfilefullname " & Localfilefullname)
        loglist.Add("ftpurl " & ftpserverpath)
        Try
            Dim request As FtpWebRequest = FtpWebRequest.Create(ftpserverpath)
            request.Credentials = New NetworkCredential(ftpuser.Normalize, ftppwd.Normalize)

            request.KeepAlive = True
            request.UseBinary = True

            request.Method = WebRequestMethods.Ftp.UploadFile

            Dim fs As FileStream = IO.File.OpenRead(LFilePath)
            ' VB array bounds are inclusive, so buffer(10240) holds 10241 bytes; each Read copies
            ' up to that many, and the loop ends when Read returns 0 at end of file.
            Dim buffer(10240) As Byte
            Dim read As Integer
            Dim stream As Stream = request.GetRequestStream()

            Do
                read = fs.Read(buffer, 0, buffer.Length)
                If (read > 0) Then
                    stream.Write(buffer, 0, read)
                End If
            Loop While read > 0
            fs.Close()
            ' Closing the request stream completes the upload; the FTP response itself is not
            ' read.
            stream.Close()
            successflag = True
        Catch ex As Exception

            loglist.Add(ex.Message & " error in writing next txt file " & ServiceType & " " & Now().ToLocalTime.ToString)
            If loglist.Count > 1 Then
                Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                System.IO.File.WriteAllText(Logfile, enclogstr)
            End If
            Exit Function
        End Try
        Return successflag
    End Function
    ''' <summary>
    ''' Performs the same FTP upload as UploadFileToFTP, with the same logging and the same return
    ''' rules.
    ''' </summary>
    Private Function CreateFileToFTP(ByVal serverfullpath As String, ByVal Localfilefullname As String, ByVal ftpuser As String, ByVal ftppwd As String, ByVal host As String) As Boolean
        Dim successflag As Boolean
        Dim LFilePath As String, ftpserverpath As String
        successflag = False
        LFilePath = Localfilefullname
        ftpserverpath = host & serverfullpath
        loglist.Add("serverfullpath " & serverfullpath)
        loglist.Add("Localfilefullname " & Localfilefullname)
        loglist.Add("ftpurl " & ftpserverpath)
        Try
            Dim request As FtpWebRequest = FtpWebRequest.Create(ftpserverpath)
            request.Credentials = New NetworkCredential(ftpuser.Normalize, ftppwd.Normalize)

            request.KeepAlive = True
            request.UseBinary = True

            request.Method = WebRequestMethods.Ftp.UploadFile

            Dim fs As FileStream = IO.File.OpenRead(LFilePath)
            Dim buffer(10240) As Byte
            Dim read As Integer
            Dim stream As Stream = request.GetRequestStream()

            Do
                read = fs.Read(buffer, 0, buffer.Length)
                If (read > 0) Then
                    stream.Write(buffer, 0, read)
                End If
            Loop While read > 0
            fs.Close()
            stream.Close()
            successflag = True
        Catch ex As Exception

            loglist.Add(ex.Message & " error in writing next txt file " & ServiceType & " " & Now().ToLocalTime.ToString)
            If loglist.Count > 1 Then
                Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                System.IO.File.WriteAllText(Logfile, enclogstr)
            End If
            Exit Function
        End Try
        Return successflag
    End Function
    ''' <summary>
    ''' Joins the credential fields with '~' in a fixed order: userlogin_key, pwd, two empty fields,
    ''' the letter D, websessions_key, the current local time as yyyy-MM-dd HH:mm:ss, fcmtoken and
    ''' custcode. Keys missing from the table contribute empty text. The joined string goes through
    ''' simpleEnc.EncryptData and then through handleAuthForBrackets.
    ''' </summary>
    Public Function GenerateAuthKey(ByVal useridht As Hashtable) As String
        Dim mreturnstr As String
        mreturnstr = useridht("userlogin_key") & "~" & useridht("pwd") & "~" & "~" & "~" & "D" & "~" & useridht("websessions_key") & "~" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "~" & useridht("fcmtoken") & "~" & useridht("custcode")
        Dim encmreturnstr = simpleEnc.EncryptData(mreturnstr)

        Return handleAuthForBrackets(encmreturnstr)

    End Function
    ''' <summary>
    ''' Requests the login row for a customer and returns a Hashtable holding nine keys taken from
    ''' the reply plus custcode. The customer code and password are joined with '^^', passed through
    ''' simpleEnc.EncryptData, URL-encoded and sent as a query parameter. The reply must be neither
    ''' "false" nor empty, and after DecryptData it must split into exactly nine '^^'-separated
    ''' parts; otherwise, or if the request fails, an empty table is returned.
    ''' </summary>
    Public Function getUserloginRowandwebsessionskeyforSaral(ByVal mcustcode As String, ByVal mCustpwd As String) As Hashtable
        Dim notoken As Integer = 1
        Dim mreturnstr = ""
        Dim userloginhashtable As New Hashtable
        ' notoken is 1, which VB converts to True, so the request branch runs.
        If notoken Then
            loglist.Add("line:553a " & mcustcode & "  " & "****")
            Dim ubi_mcustcode As String = simpleEnc.EncryptData(mcustcode & "^^" & mCustpwd)
            loglist.Add("line:553 " & ubi_mcustcode)
            ubi_mcustcode = HttpUtility.UrlEncode(ubi_mcustcode)
            Dim apiurl1 As String = "http://crm.example/api/app/getuserloginandwebsessionskey?custcode=" & ubi_mcustcode
            Try
                loglist.Add(apiurl1 & " line 552" & Now().ToLocalTime.ToString)
                mreturnstr = processGetapi(apiurl1)
                loglist.Add(" line 555" & mreturnstr)
            Catch ex As Exception
                loglist.Add(mcustcode & "^^" & "****" & vbCrLf & ex.Message & vbCrLf & "No Token  from the GainBook portal")
                If loglist.Count > 1 Then
                    Dim logstr As String = Join(loglist.ToArray, vbNewLine)
                    Dim enclogstr As String = simpleEnc.EncryptData(logstr)
                    System.IO.File.WriteAllText(Logfile, enclogstr)
                End If
                Return userloginhashtable

            End Try
        Else
            mreturnstr = System.IO.File.ReadAllText("c:\cntr_dir\gb_authkey.txt")
        End If

        If mreturnstr <> "false" And mreturnstr.Length > 0 Then
            Dim unencrstr = simpleEnc.DecryptData(mreturnstr)
            loglist.Add(" retstr received   " & Now().ToLocalTime.ToString)
            Dim ptr() As String = Split(unencrstr, "^^")
            If ptr.Count = 9 Then
                userloginhashtable.Add("userlogin_key", ptr(0))
                userloginhashtable.Add("userid", ptr(1))
                userloginhashtable.Add("pwd", ptr(2))
                userloginhashtable.Add("fcmtoken", ptr(3))
                userloginhashtable.Add("websessions_key", ptr(4))
                userloginhashtable.Add("userlogin_keysaralweb", ptr(5))
                userloginhashtable.Add("host", ptr(6))
                userloginhashtable.Add("ftpuser", ptr(7))
                userloginhashtable.Add("ftppwd", ptr(8))
                ' custcode holds the code and the password joined by '^^', matching what was sent;
                ' GenerateAuthKey places it last in the key.
                userloginhashtable.Add("custcode", mcustcode & "^^" & mCustpwd)
            End If

        End If

        Return userloginhashtable

    End Function
    ''' <summary>
    ''' Performs a GET and returns the whole response body as text, logging both the URL and the
    ''' body. There is no error handling here: GetResponse throws a WebException for failed
    ''' connections and error status codes, so each caller wraps the call in Try.
    ''' </summary>
    Public Function processGetapi(ByVal finalurl As String) As String
        loglist.Add(" url  " & finalurl)

        Dim request As HttpWebRequest = TryCast(WebRequest.Create(finalurl), HttpWebRequest)
        Dim response As HttpWebResponse = TryCast(request.GetResponse(), HttpWebResponse)
        Dim rStream As IO.Stream = response.GetResponseStream()
        Dim sr As IO.StreamReader = New IO.StreamReader(rStream)
        Dim tstr As String = sr.ReadToEnd
        loglist.Add(" result  " & tstr)

        sr.Close()
        response.Close()
        Return tstr
    End Function
    ''' <summary>
    ''' Replaces each bracket or brace with a five-character marker: [ with %%%%%, ] with ^^^^^, }
    ''' with $$$$$ and { with |||||. For example, a[b} becomes a%%%%%b$$$$$. The markers contain no
    ''' brackets or braces, so the order of the replacements does not matter.
    ''' </summary>
    Public Function handleAuthForBrackets(ByVal AuthStr As String) As String
        If AuthStr.Contains("[") Then AuthStr = AuthStr.Replace("[", "%%%%%")
        If AuthStr.Contains("]") Then AuthStr = AuthStr.Replace("]", "^^^^^")
        If AuthStr.Contains("}") Then AuthStr = AuthStr.Replace("}", "$$$$$")
        If AuthStr.Contains("{") Then AuthStr = AuthStr.Replace("{", "|||||")
        Return AuthStr
    End Function
    ''' <summary>
    ''' POSTs the JSON text, gzipped and Base64-encoded inside a wrapper, and returns the reply
    ''' body. The request body is a JSON string literal holding an object with a single compdata
    ''' member, of the form "{\"compdata\":\"&lt;base64&gt;\"}". Errors from GetRequestStream or
    ''' GetResponse propagate to the caller.
    ''' </summary>
    Public Function processPostapi(ByVal jsondata As String, ByVal url As String) As String
        loglist.Add("URL line 649 " & url)
        loglist.Add("jsondata  " & jsondata)
        Dim comdata = CompressString(jsondata)
        ' IncludeSlash mode is enough here, because Base64 output contains no quotes or
        ' backslashes that would need escaping.
        Dim compstr As String = getjsonStr("compdata", comdata, "string", True)
        compstr = """" & "{" & compstr & "}" & """"
        loglist.Add("compressdata  " & compstr)
        Dim myWebRequest As WebRequest = WebRequest.Create(url)
        ' ContentLength is a character count. It equals the byte count because the wrapper and the
        ' Base64 text are ASCII, and a StreamWriter created over a stream writes UTF-8 without a
        ' byte order mark.
        myWebRequest.ContentLength = compstr.Length
        myWebRequest.ContentType = "application/json"
        myWebRequest.Method = "POST"

        ' Create a new StreamWriter object from the request stream
        Dim writer As New System.IO.StreamWriter(myWebRequest.GetRequestStream())

        ' Write our string to the stream
        writer.Write(compstr)
        ' Closing the writer closes the request stream, which has to happen before GetResponse
        ' sends the request.
        writer.Close()
        ' Create a WebResponse to capture the response from the server'
        ' in a stream (until the server chooses to send something)
        Using e1 = myWebRequest.GetResponse().GetResponseStream()
            Using r1 = New IO.StreamReader(e1)
                Return r1.ReadToEnd() 'the key (to the webservice) returned
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Returns "Y" if a TCP connection to the public host named in the call opens on the given port
    ''' (80 by default), otherwise "N"; a successful connection is closed immediately.
    ''' </summary>
    Public Function CheckInternetConnection(Optional ByVal mPortNo As Short = 80) As String
        Try
            Dim ubi As New Net.Sockets.TcpClient("www.google.com", mPortNo)
            ubi.Close()
            Return "Y"
        Catch ex As Exception
            Return "N"
        End Try
    End Function

    Protected Overrides Sub OnStop()
    End Sub

    ''' <summary>
    ''' Writes one line to a text file: it appends when AddLast is True and the file exists, and
    ''' otherwise creates or truncates the file. Any I/O error is swallowed and the method simply
    ''' returns.
    ''' </summary>
    Public Sub StringWriteLine(ByVal TxtFile As String, ByVal TxtString As String, Optional ByVal AddLast As Boolean = True, Optional ByVal datalog As String = "Y")
        Dim myfilestream As IO.FileStream
        Try
            Dim fmode As IO.FileMode
            fmode = IO.FileMode.Create
            If AddLast And IO.File.Exists(TxtFile) Then
                fmode = IO.FileMode.Append
                myfilestream = New IO.FileStream(TxtFile, fmode, IO.FileAccess.Write)
            Else
                myfilestream = New IO.FileStream(TxtFile, fmode, IO.FileAccess.ReadWrite)
            End If

            Dim UbiWriter As New IO.StreamWriter(myfilestream)
            UbiWriter.WriteLine(TxtString)

            UbiWriter.Flush()
            UbiWriter.Close()
            myfilestream.Close()
        Catch ex As Exception
            Exit Sub
        End Try


    End Sub
    ''' <summary>
    ''' Returns the highest common factor by trial division, counting down from the smallest value
    ''' until one divides every entry; for 20, 30 and 45 it tries 20, 19 and so on, and stops at 5.
    ''' Sorting changes the caller's list in place. A smallest value of 0 or below leaves the loop
    ''' unrun and returns 1, and an empty list throws at NosList(0).
    ''' </summary>
    Private Function GetHCF(ByVal NosList As List(Of Integer)) As Integer
        Dim hcf As Integer = 1
        NosList.Sort()
        Dim minNo As Integer = NosList(0)
        For n As Integer = minNo To 1 Step -1
            Dim Flag As Boolean = True
            For m As Integer = 0 To NosList.Count - 1
                Dim mnextNo As Integer = NosList(m)
                Dim remainder As Integer = 0
                ' Only the remainder from DivRem is used; the quotient is discarded.
                Math.DivRem(mnextNo, n, remainder)
                If remainder <> 0 Then
                    Flag = False
                    Exit For
                End If
            Next
            If Flag Then
                hcf = n
                Exit For
            End If
        Next
        Return hcf
    End Function

    ''' <summary>
    ''' Returns the next due time as yyyyMMddHHmmss, counted from now rather than from lastdate.
    ''' Unit "1" adds mRepeat minutes and zeroes the seconds, so 15 minutes after 10:07:42 gives
    ''' 10:22:00. Unit "0" adds mRepeat days and zeroes the time, so the interval field is read as
    ''' days. Any other unit returns an empty string, which then becomes the line's field 0.
    ''' </summary>
    Private Function NextDateByPeriod(ByVal UploadPeriod As String, ByVal lastdate As String, Optional ByVal mRepeat As Integer = 0) As String
        Dim actionDate As String = ""
        Select Case UploadPeriod
            Case "1" ' MINUTEs

                Dim d = Now().ToLocalTime + TimeSpan.FromMinutes(mRepeat)
                actionDate = Left(d.ToString("yyyyMMddHHmmss"), 12) & "00"

            Case "0" 'days
                Dim d = Now().ToLocalTime + TimeSpan.FromDays(mRepeat) 'uses immutable pattern. (ie doesn't modify d)
                actionDate = Left(d.ToString("yyyyMMddHHmmss"), 8) & "000000"
            Case Else


        End Select

        Return actionDate
    End Function
    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' The main entry point for the process
    ''' </summary>
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' Hands the service object to the Service Control Manager; Run blocks until the service
        ' stops.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "Service1"
    End Sub
#Region "Component Designer generated code"

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

#End Region

End Class
