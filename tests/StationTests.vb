''' <summary>
''' Exercises Station: staffing against Capacity, the events raised when staff are assigned and
''' alarms are raised, a long run of console announcements, calculations on caller-supplied data,
''' random simulations and boundary rules. Each test starts from NewStation, so the station's
''' location and address are known in the printed text. Console output is collected with Capture and
''' searched for fixed fragments. Random methods are checked only for shape or range, never for
''' exact values.
''' </summary>
Public Class StationTests

    ''' <summary>
    ''' Capacity defaults to 2, and the rules test passes 0 to hit the full-station paths.
    ''' </summary>
    Private Shared Function NewStation(Optional capacity As Integer = 2) As Station
        Return New Station() With {.StationId = 5, .Location = "North", .Address = "1 Main St", .Capacity = capacity}
    End Function

    <Fact>
    Public Sub J11_StaffingAndAlarms()
        Dim station = NewStation()
        Dim notified As New List(Of String)()
        Dim alarms = 0
        AddHandler station.Notified, Sub(name) notified.Add(name)
        ' Counts how many times FireAlarmRaised fires, so the single RaiseFireAlarm call must
        ' raise it exactly once.
        AddHandler station.FireAlarmRaised, Sub(sender, e) alarms += 1
        station.AssignFirefighter("Ann")
        station.AssignFirefighter("Bob")
        ' Two assignments fill a capacity of 2.
        Assert.True(station.IsAtCapacity())
        station.ReleaseFirefighter("Bob")
        Assert.Equal(1, station.GetFirefighterCount())
        Assert.Equal(1, station.GetOpenPositions())
        station.UpdateAddress("2 Side St")
        ' Describe shows the updated address and the count left after the release.
        Assert.Equal("Station ID: 5, Name: North, Address: 2 Side St, Capacity: 2, Firefighters: 1", station.Describe())
        Assert.Equal("Fire alarm raised at North" & Environment.NewLine, Capture(Sub() station.RaiseFireAlarm()))
        ' Notified fires once per assignment: Bob stays in the list after his release, and the
        ' alarm adds no names.
        Assert.Equal({"Ann", "Bob"}, notified)
        Assert.Equal(1, alarms)
    End Sub

    <Fact>
    Public Sub J12_PrintsAnnouncementsAndLogs()
        Dim station = NewStation()
        Dim names As New List(Of String) From {"Ann", "Bob"}
        Dim day As New DateTime(2026, 3, 4)
        Dim output = Capture(Sub()
                                 station.RespondToEmergency("fire")
                                 station.ConductFireDrill()
                                 station.ArrangeTraining()
                                 station.LogIncident("smoke")
                                 station.NotifyCommunity("drill")
                                 station.ScheduleMaintenance("Ladder", day)
                                 station.LogAlert("gas")
                                 station.PrintDrillParticipants()
                                 station.PrintIncidentReport(3, 2026)
                                 station.AnnounceCommunityEvent("Open day", day)
                                 station.PrintTrainingSchedule(names)
                                 station.PrintIncidentSummary(names)
                                 station.RunOutreachProgram("Schools")
                                 station.SendCriticalEmail("flood", "chief@example.org")
                                 station.AssignShifts(New Dictionary(Of String, String) From {{"Ann", "Night"}})
                                 station.LogActivity("Pump", day, "check")
                                 station.OrganizeTrainingEvent("CPR", names)
                                 station.EscalateIncident(9, "spreading")
                                 station.CollectFeedback("CPR", names)
                                 station.PublishPressRelease("New truck", day)
                                 station.FileIncidentReport("Fire", "Kitchen", "Elm St", "Ann")
                                 station.LaunchCampaign("Smoke alarms", "Families", names)
                                 station.PrintFinancialReport(New List(Of Decimal) From {1.5D, 2D}, "May")
                                 station.LogIntegration("radio", "dispatch")
                                 station.ImplementGreenPractices(names)
                             End Sub)
        ' Each fragment only has to appear somewhere in the combined output. The expenses line is
        ' the sum 1.5 + 2 = 3.50.
        For Each expected In {"Responding to fire at 1 Main St", "Conducting a fire drill at North", "Logging incident: smoke",
                              $"Scheduling maintenance for Ladder on {day.ToShortDateString()}", "ALERT: gas", "- Jane Smith",
                              "Incident Report for 3/2026:", "Sending email to chief@example.org", "Firefighter: Ann, Shift: Night",
                              "Incident ID: 9 has been escalated. Reason: spreading", "Reported By: Ann", "Target Audience: Families",
                              $"Total Expenses: ${3.5D:F2}", "Integrating radio for: dispatch.", "Implementing the following green practices:"}
            Assert.Contains(expected, output)
        Next
    End Sub

    <Fact>
    Public Sub J13_ComputesOnCallerData()
        Dim station = NewStation()
        Dim times As New List(Of TimeSpan) From {TimeSpan.FromMinutes(3), TimeSpan.FromMinutes(9), TimeSpan.FromMinutes(6)}
        ' (3 + 9 + 6) / 3 = 6 minutes.
        Assert.Equal(TimeSpan.FromMinutes(6), station.CalculateAverageResponseTime(times))
        Assert.Equal(TimeSpan.FromMinutes(9), station.GetLongestResponseTime(times))
        Assert.Equal(4.5D, station.GetTotalExpenses(New List(Of Decimal) From {1.5D, 3D}))
        Assert.Equal(2, station.CountOccurrences(New List(Of String) From {"a", "b", "a"})("a"))
        ' A score of 75 is enough, and 74 is listed as needing training.
        Assert.Equal({"Training needed for: Bob"}, station.GetTrainingNeeds(New Dictionary(Of String, Integer) From {{"Ann", 75}, {"Bob", 74}}))
        ' The budget verdict follows the colon in the printed line. A single item of 10 is judged
        ' Needs Improvement.
        Assert.Equal("Needs Improvement", Capture(Sub() station.EvaluateBudgetHealth(New Dictionary(Of String, Decimal) From {{"Fuel", 10D}})).Split(":"c)(1).Trim())
        ' The mean before, (60 + 70) / 2 = 65, subtracted from the mean after, 80, gives 15.
        Assert.Equal(15.0, station.CalculateTrainingEffectiveness(New List(Of Integer) From {60, 70}, New List(Of Integer) From {80}))
        Dim requested As New Dictionary(Of String, Integer) From {{"Hose", 4}}
        Assert.Equal(4, station.AllocateResources(New List(Of String) From {"Hose", "Hose"}, requested)("Hose"))
        ' AllocateResources draws down the caller's dictionary, so the requested count for Hose
        ' ends at 0.
        Assert.Equal(0, requested("Hose"))
        ' After index 2 of three names, the rotation wraps to index 0.
        Assert.Equal("a", station.GetNextInRotation(New List(Of String) From {"a", "b", "c"}, 2))
        Dim schedule As New Dictionary(Of String, List(Of DateTime)) From {{"Ann", New List(Of DateTime) From {DateTime.Now}}, {"Bob", New List(Of DateTime) From {DateTime.Now.AddDays(1)}}}
        Assert.True(station.HasTrainingToday("Ann", schedule))
        Assert.False(station.HasTrainingToday("Bob", schedule))
        ' A name missing from the schedule gives false rather than an error.
        Assert.False(station.HasTrainingToday("Cid", schedule))
        Assert.True(station.GetFlagValue("on", New Dictionary(Of String, Boolean) From {{"on", True}}))
        Assert.True(station.IsSeverityCritical("Severe"))
        ' Lowercase "critical" does not count as critical.
        Assert.False(station.IsSeverityCritical("critical"))
        Assert.Equal("second", station.GetLatestIncidentReport(New List(Of String) From {"first", "second"}))
        ' Line endings are normalized to vbCrLf so the expected text holds on any platform.
        Assert.Equal("Detailed Incident Report" & vbCrLf & "Incidents:" & vbCrLf & "- Fire" & vbCrLf & "Statistics:" & vbCrLf & "Calls: 3" & vbCrLf,
                     station.BuildDetailedReport(New List(Of String) From {"Fire"}, New Dictionary(Of String, Integer) From {{"Calls", 3}}).Replace(Environment.NewLine, vbCrLf))
        Dim dates As New List(Of DateTime) From {New DateTime(2026, 3, 1), New DateTime(2026, 3, 31), New DateTime(2025, 3, 5), New DateTime(2026, 4, 1)}
        ' The first and last day of the target month both count. The same month in another year
        ' and the first day of the next month do not.
        Assert.Equal(2, station.GetOutreachCount(dates, 3, 2026))
    End Sub

    <Fact>
    Public Sub J14_RandomSimulationsAndMonthlyReport()
        Dim station = NewStation()
        Dim names As New List(Of String) From {"Ann", "Bob", "Cid"}
        Assert.Contains("Emergency response to fire: ", Capture(Sub() station.SimulateEmergencyResponse("fire")))
        Assert.Equal(names, station.AssignRandomStatuses(names).Keys)
        ' Every audited name is expected to be marked Compliant once.
        Assert.Equal(3, Capture(Sub() station.AuditSafety(names)).Split({"Compliant"}, StringSplitOptions.None).Length - 1)
        Assert.InRange(station.SimulateResponseTime("Elm St").TotalMinutes, 1, 14)
        ' Confirmed volunteers must come from the given names, though not all need be confirmed.
        Assert.Subset(New HashSet(Of String)(names), New HashSet(Of String)(station.ConfirmVolunteers("CPR", names)))
        Assert.All(station.CheckEquipmentStatus(names).Values, Sub(s) Assert.Contains(s, {"Operational", "Needs Maintenance"}))
        ' The monthly report is expected to carry the fixed count of 50.
        Assert.Equal("Emergency responses in the last month: 50", station.GetMonthlyReportAsync().Result)
    End Sub

    <Fact>
    Public Sub Rules_CapacityReleaseAddressAndEmptyLists()
        Dim station = NewStation(0)
        ' With a capacity of 0, assignment is refused with a message rather than an exception.
        Assert.Equal("Cannot assign Ann. Capacity reached." & Environment.NewLine, Capture(Sub() station.AssignFirefighter("Ann")))
        Assert.Equal("No firefighters to release." & Environment.NewLine, Capture(Sub() station.ReleaseFirefighter("Ann")))
        Assert.Equal(0, station.GetFirefighterCount())
        Assert.Throws(Of ArgumentException)(Sub() station.UpdateAddress(" "))
        ' The rejected blank address leaves the previous one in place.
        Assert.Equal("1 Main St", station.Address)
        ' Empty time lists give TimeSpan.Zero instead of failing.
        Assert.Equal(TimeSpan.Zero, station.CalculateAverageResponseTime(New List(Of TimeSpan)))
        Assert.Equal(TimeSpan.Zero, station.GetLongestResponseTime(New List(Of TimeSpan)))
        Assert.Equal("", station.GetNextInRotation(New List(Of String), 0))
        Assert.Equal("No incident reports available.", station.GetLatestIncidentReport(New List(Of String)))
        ' An empty before-training list throws, since it has no mean to compare against.
        Assert.Throws(Of InvalidOperationException)(Sub() station.CalculateTrainingEffectiveness(New List(Of Integer), New List(Of Integer) From {1}))
    End Sub

End Class
