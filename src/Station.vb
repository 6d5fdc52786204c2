''' <summary>
''' Models a fire station: its ID, name (held in Location), address, and a firefighter headcount
''' checked against Capacity. FirefighterCount is the shared state. AssignFirefighter and
''' ReleaseFirefighter change it, and IsAtCapacity, GetOpenPositions, GetFirefighterCount and
''' Describe read it. Capacity should be set before any assignment, because its default of zero
''' makes every assignment fail. Most other members either write fixed or interpolated text to the
''' console or compute results only from the collections passed in. Several build a new Random on
''' each call, so their results vary from run to run.
''' </summary>
Public NotInheritable Class Station
    Public Property StationId As Integer
    Public Property Location As String
    Public Property Address As String
    Public Property Capacity As Integer
    Public Property FirefighterCount As Integer ' Represents the current number of firefighters assigned

    ' Event declarations
    Public Event FireAlarmRaised As AlarmHandler ' Fire alarm raised
    ''' <summary>
    ''' Raised only by AssignFirefighter, and only after a successful assignment. It carries just
    ''' the firefighter's name, not the station.
    ''' </summary>
    Public Event Notified As MessageHandler ' Firefighter assigned

    Public Delegate Sub MessageHandler(message As String)
    ''' <summary>
    ''' Uses the standard (sender, EventArgs) shape, so handlers get the station itself as sender.
    ''' </summary>
    Public Delegate Sub AlarmHandler(sender As Object, e As EventArgs)

    ' Method to raise the FireAlarmRaised event
    Public Sub RaiseFireAlarm()
        ' The console line is written before handlers run. If no handler is attached, RaiseEvent
        ' does nothing and only this line appears.
        Console.WriteLine("Fire alarm raised at " & Location)
        RaiseEvent FireAlarmRaised(Me, EventArgs.Empty)
    End Sub

    ' Method to raise the Notified event
    Public Sub AssignFirefighter(firefighterName As String) ' Firefighter assigned
        ' The assignment is accepted only while the count is strictly below Capacity. For example,
        ' with Capacity 2 and a count of 1, the count becomes 2, and the next call is refused with
        ' no event raised.
        If FirefighterCount < Capacity Then
            FirefighterCount += 1
            Console.WriteLine("Firefighter " & firefighterName & " assigned to " & Location)
            RaiseEvent Notified(firefighterName)
        Else
            Console.WriteLine("Cannot assign " & firefighterName & ". Capacity reached.")
        End If
    End Sub

    Public Sub RespondToEmergency(emergency As String)
        Console.WriteLine("Responding to " & emergency & " at " & Address)
    End Sub

    Public Sub ReleaseFirefighter(firefighterName As String)
        ' The guard keeps the count from going below zero. The name is only used in the message
        ' and is not checked against earlier assignments, and no event is raised.
        If FirefighterCount > 0 Then

            FirefighterCount -= 1
            Console.WriteLine($"Firefighter {firefighterName} released from {Location}")
        Else
            Console.WriteLine("No firefighters to release.")
        End If
    End Sub

    Public Function IsAtCapacity() As Boolean
        ' Uses >= rather than =, so this stays true if FirefighterCount was set above Capacity
        ' through its public setter.
        Return FirefighterCount >= Capacity
    End Function

    Public Function GetFirefighterCount() As Integer
        Return FirefighterCount
    End Function

    Public Function Describe() As String
        Return $"Station ID: {StationId}, Name: {Location}, Address: {Address}, Capacity: {Capacity}, Firefighters: {FirefighterCount}"
    End Function

    Public Function GetOpenPositions() As Integer
        ' The result is not clamped. It goes negative when FirefighterCount has been set above
        ' Capacity directly, e.g. Capacity 5 with count 7 gives -2.
        Return Capacity - FirefighterCount
    End Function

    Public Sub ConductFireDrill()
        Console.WriteLine("Conducting a fire drill at " & Location)
    End Sub

    Public Sub ArrangeTraining()
        Console.WriteLine("Arranging training for firefighters at " & Location)
    End Sub

    Public Sub LogIncident(incident As String)
        Console.WriteLine("Logging incident: " & incident)
    End Sub

    Public Sub NotifyCommunity(message As String)
        Console.WriteLine("Notifying community: " & message)
    End Sub

    Public Sub ScheduleMaintenance(equipment As String, maintenanceDate As DateTime)
        ' ToShortDateString formats the date with the current culture, and the time of day is
        ' dropped.
        Dim message = $"Scheduling maintenance for {equipment} on {maintenanceDate.ToShortDateString()}"
        Console.WriteLine(message)
    End Sub

    Public Async Function GetMonthlyReportAsync() As Task(Of String)
        ' Simulating an asynchronous task
        Await Task.Delay(1000)
        Dim report = "Emergency responses in the last month: 50"
        Console.WriteLine(report)
        Return report
    End Function

    Public Sub LogAlert(message As String)
        ' Uses local time in 24-hour format, so entries sort correctly as text.
        Dim timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Dim alert = $"[{timestamp}] ALERT: {message}"
        Console.WriteLine(alert)
    End Sub

    Public Function CalculateAverageResponseTime(responseTimes As List(Of TimeSpan)) As TimeSpan
        ' An empty list returns zero here instead of dividing by zero.
        If responseTimes.Count = 0 Then Return TimeSpan.Zero

        ' The ticks are summed, then divided with VB's / operator, which yields a Double. CLng
        ' then rounds to the nearest whole tick, with ties going to the even value. For example, 1
        ' tick and 2 ticks sum to 3, 3 / 2 = 1.5, and the result is 2 ticks.
        Return TimeSpan.FromTicks(CLng(responseTimes.Aggregate(TimeSpan.Zero, Function(a, b) a.Add(b)).Ticks / responseTimes.Count))
    End Function

    Public Sub UpdateAddress(newAddress As String)
        ' Null, empty and whitespace-only values are rejected before assignment, so Address is
        ' left unchanged when the exception is thrown.
        If String.IsNullOrWhiteSpace(newAddress) Then
            Throw New ArgumentException("Address cannot be empty.")
        End If

        Address = newAddress
        Console.WriteLine($"Address updated to: {Address}")
    End Sub

    Public Function GetParticipants() As List(Of String)
        ' A new list is built on each call, so callers can modify the result without affecting
        ' later calls.
        Return New List(Of String) From {"John Doe", "Jane Smith", "Emily Johnson"}
    End Function

    Public Sub PrintDrillParticipants()

        Dim participants = GetParticipants()
        Console.WriteLine("Conducting fire drill with the following participants:")
        For Each participant In participants
            Console.WriteLine($"- {participant}")
        Next

    End Sub

    Public Function HasTrainingToday(request As String, schedule As Dictionary(Of String, List(Of DateTime))) As Boolean
        Dim datenow As DateTime = DateTime.Now

        If schedule.ContainsKey(request) Then
            For Each scheduled In schedule(request)
                ' Only the calendar dates are compared, so any time on today's local date counts.
                ' A missing key or an empty list falls through to False.
                If scheduled.Date = datenow.Date Then
                    Return True
                End If
            Next
        End If


        Return False

    End Function

    Public Sub PrintIncidentReport(month As Integer, year As Integer)
        ' Month and year are inserted exactly as given, without range checks. The three incident
        ' lines are fixed and do not depend on them.
        Dim report = $"Incident Report for {month}/{year}:"
        report += vbCrLf & "1. Fire in downtown area"
        report += vbCrLf & "2. Rescue operation at river"
        report += vbCrLf & "3. False alarm at station"
        Console.WriteLine(report)
    End Sub

    Public Sub AnnounceCommunityEvent(eventName As String, eventDate As DateTime)
        Dim announcement = $"We are hosting '{eventName}' on {eventDate.ToShortDateString()}. Join us!"
        Console.WriteLine("Notifying community: " & announcement)
    End Sub

    Public Function GetNextInRotation(rotation As List(Of String), currentIndex As Integer) As String
        ' An empty rotation returns an empty string here, which also avoids Mod by zero.
        If rotation.Count = 0 Then Return String.Empty

        ' The index wraps to the start. With 3 entries and currentIndex 2, (2 + 1) Mod 3 = 0 gives
        ' the first entry.
        Dim index As Integer = (currentIndex + 1) Mod rotation.Count
        Return rotation(index)
    End Function

    Public Sub SimulateEmergencyResponse(emergency As String)
        Dim outcomes As String() = {"Successful rescue", "Minor injuries reported", "Equipment malfunction", "False alarm"}
        Dim rand = New Random()
        ' Next(Length) returns 0 to Length - 1, so each of the four outcomes can be picked.
        Dim outcome = outcomes(rand.Next(outcomes.Length))

        Console.WriteLine($"Emergency response to {emergency}: {outcome}")
    End Sub

    Public Function GetOutreachCount(dates As List(Of DateTime), month As Integer, year As Integer) As Integer
        ' Both month and year must match. A March date from another year is not counted.
        Dim count As Integer = dates.Where(Function(d) d.Month = month AndAlso d.Year = year).Count()

        Return count
    End Function

    Public Sub PrintTrainingSchedule(schedule As List(Of String))
        Console.WriteLine("Creating training schedule:")
        For Each training In schedule
            Console.WriteLine($"- {training}")
        Next
    End Sub

    Public Function GetFlagValue(request As String, flags As Dictionary(Of String, Boolean)) As Boolean
        ' A missing key and a key stored as False both return False, so callers cannot tell the
        ' two apart.
        If Not flags.ContainsKey(request) Then Return False

        Return flags(request)
    End Function

    Public Sub PrintIncidentSummary(incidents As List(Of String))
        Console.WriteLine("Incident Summary Report:")
        For Each incident In incidents
            Console.WriteLine($"- {incident}")
        Next
    End Sub

    Public Function GetLongestResponseTime(responseTimes As List(Of TimeSpan)) As TimeSpan
        ' An empty list returns zero here. Calling First on an empty sequence would throw.
        If responseTimes.Count = 0 Then Return TimeSpan.Zero

        ' Sorting in descending order puts the largest duration first. Equal durations give the
        ' same result whichever one is picked.
        Return responseTimes.OrderByDescending(Function(a) a).First() ' Return the longest response time
    End Function

    Public Sub RunOutreachProgram(programName As String)

        Console.WriteLine($"Conducting outreach program: {programName}")
        Dim feedback = "Community feedback collected successfully."
        Console.WriteLine(feedback)

    End Sub

    Public Sub SendCriticalEmail(incident As String, recipient As String)
        Dim subject = "Critical Incident Alert"
        Dim body = $"A critical incident has occurred: {incident}. Immediate action required."
        Console.WriteLine($"Sending email to {recipient} with subject '{subject}'.")
        Console.WriteLine($"Email body: {body}")
    End Sub

    Public Function GetTotalExpenses(expenses As List(Of Decimal)) As Decimal
        ' An empty list sums to zero.
        Return expenses.Sum()
    End Function

    Public Sub AssignShifts(shifts As Dictionary(Of String, String))
        Console.WriteLine("Assigning shifts:")
        ' Lines are printed in the dictionary's enumeration order, one per key.
        For Each shift In shifts
            Console.WriteLine($"Firefighter: {shift.Key}, Shift: {shift.Value}")
        Next
    End Sub


    Public Function IsSeverityCritical(severity As String) As Boolean

        ' HashSet(Of String) compares with the default case-sensitive comparer, so "critical" or
        ' "SEVERE" returns False.
        Dim criticalLevels = New HashSet(Of String) From {"Critical", "Severe"}
        Return criticalLevels.Contains(severity)

    End Function

    Public Sub LogActivity(itemId As String, scheduledDate As Date, action As String)
        ' DateTime.Now uses the culture's default full format, while the scheduled date uses the
        ' short date only.
        Dim entry = $"{DateTime.Now}: {itemId} - {action} performed on {scheduledDate.ToShortDateString()}"
        Console.WriteLine(entry)
    End Sub

    Public Function GetLatestIncidentReport(incidentReports As List(Of String)) As String
        ' An empty list returns a placeholder message. Otherwise the last element is treated as
        ' the latest, so callers must add reports in chronological order.
        If incidentReports.Count = 0 Then
            Return "No incident reports available."
        Else
            Return incidentReports.Last()
        End If
    End Function

    Public Function AssignRandomStatuses(resources As List(Of String)) As Dictionary(Of String, Boolean)
        Dim statuses As New Dictionary(Of String, Boolean)()
        Dim random = New Random()
        For Each resource In resources
            ' Next(0, 2) returns 0 or 1, giving roughly even odds. A duplicate resource name
            ' overwrites the earlier entry, so the dictionary can have fewer entries than the
            ' input list.
            statuses(resource) = random.Next(0, 2) = 1 ' Random true/false
        Next
        Return statuses
    End Function

    Public Function BuildDetailedReport(incidents As List(Of String), stats As Dictionary(Of String, Integer)) As String
        ' The incidents section always comes before the statistics section, and each AppendLine
        ' ends with Environment.NewLine. Empty inputs still produce both headers.
        Dim report As New Text.StringBuilder()
        report.AppendLine("Detailed Incident Report")
        report.AppendLine("Incidents:")
        For Each incident In incidents
            report.AppendLine($"- {incident}")
        Next
        report.AppendLine("Statistics:")
        For Each stat In stats
            report.AppendLine($"{stat.Key}: {stat.Value}")
        Next
        Return report.ToString()
    End Function

    Public Sub OrganizeTrainingEvent(eventName As String, participants As List(Of String))
        Console.WriteLine($"Organizing community training event: {eventName}")
        Console.WriteLine("Participants:")
        For Each participant In participants
            Console.WriteLine($"- {participant}")
        Next
    End Sub

    Public Sub EscalateIncident(incidentId As Integer, reason As String)
        Console.WriteLine($"Incident ID: {incidentId} has been escalated. Reason: {reason}")
    End Sub

    Public Sub CollectFeedback(eventName As String, feedbackList As List(Of String))
        Console.WriteLine($"Gathering feedback for event: {eventName}")
        For Each feedback In feedbackList
            Console.WriteLine($"Feedback: {feedback}")
        Next
    End Sub

    Public Function GetTrainingNeeds(scores As Dictionary(Of String, Integer)) As List(Of String)
        Dim result As New List(Of String)()
        For Each score In scores
            ' The threshold is strictly below 75, so a score of 74 is listed and 75 is not.
            If score.Value < 75 Then ' Example threshold for training
                result.Add($"Training needed for: {score.Key}")
            End If
        Next

        Return result
    End Function

    Public Sub AuditSafety(items As List(Of String))
        Console.WriteLine("Conducting safety audit...")
        Dim results As List(Of String) = New List(Of String)
        Dim random = New Random()
        ' All results are gathered before printing, so the whole "Audit Results" block appears
        ' after the loop. Here a 1 means Compliant.
        For Each item In items

            Dim status As String
            If random.Next(0, 2) = 1 Then
                status = "Compliant"
            Else
                status = "Non-Compliant"
            End If
            results.Add($"{item}: {status}")
        Next

        Console.WriteLine("Audit Results:")
        For Each result In results
            Console.WriteLine(result)
        Next
    End Sub

    Public Function SimulateResponseTime(location As String) As TimeSpan
        Dim random = New Random()
        ' The upper bound of Next is exclusive, so the time is a whole number of minutes from 1 to
        ' 14.
        Dim responseTime = TimeSpan.FromMinutes(random.Next(1, 15))
        Console.WriteLine($"Simulated response time for {location}: {responseTime.TotalMinutes} minutes")
        Return responseTime
    End Function

    Public Function CountOccurrences(items As List(Of String)) As Dictionary(Of String, Integer)
        Dim counts = New Dictionary(Of String, Integer)()
        ' Keys are case-sensitive. For example, {"a", "b", "a"} gives a: 2 and b: 1.
        For Each item In items
            If counts.ContainsKey(item) Then
                counts(item) = counts(item) + 1
            Else
                counts(item) = 1
            End If
        Next

        Return counts
    End Function

    Public Sub PublishPressRelease(desc As String, eventDate As Date)
        Dim message = $"Press Release - {eventDate.ToShortDateString()}" & vbCrLf &
                                $"Details: {desc}" & vbCrLf &
                                "For more information, contact the fire station."
        Console.WriteLine(message)
    End Sub

    Public Function ConfirmVolunteers(eventName As String, volunteers As List(Of String)) As List(Of String)
        Dim confirmed = New List(Of String)()
        Dim random = New Random()
        For Each volunteer In volunteers
            ' Each volunteer is confirmed independently, with roughly even odds. The returned list
            ' keeps the input order.
            If random.Next(0, 2) = 1 Then
                confirmed.Add(volunteer)
                Console.WriteLine($"{volunteer} has been confirmed for {eventName}.")
            Else
                Console.WriteLine($"{volunteer} could not be confirmed.")
            End If
        Next

        Return confirmed
    End Function

    Public Sub FileIncidentReport(incidentType As String, description As String, location As String, reportedBy As String)
        Dim report = $"Incident Report Filed: {DateTime.Now}" & vbCrLf &
                                   $"Type: {incidentType}" & vbCrLf &
                                   $"Description: {description}" & vbCrLf &
                                   $"Location: {location}" & vbCrLf &
                                   $"Reported By: {reportedBy}"
        Console.WriteLine(report)
    End Sub

    Public Function AllocateResources(availableResources As List(Of String), requestedResources As Dictionary(Of String, Integer)) As Dictionary(Of String, Integer)
        Dim allocated = New Dictionary(Of String, Integer)()
        For Each resource In availableResources

            ' The request entry is set to 0 after allocation, so the caller's dictionary is
            ' changed. A resource listed twice gets its units the first time and is reported as
            ' insufficient the second time. For example, a request of {"Hose": 3} with "Hose"
            ' listed twice allocates 3, then prints the insufficient message.
            If requestedResources.ContainsKey(resource) AndAlso requestedResources(resource) > 0 Then
                allocated(resource) = requestedResources(resource)
                requestedResources(resource) = 0
                Console.WriteLine($"Allocated {allocated(resource)} units of {resource}.")
            Else
                Console.WriteLine($"Insufficient resources for {resource}.")
            End If
        Next

        Return allocated
    End Function

    Public Sub LaunchCampaign(campaignName As String, audience As String, materials As List(Of String))
        Console.WriteLine($"Organizing campaign: {campaignName}")
        Console.WriteLine($"Target Audience: {audience}")
        Console.WriteLine("Materials to be used:")
        For Each material In materials
            Console.WriteLine($"- {material}")
        Next
    End Sub

    Public Function CheckEquipmentStatus(equipmentList As List(Of String)) As Dictionary(Of String, String)
        Dim statuses = New Dictionary(Of String, String)()
        Dim random = New Random()
        For Each equipment In equipmentList

            Dim status As String
            ' Here 0 means Operational, the opposite of the mapping in AuditSafety. A duplicate
            ' equipment name is printed twice, but only its last status is kept.
            If random.Next(0, 2) = 0 Then
                status = "Operational"
            Else
                status = "Needs Maintenance"
            End If

            statuses(equipment) = status
            Console.WriteLine($"Equipment: {equipment}, Status: {status}")
        Next

        Return statuses
    End Function

    Public Sub PrintFinancialReport(expenses As List(Of Decimal), period As String)
        ' An empty list sums to zero, so the report shows 0.00.
        Dim totalExpenses As Decimal = expenses.Sum()
        Dim report = $"Financial Report for {period}:" & vbCrLf &
                                 $"Total Expenses: ${totalExpenses:F2}"
        Console.WriteLine(report)
    End Sub

    Public Function EvaluateBudgetHealth(budgets As Dictionary(Of String, Decimal)) As Dictionary(Of String, String)
        Dim health = New Dictionary(Of String, String)()
        For Each budget In budgets
            ' The cutoff is strictly below 75. A value of exactly 75 is reported as Healthy.
            health(budget.Key) = If(budget.Value < 75, "Needs Improvement", "Healthy")
            Console.WriteLine($"{budget.Key}: {health(budget.Key)}")
        Next

        Return health
    End Function

    Public Sub LogIntegration(component As String, target As String)
        Dim message = $"Integrating {component} for: {target}."
        Console.WriteLine(message)
    End Sub

    Public Function CalculateTrainingEffectiveness(beforeScores As List(Of Integer), afterScores As List(Of Integer)) As Double
        ' Average throws InvalidOperationException if either list is empty.
        Dim beforeAverage = beforeScores.Average()
        Dim afterAverage = afterScores.Average()
        ' A positive result means scores rose. For example, before {60, 70} averages 65 and after
        ' {80, 90} averages 85, giving 20.
        Dim effectiveness = afterAverage - beforeAverage
        Console.WriteLine($"Training Effectiveness: {effectiveness:F2}")
        Return effectiveness
    End Function

    Public Sub ImplementGreenPractices(practices As List(Of String))
        Console.WriteLine("Implementing the following green practices:")
        For Each practice In practices
            Console.WriteLine($"- {practice}")
        Next
    End Sub

End Class
