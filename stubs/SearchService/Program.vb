' Stands in for the image search web service: starts SearchServer.
' mono SearchService.exe <image folder> <port> [keys file]
' The keys file (default keys.txt beside this program) has one "<account key> <searches left>" a line.
Module Program
    Sub Main(ByVal args() As String)
        Dim keysFile As String = If(args.Length > 2, args(2), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "keys.txt"))
        Dim balance As New Dictionary(Of String, Integer)
        For Each line As String In IO.File.ReadAllLines(keysFile)
            Dim kv() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If kv.Length = 2 Then balance(kv(0)) = CInt(kv(1))
        Next
        Dim server As New SearchServer
        server.Start(CInt(args(1)), args(0), balance)
        Console.WriteLine("Image search stand-in on http://127.0.0.1:{0}/Bing/Search/ for {1}", args(1), args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
