' Stand-in for the program's updater: it does nothing; only its file version is read.
Module updt
    Sub Main()
    End Sub
End Module
