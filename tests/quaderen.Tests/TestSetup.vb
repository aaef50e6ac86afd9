' Shared set-up for the tests: the forms run one at a time (they share Module2's fields), from the
' folder that holds the exe and the files it opens by name, as the README's start command does.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestSetup
    Public Sub FromExeFolder()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
    End Sub
End Module
