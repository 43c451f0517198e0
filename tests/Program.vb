''' <summary>
''' Plays the user of Exit in a child process, since Exit ends the whole process: prints "shown"
''' once the main window is up, then clicks Project > Exit ("menu") or the Exit button ("button").
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        Run(Sub(Main)
                Console.WriteLine("shown")
                If Args(0) = "menu" Then ClickMenu(Main, "Project", "Exit") Else Press(Main, "btnExit")
            End Sub)
        ' Reached only when the program did not end
        Environment.Exit(3)
    End Sub
End Module
