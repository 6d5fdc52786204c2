''' <summary>
''' Exercises BreathTester across its check lifecycle, reports and serializers, level statistics and
''' risk rules, console notifications and error paths. Most tests build a tester with officer
''' details and one processed reading through CheckedTester, then compare text captured from
''' Console.Out by Capture. The lifecycle test walks the required order: initialize, maintain,
''' check, clear, reset, with the expected exceptions in between. Printed output is compared
''' exactly, trailing newlines included, so any wording change in BreathTester breaks these
''' assertions.
''' </summary>
Public Class BreathTesterTests

    ''' <summary>
    ''' Builds a tester already in the Checked state with the given single reading as its level. The
    ''' fixed CheckDate lets report tests match the formatted date exactly.
    ''' </summary>
    Private Shared Function CheckedTester(ByVal level As Double) As BreathTester
        Dim tester As New BreathTester() With {.OfficerName = "Kim", .BadgeNumber = "B7", .CheckDate = New DateTime(2026, 3, 4, 5, 6, 7)}
        tester.ProcessReadings(New List(Of Double) From {level})
        Return tester
    End Function

    <Fact>
    Public Sub J15_CheckCycle()
        Dim tester As New BreathTester() With {.OfficerName = "Kim", .BadgeNumber = "B7"}
        Assert.False(tester.IsReady())
        ' Before MarkInitialized and RunMaintenance, the kit check must refuse to run.
        Assert.Throws(Of InvalidOperationException)(Sub() tester.CheckKitOperational())
        tester.MarkInitialized()
        ' Being initialized is not enough: RunCheck still throws until RunMaintenance has run.
        Assert.Throws(Of InvalidOperationException)(Sub() tester.RunCheck())
        tester.RunMaintenance()
        Assert.True(tester.IsReady())
        Assert.Equal("Safety check passed. Proceeding with operation." & Environment.NewLine, Capture(Sub() tester.CheckKitOperational()))
        tester.SubscribeToResults()
        Dim before = DateTime.Now
        Dim output = Capture(Sub() tester.RunCheck())
        ' RunCheck stamps the check date from the clock, so it must fall between the times read
        ' before and after the call.
        Assert.InRange(tester.GetCheckDate(), before, DateTime.Now)
        ' The reading comes from RunCheck itself, so the expected text is chosen from it: at most
        ' 0.08 passes, anything above fails.
        Assert.Equal(If(tester.AlcoholLevel <= 0.08, "Check completed successfully.", "Check failed. Further action required.") & Environment.NewLine, output)
        Assert.Equal("Checked", tester.GetCheckStatus())
        ' ClearCheck reports true when a check was stored, and it rolls Status back to Initialized
        ' and the date to DateTime.MinValue.
        Assert.True(tester.ClearCheck())
        Assert.Equal("Initialized", tester.Status)
        Assert.Equal(DateTime.MinValue, tester.GetCheckDate())
        tester.AppendTimestamp()
        Assert.StartsWith("Initialized ", tester.Status)
        ' With the check cleared, RunSafetyCheck is expected to print an ERROR line.
        Assert.Contains("ERROR: ", Capture(Sub() tester.RunSafetyCheck()))
        Assert.Equal("ERROR: lost" & Environment.NewLine, Capture(Sub() tester.LogError("lost")))
        tester.SimulateReading()
        ' Simulated readings are expected to stay within 0 to 0.15.
        Assert.InRange(tester.AlcoholLevel, 0.0, 0.15)
        Assert.True(tester.HasOfficerDetails())
        ' ResetRecord wipes the officer details and puts Status at Ready, which is different from
        ' ClearCheck's Initialized.
        tester.ResetRecord()
        Assert.False(tester.HasOfficerDetails())
        Assert.Equal("Ready", tester.Status)
    End Sub

    <Fact>
    Public Sub J16_Reports()
        Dim tester = CheckedTester(0.05)
        Assert.Contains("Alcohol Level: 0.05", Capture(Sub() tester.PrintReport()))
        Assert.EndsWith("Status: Checked", tester.BuildSummary())
        Assert.Contains("Date: 2026-03-04 05:06:07", Capture(Sub() tester.PrintCheckReport()))
        Assert.Equal($"Officer: Kim, Badge: B7, Level: {0.05:F2}, Date: 2026-03-04 05:06:07, Status: Checked", tester.BuildStatusText())
        Assert.Equal("B7", XElement.Parse(tester.BuildXmlReport()).Element("BadgeNumber").Value)
        Dim json = JObject.Parse(tester.SerializeRecord())
        ' The level is formatted with the invariant culture so that the "0.05" comparison holds
        ' under any locale.
        Assert.Equal({"Kim", "0.05", "Checked"}, {json("OfficerName").ToString(), CDbl(json("AlcoholLevel")).ToString(Globalization.CultureInfo.InvariantCulture), json("Status").ToString()})
        Dim file = Path.GetTempFileName()
        tester.WriteReportFile(file, New List(Of String) From {tester.BuildSummary()})
        ' The report file holds a fixed header line followed by the given lines, in order.
        Assert.Equal({"Officer, Badge, Alcohol Level, Date, Status", tester.BuildSummary()}, IO.File.ReadAllLines(file))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub J17_ShowDetailsOpensTheMessageBox()
        Dim tester = CheckedTester(0.05)
        Dim caption As String = Nothing
        ' ShowDetails blocks in a modal box. This WinForms timer ticks on that box's message loop
        ' every 200 ms, records the first open form's caption and closes the form, which lets
        ' ShowDetails return.
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault()
                                   If box IsNot Nothing Then
                                       caption = box.Text
                                       timer.Stop()
                                       box.Close()
                                   End If
                               End Sub
        timer.Start()
        tester.ShowDetails()
        Assert.Equal("Check Details", caption)
    End Sub

    <Fact>
    Public Sub J18_LevelStatisticsAndRules()
        Dim tester = CheckedTester(0.05)
        Dim levels As New List(Of Double) From {0.02, 0.04, 0.04, 0.1}
        ' (0.02 + 0.04 + 0.04 + 0.1) / 4 = 0.05, compared to 10 decimal places.
        Assert.Equal(0.05, tester.CalculateAverage(levels), 10)
        Assert.Equal($"Average Level: {0.05:F2}, Max Level: {0.1:F2}, Min Level: {0.02:F2}", tester.SummarizeLevels(levels))
        Assert.Equal(0.1, tester.GetMaxLevel(levels))
        ' The mean of 0.02 and 0.04 is 0.03, and the squared deviations sum to 0.0002. The
        ' expected 0.0001 shows division by the count (2), not by count minus one.
        Assert.Equal(0.0001, tester.CalculateVariance(New List(Of Double) From {0.02, 0.04}), 10)
        ' 0.04 occurs twice, so it is the most common level.
        Assert.Equal(0.04, tester.GetMostCommonLevel(levels))
        Dim stats = tester.GetStatisticsObject(levels)
        Assert.Equal({0.05, 0.1, 0.02}, {Math.Round(stats.Average, 10), stats.Maximum, stats.Minimum})
        ' The tuple is a range whose boundary value 0.08 counts as inside, so only the readings
        ' outside it, 0.01 and 0.09, are kept.
        Assert.Equal({0.01, 0.09}, tester.FilterReadings(New List(Of Double) From {0.01, 0.05, 0.08, 0.09}, Tuple.Create(0.02, 0.08)))
        Assert.True(tester.IsValidReading((0.15).ToString()))
        ' The level 0.05 from CheckedTester falls in the Moderate band.
        Assert.Equal("Moderate Risk", tester.GetRiskLevel())
        ' A level of 0.05 exceeds the limit 0.04.
        Assert.True(tester.ExceedsLimit(0.04))
        Assert.True(tester.IsBelowLimit())
        Assert.EndsWith("Alcohol levels are within safe limits.", tester.SummarizeHistory(levels))
        Assert.InRange(tester.EstimateFailureRate(0.08), 0.4, 0.53)
        ' The mean of 1 and 2 ticks is 1.5. The expected 2 ticks shows the result is not truncated
        ' to 1.
        Assert.Equal(TimeSpan.FromTicks(2), tester.AverageDuration(New List(Of TimeSpan) From {TimeSpan.FromTicks(1), TimeSpan.FromTicks(2)}))
        ' One '=' is drawn per hundredth of a level, so 0.06 gives six marks and 6%.
        Assert.Contains(": ====== (6%)", Capture(Sub() tester.PrintLevelChart(New List(Of Double) From {0.06})))
        Assert.Equal({"Maintenance not required.", "Schedule maintenance in the next month.", "Immediate maintenance required."},
                     {tester.GetMaintenanceMessage(49), tester.GetMaintenanceMessage(50), tester.GetMaintenanceMessage(100)})
        ' The tester counts as due for calibration exactly when today is day 30 of the month.
        Assert.Equal(DateTime.Now.Day = 30, tester.IsDueForCalibration())
        ' DetectMalfunction is random, so 200 calls only have to return true between 1 and 60
        ' times.
        Assert.Contains(Enumerable.Range(0, 200).Count(Function(i) tester.DetectMalfunction()), Enumerable.Range(1, 60))
        Assert.True(Guid.TryParse(tester.NewCheckId(), Nothing))
    End Sub

    <Fact>
    Public Sub J19_NotificationsAndBatches()
        ' No CheckedTester here, because ProcessReadings is the call under test.
        Dim tester As New BreathTester() With {.OfficerName = "Kim", .BadgeNumber = "B7"}
        Dim output = Capture(Sub() tester.ProcessReadings(New List(Of Double) From {0.03, 0.12}))
        ' Splitting on the INSERT text yields one more piece than there are matches, so the
        ' expected 2 means one insert for each reading.
        Assert.Equal(2, output.Split({"Executing SQL: INSERT INTO CheckResults"}, StringSplitOptions.None).Length - 1)
        Assert.Contains($"Sending email to supervisor@agency.example with subject 'Check Completed' and body 'Check result: {0.12}'.", output)
        Assert.Contains("Sending SMS to 555: Check Summary - Officer: Kim", Capture(Sub() tester.SendSms("555")))
        Assert.Contains("Sending email to stakeholder@agency.example with subject 'Check Alert' and body '" & tester.SerializeRecord() & "'.",
                        Capture(Sub() tester.NotifyByChannel("EMAIL")))
        Assert.Contains("Sending SMS to 1234567890", Capture(Sub() tester.NotifyByChannel("sms")))
        Assert.Equal("Unknown notification type. No action taken." & Environment.NewLine, Capture(Sub() tester.NotifyByChannel("fax")))
        ' The current level is the last processed reading, 0.12. A threshold of 0.08 lies below it
        ' and triggers a warning.
        Assert.StartsWith("WARNING: Alcohol level", Capture(Sub() tester.WarnIfOverThreshold(0.08)))
        ' A threshold equal to the level stays silent, so only a level strictly above the
        ' threshold warns.
        Assert.Equal("", Capture(Sub() tester.WarnIfOverThreshold(0.12)))
        Assert.Contains("Sending email to alert@agency.example with subject 'Threshold Alert'", Capture(Sub() tester.AlertOverThreshold(0.08)))
        Assert.Equal("", Capture(Sub() tester.AlertOverThreshold(0.12)))
        Assert.True(tester.SaveToDatabase())
        Assert.Contains("- Lee", Capture(Sub() tester.RunTraining(New List(Of String) From {"Lee"})))
        Assert.Equal("Device integrity validated successfully." & Environment.NewLine, Capture(Sub() tester.VerifyIntegrity()))
        Assert.Equal(3, tester.GetHistory().Count)
    End Sub

    <Fact>
    Public Sub Rules_ErrorPathsAndBoundaries()
        Dim tester As New BreathTester()
        ' A fresh tester has no stored check, so ClearCheck returns false.
        Assert.False(tester.ClearCheck())
        Assert.Throws(Of InvalidOperationException)(Sub() tester.PrintReport())
        ' Averaging an empty list throws instead of dividing by zero.
        Assert.Throws(Of ArgumentException)(Sub() tester.CalculateAverage(New List(Of Double)))
        Assert.Throws(Of ArgumentException)(Sub() tester.WriteReportFile("", New List(Of String)))
        Assert.Throws(Of ArgumentException)(Sub() tester.SendEmail("", "s", "b"))
        Assert.Throws(Of ArgumentException)(Sub() tester.SendSms(" "))
        Assert.Equal({"No data available for analysis.", "No historical data available."}, {tester.SummarizeLevels(Nothing), tester.SummarizeHistory(New List(Of Double))})
        ' Without data, GetStatisticsObject returns a bare Object rather than a statistics record.
        Assert.Equal(GetType(Object), tester.GetStatisticsObject(Nothing).GetType())
        Assert.False(tester.IsValidReading("abc"))
        ' Negative readings are rejected, like text that is not a number.
        Assert.False(tester.IsValidReading((-0.01).ToString()))
        Dim risks As New List(Of String)
        ' Walks the risk bands at their lower edges: 0 gives no risk, 0.01 low, 0.05 moderate and
        ' 0.08 high.
        For Each level In {0.0, 0.01, 0.05, 0.08}
            tester.AlcoholLevel = level
            risks.Add(tester.GetRiskLevel())
        Next
        Assert.Equal({"No Risk", "Low Risk", "Moderate Risk", "High Risk"}, risks)
        ' The level is now 0.08, and it does not exceed a limit of 0.08 because the comparison is
        ' strict, yet IsBelowLimit still holds.
        Assert.False(tester.ExceedsLimit(0.08))
        Assert.True(tester.IsBelowLimit())
        tester.AlcoholLevel = -0.01
        ' A negative level makes ExceedsLimit throw instead of answering.
        Assert.Throws(Of InvalidOperationException)(Sub() tester.ExceedsLimit(0.08))
    End Sub

End Class
