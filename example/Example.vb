Imports Drawing

Module Example
    Sub Main()
        Dim registry As New InnovationRegistry()
        registry.AddInnovation("Drone", "Aerial view of the fire")
        registry.AddInnovation("Thermal camera", "Finds people in smoke")
        Console.WriteLine(registry.ToText())
        Console.WriteLine("Words: " & registry.CountWords() & ", recent: " & registry.GetPercentage() & "%")
        ' BuildRecentAlert writes its result back into the variable it is given, so alert goes in
        ' as Nothing and comes out holding the alert text.
        Dim alert As String = Nothing
        registry.BuildRecentAlert(alert)
        Console.WriteLine(alert)

        ' With a capacity of 2 and one firefighter assigned, GetOpenPositions prints 1.
        Dim station As New Station() With {.StationId = 1, .Location = "North", .Address = "1 Main St", .Capacity = 2}
        station.AssignFirefighter("Ann")
        Console.WriteLine(station.Describe())
        Console.WriteLine("Open positions: " & station.GetOpenPositions())

        Dim tester As New BreathTester() With {.OfficerName = "Kim", .BadgeNumber = "B7"}
        ' RunMaintenance must come before RunCheck. The tests show that RunCheck throws
        ' InvalidOperationException on a tester that is only initialized.
        tester.SubscribeToResults()
        tester.RunMaintenance()
        tester.RunCheck()
        Console.WriteLine(tester.BuildSummary())
        Console.WriteLine(tester.SerializeRecord())
        Console.WriteLine("Risk: " & tester.GetRiskLevel())
    End Sub
End Module
