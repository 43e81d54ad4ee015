' Stand-in for the page that hosts the plug-in: starts the application in a window of WIDTH × HEIGHT (800 × 300
' when none is given), prints the screen, then takes click, scroll and wait from standard input, one a line.
Imports Silverlight

Module Program
    Sub Main(ByVal args As String())
        Dim host As New Plugin(New SilverlightApplication1.App(), If(args.Length > 1, CDbl(args(0)), 800), If(args.Length > 1, CDbl(args(1)), 300))
        Console.WriteLine(host.Screen())
        Dim line = Console.ReadLine()
        Do Until line Is Nothing
            Dim command = line.Trim().Split(" "c, 2)
            Select Case command(0)
                Case "click"
                    If Not host.Click(command(1)) Then Console.WriteLine("no """ & command(1) & """ on screen")
                Case "scroll"
                    host.Scroll(CDbl(command(1)))
                Case "wait"
                    host.Wait(CInt(command(1)))
            End Select
            Console.WriteLine(host.Screen())
            line = Console.ReadLine()
        Loop
    End Sub
End Module
