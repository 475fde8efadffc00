' Runs each part's short example; each example does the host program's part and prints what comes back.
Module Program
    Sub Main(args As String())
        Example001.Run()
        Example002.Run()
        Example003.Run()
        Example004.Run()
        Example005.Run()
        Example006.Run()
        Example007.Run()
        Example008.Run()
        Example009.Run()
        Example010.Run()
    End Sub
End Module
