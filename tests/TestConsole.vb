' Console capture shared by the tests; tests run one at a time because they swap Console.Out.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestConsole
    Public Function Capture(ByVal action As Action) As String
        Dim previous = Console.Out
        Dim writer As New StringWriter()
        Console.SetOut(writer)
        Try
            action()
        Finally
            Console.SetOut(previous)
        End Try
        Return writer.ToString()
    End Function
End Module
