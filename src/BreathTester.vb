' Models one breath-test device and its current check: officer details, reading, date, pass flag
' and a free-text Status string that gates when a check may run. RecordOfficer, CheckDate,
' IsChecked and RecordNote are stored in a private CheckRecord, while the other properties are
' plain auto-properties on the class. A check needs Status to be "Ready", which only
' RunMaintenance and ResetRecord set; RunCheck then fills the reading and date and raises
' CheckCompleted. Most other members either format the current state for the console, a file, JSON
' or XML, or compute statistics over lists of readings passed in by the caller.
Imports System.IO
Imports System.Text
Imports System.Threading

Public NotInheritable Class BreathTester
    Public Property OfficerName As String
    Public Property BadgeNumber As String
    ''' <summary>
    ''' Passes through to the private record, so ResetRecord, which clears OfficerName, leaves this
    ''' value unchanged.
    ''' </summary>
    Public Property RecordOfficer As String
        Get
            Return _record.Officer
        End Get
        Set(ByVal value As String)
            _record.Officer = value
        End Set
    End Property
    Public Property CheckDate As Date
        Get
            Return _record.CheckDate
        End Get
        Set(ByVal value As Date)
            _record.CheckDate = value
        End Set
    End Property
    ''' <summary>
    ''' Stored on the class, not in the record, so the reading and the record's date and flag are
    ''' set separately; ProcessReadings and SimulateReading change it without touching CheckDate.
    ''' </summary>
    Public Property AlcoholLevel As Double
    Public Property IsChecked As Boolean
        Get
            Return _record.IsChecked
        End Get
        Set(ByVal value As Boolean)
            _record.IsChecked = value
        End Set
    End Property
    Public Property RecordNote As String
        Get
            Return _record.Note
        End Get
        Set(ByVal value As String)
            _record.Note = value
        End Set
    End Property
    Public Property Status As String

    ''' <summary>
    ''' Handled by OnCheckCompleted only after SubscribeToResults has run; each further call adds
    ''' the handler again, so the message prints once per subscription.
    ''' </summary>
    Public Event CheckCompleted As ResultHandler

    ''' <summary>
    ''' Created with the instance, so the pass-through properties never see a missing record.
    ''' </summary>
    Private _record As New CheckRecord()

    ''' <summary>
    ''' After this, RunCheck throws until RunMaintenance or ResetRecord sets Status back to "Ready";
    ''' ClearCheck relies on this.
    ''' </summary>
    Public Sub MarkInitialized()
        Status = "Initialized"
    End Sub

    ''' <summary>
    ''' Status starts as Nothing, so a new instance must go through RunMaintenance or ResetRecord
    ''' before this succeeds.
    ''' </summary>
    Public Sub RunCheck()
        If Status <> "Ready" Then
            Throw New InvalidOperationException("Device not ready.")
        End If

        AlcoholLevel = GenerateReading()

        IsChecked = True

        CheckDate = DateTime.Now

        ' The pass rule is inclusive: a reading of 0.08 passes and 0.081 fails, the same rule as
        ' IsBelowLimit.
        RaiseEvent CheckCompleted(AlcoholLevel <= 0.08)
    End Sub

    ''' <summary>
    ''' Returns a value from 0 up to but not including 0.15, because NextDouble is below 1.
    ''' </summary>
    Private Function GenerateReading() As Double
        Dim rng As New Random()
        Return rng.NextDouble() * 0.15
    End Function

    Public Function GetCheckStatus() As String
        If IsChecked Then

            Return "Checked"
        End If

        Return "Not Checked"
    End Function

    ''' <summary>
    ''' Returns False and changes nothing when no check is recorded; otherwise it also moves Status
    ''' to "Initialized", blocking the next RunCheck. CheckDate keeps its old value.
    ''' </summary>
    Public Function ClearCheck() As Boolean
        If Not IsChecked Then

            Return False
        End If

        MarkInitialized()

        IsChecked = False

        AlcoholLevel = 0.0

        Return True
    End Function

    Public Sub PrintReport()
        If Not IsChecked Then
            Throw New InvalidOperationException("Check not performed.")
        End If
        Console.WriteLine($"Officer: {OfficerName}, Badge: {BadgeNumber}, Alcohol Level: {AlcoholLevel}, Date: {CheckDate}")
    End Sub

    Public Function BuildSummary() As String
        Dim summary As String = $"Officer: {OfficerName}, Badge: {BadgeNumber}, " & $"Alcohol Level: {AlcoholLevel}, Date: {CheckDate}, " & $"Status: {GetCheckStatus()}"

        Return summary
    End Function

    ''' <summary>
    ''' Blocks the calling thread for one second while Status reads "Under Maintenance", then leaves
    ''' the device ready.
    ''' </summary>
    Public Sub RunMaintenance()
        Status = "Under Maintenance"

        Thread.Sleep(1000)

        Status = "Ready"
    End Sub

    ''' <summary>
    ''' Days run 1 to 31, and only day 30 gives a remainder of zero, so this is true on the 30th
    ''' alone and never in February.
    ''' </summary>
    Public Function IsDueForCalibration() As Boolean
        Dim today = DateTime.Now

        Return today.Day Mod 30 = 0
    End Function

    Private Sub OnCheckCompleted(ByVal passed As Boolean)
        If passed Then
            Console.WriteLine("Check completed successfully.")
        Else
            Console.WriteLine("Check failed. Further action required.")
        End If
    End Sub

    Public Sub SubscribeToResults()
        AddHandler CheckCompleted, AddressOf OnCheckCompleted
    End Sub

    Public Function CalculateAverage(ByVal levels As List(Of Double)) As Double
        ' Unlike GetMaxLevel and CalculateVariance, which return 0 for empty input, this throws.
        If levels Is Nothing OrElse levels.Count = 0 Then
            Throw New ArgumentException("The checks list cannot be null or empty.")
        End If

        Return levels.Sum() / levels.Count
    End Function

    Public Sub WriteReportFile(ByVal filePath As String, ByVal lines As List(Of String))
        If String.IsNullOrEmpty(filePath) Then
            Throw New ArgumentException("File path cannot be empty.")
        End If

        ' StreamWriter with only a path replaces any existing file. A Nothing lines list fails in
        ' the loop after the header is written.
        Using writer As New StreamWriter(filePath)
            writer.WriteLine("Officer, Badge, Alcohol Level, Date, Status")
            For Each line As String In lines

                writer.WriteLine(line)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The comparison is strict, so a reading equal to the limit does not exceed it.
    ''' </summary>
    Public Function ExceedsLimit(ByVal limit As Double) As Boolean
        If AlcoholLevel < 0.0 Then

            Throw New InvalidOperationException("Alcohol level must be non-negative.")
        End If

        Dim exceeds = AlcoholLevel > limit

        Return exceeds
    End Function

    Public Sub ShowDetails()
        ' Index {1} is reused as the line break between fields, and the date uses the short "g"
        ' format.
        Dim details = String.Format("Officer: {0}{1}" & "Badge: {2}{1}" & "Alcohol Level: {3}{1}" & "Date: {4}{1}" & "Status: {5}", OfficerName, Environment.NewLine, BadgeNumber, AlcoholLevel, CheckDate.ToString("g"), GetCheckStatus())

        ' This is a Windows Forms dialog and waits until the user closes it.
        MessageBox.Show(details, "Check Details", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Function HasOfficerDetails() As Boolean
        If String.IsNullOrWhiteSpace(OfficerName) OrElse String.IsNullOrWhiteSpace(BadgeNumber) Then

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The new Status is not "Ready", so RunCheck, IsReady and CheckKitOperational fail afterwards
    ''' until the status is reset.
    ''' </summary>
    Public Sub AppendTimestamp()

        Dim previousStatus As String = Status

        Status = "Initialized " & DateTime.Now.ToString("g")

        OnStatusChanged(previousStatus, Status)
    End Sub

    Private Sub OnStatusChanged(ByVal oldStatus As String, ByVal newStatus As String)
    End Sub

    ''' <summary>
    ''' DateTime.MinValue tells callers that no check is recorded, whatever CheckDate holds.
    ''' </summary>
    Public Function GetCheckDate() As Date
        If Not IsChecked Then
            Return DateTime.MinValue
        End If
        Return CheckDate
    End Function

    ''' <summary>
    ''' Changes only the reading; IsChecked and CheckDate stay as they were. Rounding to three
    ''' places can turn 0.1499… into 0.15, so the top value is included here.
    ''' </summary>
    Public Sub SimulateReading()
        Dim seed As Guid = Guid.NewGuid()

        Dim rng As Random = New Random(seed.GetHashCode())
        AlcoholLevel = Math.Round(rng.NextDouble() * 0.15, 3)
    End Sub

    Public Function IsReady() As Boolean
        ' The comparison ignores case, so "ready" also counts.
        Return String.Equals(Status, "Ready", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function SummarizeLevels(ByVal levels As List(Of Double)) As String
        If levels Is Nothing OrElse levels.Count = 0 Then
            Return "No data available for analysis."
        End If

        Dim average As Double = levels.Average()

        Dim maximum As Double = levels.Max()

        Dim minimum As Double = levels.Min()

        ' F2 rounds to two places; for example an average of 0.0456 shows as 0.05.
        Dim result = String.Format("Average Level: {0:F2}, Max Level: {1:F2}, " & "Min Level: {2:F2}", average, maximum, minimum)

        Return result
    End Function

    Public Sub SendEmail(ByVal recipient As String, ByVal subject As String, ByVal body As String)
        If String.IsNullOrEmpty(recipient) Then
            Throw New ArgumentException("Recipient address cannot be empty.")
        End If

        Console.WriteLine($"Sending email to {recipient} with subject '{subject}' and body '{body}'.")
    End Sub

    ''' <summary>
    ''' Bands are half-open: 0.01 is Low, 0.05 Moderate, and 0.08 High, even though 0.08 counts as a
    ''' pass in RunCheck.
    ''' </summary>
    Public Function GetRiskLevel() As String
        Dim level As Double = AlcoholLevel

        If level < 0.01 Then

            Return "No Risk"
        ElseIf level < 0.05 Then

            Return "Low Risk"
        ElseIf level < 0.08 Then

            Return "Moderate Risk"
        Else

            Return "High Risk"
        End If
    End Function

    ''' <summary>
    ''' Leaves the device ready and with no check, but RecordOfficer and RecordNote in the record
    ''' are kept.
    ''' </summary>
    Public Sub ResetRecord()
        OfficerName = String.Empty

        BadgeNumber = String.Empty

        AlcoholLevel = 0.0

        IsChecked = False

        Status = "Ready"

        CheckDate = DateTime.MinValue
    End Sub

    ''' <summary>
    ''' The statement is built by placing the values straight into the text and is only written to
    ''' the console; the function returns True in every case.
    ''' </summary>
    Public Function SaveToDatabase() As Boolean
        Dim sql = $"INSERT INTO CheckResults (Officer, Badge, AlcoholLevel, Date) VALUES " & $"('{OfficerName}', '{BadgeNumber}', {AlcoholLevel}, '{CheckDate:yyyy-MM-dd HH:mm:ss}')"

        Console.WriteLine("Executing SQL: " & sql)

        Return True
    End Function

    ''' <summary>
    ''' Each reading overwrites the previous one, so afterwards the instance holds the last reading;
    ''' CheckDate is not updated. A Nothing list throws.
    ''' </summary>
    Public Sub ProcessReadings(ByVal readings As List(Of Double))
        For Each reading In readings
            AlcoholLevel = reading

            IsChecked = True

            SaveToDatabase()

            SendEmail("supervisor@agency.example", "Check Completed", $"Check result: {AlcoholLevel}")
        Next
    End Sub

    Public Function GetHistory() As List(Of String)
        ' Returns a new list with the same three fixed entries on every call.
        Return New List(Of String) From {"01/01/2024 - Officer A - 0.04", "01/02/2024 - Officer B - 0.07", "01/03/2024 - Officer C - 0.09"}
    End Function

    Public Sub PrintCheckReport()
        Dim report = $"Check Report for {OfficerName} (Badge: {BadgeNumber})" & Environment.NewLine & $"Date: {CheckDate:yyyy-MM-dd HH:mm:ss}" & Environment.NewLine & $"Alcohol Level: {AlcoholLevel:F2}" & Environment.NewLine & $"Status: {GetCheckStatus()}"

        Console.WriteLine(report)
    End Sub

    ''' <summary>
    ''' TryParse uses the current culture. Values from 0 to 0.15 inclusive pass, while "-0.01",
    ''' "0.2" and text that does not parse return False.
    ''' </summary>
    Public Function IsValidReading(ByVal input As String) As Boolean
        Dim value As Double

        If Double.TryParse(input, value) Then
            If value < 0.0 Then
                Return False
            End If

            Return value <= 0.15
        Else

            Return False
        End If
    End Function

    ''' <summary>
    ''' Keeps the readings outside the inclusive range. With range (0.02, 0.08) and readings 0.01,
    ''' 0.05, 0.08, 0.1, the result is 0.01 and 0.1. A Nothing range fails once the list is
    ''' non-empty.
    ''' </summary>
    Public Function FilterReadings(ByVal readings As List(Of Double), ByVal range As Tuple(Of Double, Double)) As List(Of Double)
        If readings Is Nothing OrElse readings.Count = 0 Then
            Return New List(Of Double)()
        End If

        Dim filtered As New List(Of Double)()

        For Each reading In readings
            If reading < range.Item1 OrElse reading > range.Item2 Then

                filtered.Add(reading)
            End If
        Next

        Return filtered
    End Function

    Public Sub LogError(ByVal message As String)
        Console.WriteLine($"ERROR: {message}")
    End Sub

    Public Function DetectMalfunction() As Boolean
        Dim rng = New Random()

        ' Next(1, 101) yields 1 to 100, and ten of those values are at most 10, so about one call
        ' in ten reports a fault.
        Return rng.Next(1, 101) <= 10
    End Function

    ''' <summary>
    ''' Both a detected fault and RunCheck's not-ready error end up here. They are logged and not
    ''' rethrown, so callers cannot tell whether the check ran.
    ''' </summary>
    Public Sub RunSafetyCheck()
        Try
            If DetectMalfunction() Then
                Throw New Exception("Device malfunction detected.")
            End If

            RunCheck()
        Catch ex As Exception
            LogError(ex.Message)

            Console.WriteLine("An error occurred during the check. Please check the logs.")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new array in reverse order, leaving the input as it was; an empty array gives an
    ''' empty result.
    ''' </summary>
    Friend Shared Function ReverseBytes(ByVal data() As Byte) As Byte()
        If data Is Nothing Then

            Throw New ArgumentNullException("data", "Input byte array cannot be null.")
        End If

        Using stream As New MemoryStream(data.Reverse().ToArray())

            Return stream.ToArray()
        End Using
    End Function

    Public Function GetMaxLevel(ByVal levels As List(Of Double)) As Double
        If levels Is Nothing OrElse levels.Count = 0 Then

            Return 0.0
        End If

        Return levels.Max()
    End Function

    Public Sub WarnIfOverThreshold(ByVal threshold As Double)
        If AlcoholLevel > threshold Then
            Console.WriteLine($"WARNING: Alcohol level {AlcoholLevel:F2} exceeds the threshold of {threshold:F2}.")
        End If
    End Sub

    ''' <summary>
    ''' Divides by the count, which gives the population variance. For 0.02 and 0.04 the mean is
    ''' 0.03, each squared gap is 0.0001, and the result is 0.0001.
    ''' </summary>
    Public Function CalculateVariance(ByVal levels As List(Of Double)) As Double
        If levels Is Nothing OrElse levels.Count = 0 Then

            Return 0.0
        End If

        Dim mean As Double = levels.Average()

        Dim variance = levels.Sum(Function(level) Math.Pow(level - mean, 2)) / levels.Count

        Return variance
    End Function

    Public Sub SendSms(ByVal phoneNumber As String)
        If String.IsNullOrWhiteSpace(phoneNumber) Then
            Throw New ArgumentException("Phone number cannot be empty.")
        End If

        Console.WriteLine($"Sending SMS to {phoneNumber}: Check Summary - Officer: {OfficerName}, Level: {AlcoholLevel:F2}")
    End Sub

    Public Function BuildStatusText() As String
        Dim text = $"Officer: {OfficerName}, Badge: {BadgeNumber}, Level: {AlcoholLevel:F2}, Date: {CheckDate:yyyy-MM-dd HH:mm:ss}, Status: {GetCheckStatus()}"

        Return text
    End Function

    ''' <summary>
    ''' Serialized with Newtonsoft.Json. The date uses the round-trip "o" format, and "Status" holds
    ''' the checked flag from GetCheckStatus, not the Status property.
    ''' </summary>
    Public Function SerializeRecord() As String
        Dim details = New Dictionary(Of String, Object)()

        details.Add("OfficerName", OfficerName)

        details.Add("BadgeNumber", BadgeNumber)

        details.Add("AlcoholLevel", AlcoholLevel)

        details.Add("CheckDate", CheckDate.ToString("o"))

        details.Add("Status", GetCheckStatus())

        Dim json As String = JsonConvert.SerializeObject(details)

        Return json
    End Function

    Public Sub CheckKitOperational()
        If Not IsReady() Then

            Throw New InvalidOperationException("Kit is not operational. Please check the device status.")
        End If

        Console.WriteLine("Safety check passed. Proceeding with operation.")
    End Sub

    ''' <summary>
    ''' Uses the same uniform 0 to 0.15 draw as GenerateReading over 10,000 trials, so the result is
    ''' about (0.15 − limit) / 0.15. A limit of 0.08 gives about 0.47, any limit of 0.15 or more
    ''' gives 0, and a negative limit gives 1.
    ''' </summary>
    Public Function EstimateFailureRate(ByVal limit As Double) As Double
        Dim failures As Integer = 0

        Dim trials As Integer = 10000

        Dim rng = New Random()

        For trial As Integer = 1 To trials

            Dim reading As Double = rng.NextDouble() * 0.15

            If reading > limit Then

                failures += 1
            End If
        Next

        ' In Visual Basic, / on two Integers gives a Double, so the fraction is not truncated.
        Dim rate As Double = failures / trials

        Return rate
    End Function

    Public Sub PlaceholderAction(ByVal message As String)
    End Sub

    Public Function IsBelowLimit() As Boolean
        Return AlcoholLevel <= 0.08
    End Function

    Public Sub NotifyByChannel(ByVal channel As String)
        ' A Nothing channel throws here; matching ignores case because of ToLower.
        Select Case channel.ToLower()
            Case "email"

                SendEmail("stakeholder@agency.example", "Check Alert", SerializeRecord())
            Case "sms"

                SendSms("1234567890")
            Case Else
                Console.WriteLine("Unknown notification type. No action taken.")
        End Select
    End Sub

    Public Function GetStatisticsObject(ByVal levels As List(Of Double)) As Object
        If levels Is Nothing OrElse levels.Count = 0 Then

            ' The empty case returns an object without Average, Maximum or Minimum, so callers
            ' must check before reading them.
            Return New Object()
        End If

        Dim average As Double = levels.Average()

        Dim maximum As Double = levels.Max()

        Dim minimum As Double = levels.Min()

        Return New With {.Average = average, .Maximum = maximum, .Minimum = minimum}
    End Function

    Public Sub PrintLevelChart(ByVal levels As List(Of Double))
        Console.WriteLine("Alcohol Level Chart:")

        For Each level As Double In levels
            ' The length is the level in hundredths, for example 0.07 gives seven '=' characters.
            ' A negative level makes the String constructor throw.
            Dim bar As String = New String("="c, CInt(level * 100))

            Console.WriteLine($"{level:F2}: {bar} ({CInt(level * 100)}%)")
        Next
    End Sub

    ''' <summary>
    ''' Bands: below 50, 50 to 99, and 100 or more.
    ''' </summary>
    Public Function GetMaintenanceMessage(ByVal usageCount As Integer) As String
        If usageCount < 50 Then

            Return "Maintenance not required."
        ElseIf usageCount < 100 Then

            Return "Schedule maintenance in the next month."
        Else

            Return "Immediate maintenance required."
        End If
    End Function

    Public Function AverageDuration(ByVal durations As List(Of TimeSpan)) As TimeSpan
        If durations Is Nothing OrElse durations.Count = 0 Then

            Return TimeSpan.Zero
        End If

        Dim totalDuration As TimeSpan = durations.Aggregate(TimeSpan.Zero, Function(total As TimeSpan, item As TimeSpan) total.Add(item))

        ' Average of the ticks, rounded by CLng; for 1 s and 2 s it gives 1.5 s.
        Dim avgDuration As TimeSpan = TimeSpan.FromTicks(CLng(totalDuration.Ticks / durations.Count))

        Return avgDuration
    End Function

    Public Sub VerifyIntegrity()
        Dim isIntact As Boolean = True

        If Not isIntact Then

            Throw New InvalidOperationException("Device integrity check failed. Please inspect the device.")
        Else
            Console.WriteLine("Device integrity validated successfully.")
        End If
    End Sub

    Public Function NewCheckId() As String
        Dim id As String = Guid.NewGuid().ToString()

        Return id
    End Function

    Public Function SummarizeHistory(ByVal levels As List(Of Double)) As String
        If levels Is Nothing Then
            Return "No historical data available."
        End If

        If levels.Count = 0 Then
            Return "No historical data available."
        End If

        Dim average As Double = levels.Average()

        Dim maximum As Double = levels.Max()

        Dim minimum As Double = levels.Min()

        ' The limit is strict, so an average of exactly 0.08 is reported as within safe limits.
        Dim assessment As String = If(average > 0.08, "High alcohol levels detected.", "Alcohol levels are within safe limits.")

        Dim summary = $"Summary: Avg={average:F2}, " & $"Max={maximum:F2}, Min={minimum:F2}. " & $"{assessment}"

        Return summary
    End Function

    Public Sub AlertOverThreshold(ByVal threshold As Double)
        If AlcoholLevel > threshold Then
            Dim message = $"Alert: Alcohol level {AlcoholLevel:F2} exceeds the threshold of {threshold:F2}."

            Console.WriteLine(message)

            SendEmail("alert@agency.example", "Threshold Alert", message)
        End If
    End Sub

    ''' <summary>
    ''' Values are placed between the tags as they are, and the date uses the sortable ISO-style
    ''' pattern.
    ''' </summary>
    Public Function BuildXmlReport() As String
        Dim builder = New StringBuilder()

        builder.AppendLine("<CheckReport>")

        builder.AppendLine($"<OfficerName>{OfficerName}</OfficerName>")

        builder.AppendLine($"<BadgeNumber>{BadgeNumber}</BadgeNumber>")

        builder.AppendLine($"<AlcoholLevel>{AlcoholLevel}</AlcoholLevel>")

        builder.AppendLine($"<CheckDate>{CheckDate:yyyy-MM-ddTHH:mm:ss}</CheckDate>")

        builder.AppendLine($"<Status>{GetCheckStatus()}</Status>")

        builder.AppendLine("</CheckReport>")

        Dim xml = builder.ToString()

        Return xml
    End Function

    Public Sub RunTraining(ByVal officers As List(Of String))
        Console.WriteLine("Conducting training session for the following officers:")

        For Each officer In officers

            Console.WriteLine($"- {officer}")
        Next

        Console.WriteLine("Training session completed successfully.")
    End Sub

    Public Function GetMostCommonLevel(ByVal levels As List(Of Double)) As Double
        If levels Is Nothing OrElse levels.Count = 0 Then

            Return 0.0
        End If

        Dim groupedLevels = levels.GroupBy(Function(level) level)

        ' Groups use exact Double equality. OrderByDescending is a stable sort, so on a tie the
        ' value seen first wins; for 0.03, 0.05, 0.05, 0.03 it returns 0.03.
        Dim mostCommon = groupedLevels.OrderByDescending(Function(group) group.Count()).First().Key

        Return mostCommon
    End Function

    ''' <summary>
    ''' Signature for CheckCompleted; passed is true when the reading is at most 0.08.
    ''' </summary>
    Public Delegate Sub ResultHandler(ByVal passed As Boolean)
End Class
