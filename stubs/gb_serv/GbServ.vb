' Stand-in for the accounting program's exporter gb_SERV.EXE, which this machine lacks.
' Its one argument is a schedule line (entid=p0|...|p45); p4 is the GainBook root.
' p2 is its own folder: igb_pty and igb_pro export its masters from p2\gb_data.txt as !!!-joined
' records; igb_ord imports GainBook\Import\gb_ord\gb_ord.txt, adding its orders to p2\gb_imported.txt.
Module GbServ
    Sub Main(ByVal args() As String)
        Dim mparamline() As String = args(0).Split("=")
        Dim mparams As String() = mparamline(1).Split("|")
        Dim gainbook As String = mparams(4) & "\GainBook\"
        Dim entid As String = mparamline(0).Trim.ToLower
        Select Case entid
            Case "igb_pty", "igb_pro"
                Dim data As String() = IO.File.ReadAllLines(mparams(2) & "\gb_data.txt")
                For Each master In If(entid = "igb_pty", {"gb_pty"}, {"gb_pro", "gb_bch"})
                    Dim records = data.Where(Function(l) l.StartsWith(master & "|")).Select(Function(l) l.Substring(master.Length + 1))
                    IO.File.WriteAllText(gainbook & "Export\" & master & ".txt", Join(records.ToArray, "!!!"))
                Next
            Case "igb_ord"
                Dim orders = IO.File.ReadAllLines(gainbook & "Import\gb_ord\gb_ord.txt").Skip(1)
                IO.File.AppendAllLines(mparams(2) & "\gb_imported.txt", orders)
        End Select
    End Sub
End Module
