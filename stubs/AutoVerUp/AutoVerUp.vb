' Stand-in for AutoVerUp.exe, the outside updater that EQW_CRX runs from Help → 最新バージョンの確認
' (and at start while 起動時に最新バージョンをチェック is on) and waits for. It shows what it was
' handed (arguments and working folder) and ends with exit code 0 (no update). For a try of the
' other branches the environment variable AUTOVERUP_EXIT sets the exit code (3: an update was
' installed, the program ends).
Module AutoVerUp
    Function Main(args As String()) As Integer
        Dim code As Integer = 0
        Integer.TryParse(Environment.GetEnvironmentVariable("AUTOVERUP_EXIT"), code)
        Console.WriteLine("AutoVerUp stand-in: arguments [" & String.Join(" ", args) & "], folder " &
                          Environment.CurrentDirectory & ", exit code " & code)
        Return code
    End Function
End Module
