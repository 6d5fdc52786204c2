' Keeps an in-memory collection of LogEntry records, held in the Items list of a ResourceEntries
' instance, and offers adding, removal, lookup, sorting, filtering, reports and file import or
' export over it. The registry's members all work on that one shared list, so a reordering by Sort
' is seen by every later call. AddInnovation raises InnovationAdded and RemoveInnovation raises
' IdChanged, while ClearInnovations, RemoveOlderThan, AddUniqueItems, ImportItems and
' UpdateInnovation change entries without raising either event. LoadFromFile sends each parsed
' line through AddInnovation, so each imported entry fires InnovationAdded.
Imports System.IO ' Required for file manipulation
Imports System.Xml.Serialization ' Required for XML serialization
Imports System.Text ' Required for StringBuilder

Public NotInheritable Class InnovationRegistry ' Class that holds a list of all innovations.
    Public Delegate Sub InnovationHandler(ByVal entry As LogEntry)
    Public Delegate Sub IdHandler(ByVal id As Integer)

    Public Event InnovationAdded As InnovationHandler
    ''' <summary>
    ''' Raised only by RemoveInnovation, with the id of the entry just removed.
    ''' </summary>
    Public Event IdChanged As IdHandler

    Public ReadOnly Property Items As List(Of LogEntry)
        Get
            Return _entries.Items
        End Get
    End Property

    Private _entries As New My.Resources.Resources.ResourceEntries() ' The list of innovations.

    Public Sub AddInnovation(ByVal title As String, ByVal description As String)
        Dim entry As New LogEntry(title, description)
        _entries.Items.Add(entry)
        ' The event fires after the entry is in the list, so handlers already see it in Items and
        ' in GetInnovationCount.
        RaiseEvent InnovationAdded(entry)
    End Sub
    Public Function RemoveInnovation(ByVal id As Integer) As Boolean
        Dim found = _entries.Items.FirstOrDefault(Function(x As LogEntry) x.Id = id)
        ' FirstOrDefault yields Nothing for an unknown id, so False is returned and IdChanged is
        ' not raised.
        If found IsNot Nothing Then
            ' Remove drops only the first entry with this id; any later entry sharing the id
            ' stays.
            _entries.Items.Remove(found)
            RaiseEvent IdChanged(id)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the first entry with a matching Id, or Nothing when none matches.
    ''' </summary>
    Public Function FindById(ByVal id As Integer) As LogEntry
        Return _entries.Items.FirstOrDefault(Function(x As LogEntry) As Boolean
                                                 Return x.Id = id
                                             End Function)
    End Function
    Public Sub PrintAll() ' Method to display innovations
        For Each entry In _entries.Items
            Console.WriteLine(entry.FormatLine())
        Next
    End Sub
    Public Function GetInnovationCount() As Integer
        Return _entries.Items.Count
    End Function
    Public Function ToText() As String ' Lists innovations out
        Return String.Join(Environment.NewLine, _entries.Items.Select(Function(x As LogEntry) As String
                                                                          Return x.FormatLine()
                                                                      End Function))
    End Function
    Public Sub ClearInnovations() ' Clears the whole list of Innovations
        _entries.Items.Clear()
    End Sub
    Public Function GetLatest() As LogEntry ' Gets the latest innovation
        If _entries.Items.Count > 0 Then
            ' OrderByDescending is stable, so among equal timestamps the entry earliest in the
            ' list wins.
            Return _entries.Items.OrderByDescending(Function(x As LogEntry) x.Timestamp).FirstOrDefault()
        End If
        Return Nothing ' Empty innovations list.
    End Function
    Public Sub SaveToTextFile(ByVal path As String) ' Saves all innovations to a text file, one per line
        ' WriteAllLines creates the file or overwrites it, writing one FormatLine result per entry
        ' in list order.
        File.WriteAllLines(path, _entries.Items.Select(Function(x As LogEntry) x.FormatLine()))
    End Sub
    Public Sub LoadFromFile(ByVal path As String) ' Loads innovations from a pipe-delimited file
        ' A missing file is ignored without error, and loaded entries are appended to the current
        ' ones rather than replacing them.
        If File.Exists(path) Then
            Dim lines = File.ReadAllLines(path)
            For Each line As String In lines
                Dim parts = line.Split("|"c)
                ' Lines without a pipe are skipped and fields after the second are dropped;
                ' "Drone|Air delivery|x" adds title "Drone" with description "Air delivery".
                If parts.Length >= 2 Then
                    AddInnovation(parts(0), parts(1))
                End If
            Next
        End If
    End Sub
    Public Function CreateObjectList(ByVal text As String) As List(Of Object)
        ' With no target type given, each JSON array element comes back as an untyped Json.NET
        ' token object.
        Dim result = JsonConvert.DeserializeObject(Of List(Of Object))(text)
        Return result
    End Function
    Public Sub UpdateInnovation(ByVal id As Integer, ByVal title As String, ByVal description As String) ' Updates an innovation if it exists
        Dim item = FindById(id)
        If item IsNot Nothing Then
            item.Category = title
            item.Message = description
        Else
            ' An unknown id throws here, unlike RemoveInnovation, which reports it by returning
            ' False.
            Throw New ArgumentException($"Innovation with ID {id} not found.")
        End If
    End Sub
    Public Function GetBetween(ByVal startDate As Date, ByVal endDate As Date) As List(Of LogEntry)
        ' Both bounds are inclusive, so entries stamped exactly at startDate or endDate are
        ' returned.
        Return _entries.Items.Where(Function(x As LogEntry) x.Timestamp >= startDate AndAlso x.Timestamp <= endDate).ToList()
    End Function
    Public Sub ExportCsv(ByVal path As String) ' Exports innovations to a .csv file
        ' This StreamWriter overload overwrites any existing file.
        Using writer As New StreamWriter(path)
            writer.WriteLine("Id,Title,Description,DateAdded")
            For Each entry In _entries.Items
                ' Only the two free-text fields go through CsvField; Id and Timestamp are written
                ' as they format.
                writer.WriteLine($"{entry.Id},{CsvField(entry.Category)},{CsvField(entry.Message)},{entry.Timestamp}")
            Next
        End Using
    End Sub
    Private Shared Function CsvField(ByVal value As String) As String
        ' A field holding a comma, quote or line break is quoted, with its quotes doubled.
        If value Is Nothing OrElse value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then
            Return value
        End If
        ' He said "hi", then becomes "He said ""hi"", then" with the outer quotes added.
        Return """" & value.Replace("""", """""") & """"
    End Function
    Public Function GetPage(ByVal page As Integer, ByVal pageSize As Integer) As List(Of LogEntry)
        ' Pages start at 1: page 3 with size 10 skips 20 entries and takes the next 10. A page of
        ' 0 or less gives a negative Skip, which skips nothing and returns the first pageSize
        ' entries.
        Return _entries.Items.Skip((page - 1) * pageSize).Take(pageSize).ToList()
    End Function
    Public Function GetAverageAgeDays() As Double ' Gets the average age of innovations
        ' Average throws on an empty sequence, so the empty case returns 0 first.
        If _entries.Items.Count = 0 Then Return 0.0
        ' Ages are fractional days; entries one and three days old give 2.0.
        Return _entries.Items.Average(Function(x As LogEntry) (Date.Now - x.Timestamp).TotalDays)
    End Function
    Public Sub Sort(ByVal field As String, ByVal ascending As Boolean) ' Sorts innovation to ascend or decend order.
        ' ToLower makes the field case-insensitive, so "Title" and "DateAdded" both match.
        Dim key = field.ToLower()
        Select Case key
            Case "title"
                ' A new sorted list is assigned back to Items rather than sorting in place.
                _entries.Items = If(ascending, _entries.Items.OrderBy(Function(x As LogEntry) x.Category).ToList(), _entries.Items.OrderByDescending(Function(x As LogEntry) x.Category).ToList())
            Case "dateadded"
                _entries.Items = If(ascending, _entries.Items.OrderBy(Function(x As LogEntry) x.Timestamp).ToList(), _entries.Items.OrderByDescending(Function(x As LogEntry) x.Timestamp).ToList())
            Case Else
                Throw New ArgumentException("Invalid sort field.")
        End Select
    End Sub
    Public Function ContainsId(ByVal id As Integer) As Boolean
        Return _entries.Items.Any(Function(x As LogEntry) x.Id = id)
    End Function
    Public Sub PrintSummary() ' Dispays a summary report
        Dim report As New StringBuilder()
        report.AppendLine("Innovation Summary Report")
        report.AppendLine("-------------------------")
        report.AppendLine($"Total Innovations: {_entries.Items.Count}")
        ' GetLatest runs twice here, once for the Nothing test and once for the title.
        report.AppendLine($"Latest Innovation: {If(Me.GetLatest() IsNot Nothing, Me.GetLatest().Category, "None")}")
        report.AppendLine($"Average Age: {Me.GetAverageAgeDays()} days")

        Console.WriteLine(report.ToString())
    End Sub
    Public Function ToIdTitleDictionary() As Dictionary(Of Integer, String) ' Gets all the innovations as a dictionary
        ' ToDictionary throws ArgumentException if two entries share an Id.
        Return _entries.Items.ToDictionary(Function(x As LogEntry) x.Id, Function(x As LogEntry) x.Category)
    End Function
    Public Sub AppendLog(ByVal path As String) ' Appends innovation to a logfile
        ' The True argument appends to the file instead of overwriting it.
        Using writer As New StreamWriter(path, True)
            For Each entry In _entries.Items
                ' Each line is stamped with the time it is written, not with the entry's own
                ' Timestamp.
                writer.WriteLine($"{DateTime.Now}: {entry.FormatLine()}")
            Next
        End Using
    End Sub
    Public Function SearchTitles(ByVal text As String) As List(Of String)
        ' The match is a case-insensitive substring test; an empty search text matches every
        ' title.
        Return _entries.Items.Where(Function(x As LogEntry) x.Category.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0).Select(Function(x As LogEntry) x.Category).ToList()
    End Function
    Public Sub RemoveOlderThan(ByVal days As Integer) ' Removes all innovations that are over the define days
        ' With days = 7 the cutoff is seven days before now; a negative value puts the cutoff in
        ' the future.
        Dim cutoff As Date = Date.Now.AddDays(-days)
        _entries.Items.RemoveAll(Function(x As LogEntry) x.Timestamp < cutoff)
    End Sub
    Public Function BuildReport() As String ' Other way to list innovations
        Dim builder As New StringBuilder()
        For Each entry In _entries.Items
            builder.AppendLine($"ID: {entry.Id}, Title: {entry.Category}, Date: {entry.Timestamp.ToShortDateString()}")
        Next
        Return builder.ToString()
    End Function
    Public Function GetLongestDescription() As LogEntry
        ' Ties keep list order, and an empty list gives Nothing.
        Return _entries.Items.OrderByDescending(Function(x As LogEntry) x.Message.Length).FirstOrDefault()
    End Function
    Public Sub ImportItems(ByVal updates As Dictionary(Of Integer, Object)) ' Updates all innovations in a dictionary.
        For Each pair As KeyValuePair(Of Integer, Object) In updates
            Dim item = FindById(pair.Key)
            If item IsNot Nothing Then
                ' Values are read by late binding, so each must expose Item1 and Item2, as a
                ' two-item tuple does; ids not in the list are skipped.
                item.Category = pair.Value.Item1
                item.Message = pair.Value.Item2
            End If
        Next
    End Sub
    Public Function CountWords() As Integer
        ' Only spaces separate words and empty pieces are dropped, so "a  b " counts 2; tabs and
        ' line breaks do not split.
        Return _entries.Items.Sum(Function(x As LogEntry) x.Message.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Function
    Public Function GroupByYear() As Dictionary(Of Integer, List(Of LogEntry)) ' Groups innovations by year
        ' The key is the calendar year of Timestamp, and each list keeps the entries' list order.
        Return _entries.Items.GroupBy(Function(x As LogEntry) x.Timestamp.Year).ToDictionary(Function(g As IGrouping(Of Integer, LogEntry)) g.Key, Function(g As IGrouping(Of Integer, LogEntry)) g.ToList())
    End Function
    Public Function ToJson() As String ' Exports innovations as a JSON string.
        Dim builder As New StringBuilder()
        builder.AppendLine("[")
        For i As Integer = 0 To _entries.Items.Count - 1
            Dim entry = _entries.Items(i)
            ' JsonConvert.ToString returns each text already quoted and escaped, the "o" format
            ' gives a round-trip date, and a comma follows every object but the last.
            builder.AppendLine($"  {{""Id"": {entry.Id}, ""Title"": {JsonConvert.ToString(entry.Category)}, ""Description"": {JsonConvert.ToString(entry.Message)}, ""DateAdded"": ""{entry.Timestamp.ToString("o")}""}}{If(i < _entries.Items.Count - 1, ",", "")}")
        Next
        ' An empty registry yields just the "[" and "]" lines.
        builder.AppendLine("]")
        Return builder.ToString()
    End Function
    ''' <summary>
    ''' The message is left unchanged when no entry falls within the window.
    ''' </summary>
    Public Sub BuildRecentAlert(ByRef message As String)
        Dim recent = _entries.Items.Where(Function(x As LogEntry) As Boolean
                                              Dim age = DateTime.Now - x.Timestamp
                                              ' Days is whole days, so an entry 30 days and 23
                                              ' hours old still counts, and a future timestamp
                                              ' with negative age counts too.
                                              Return age.Days <= 30
                                          End Function).ToList()
        If recent.Any() Then
            message = "New Innovations:" & Environment.NewLine & String.Join(Environment.NewLine, recent.Select(Function(x As LogEntry) $"- {x.Category}"))
        End If
    End Sub
    Public Function GetMostCommonWord() As String
        ' Words are split on single spaces without removing empties, so double spaces add empty
        ' strings to the count; matching is case-sensitive and ties go to the word seen first.
        Dim top = _entries.Items.SelectMany(Function(x As LogEntry) x.Message.Split(New Char() {" "c})).GroupBy(Function(word As String) word).OrderByDescending(Function(g As IGrouping(Of String, String)) g.Count()).FirstOrDefault()
        Return If(top IsNot Nothing, top.Key, Nothing)
    End Function
    Public Sub SaveXml(ByVal path As String) ' Serializes the innovations into a xml file.
        Dim serializer As New XmlSerializer(GetType(List(Of LogEntry)))

        ' FileMode.Create replaces any existing file at the path.
        Using stream = New FileStream(path, FileMode.Create)
            serializer.Serialize(stream, _entries.Items)
        End Using
    End Sub
    Public Function GetPercentage() As Double
        Dim count As Integer = _entries.Items.Count
        If count = 0 Then
            Return 0.0
        End If
        Dim value As Integer = _entries.Items.Where(Function(x As LogEntry) (DateTime.Now - x.Timestamp).Days <= 30).Count()
        ' With / both operands become Double, so 3 recent entries out of 4 give 75.0 rather than
        ' an integer result.
        Return value / count * 100
    End Function
    Public Function ToMarkdown() As String
        Dim builder As New StringBuilder()
        builder.AppendLine("# Innovation Report")
        builder.AppendLine("## Total Innovations: " & _entries.Items.Count)
        builder.AppendLine("## Innovations List:")
        For Each entry In _entries.Items
            builder.AppendLine($"- **ID:** {entry.Id}  **Title:** {entry.Category}  **Date Added:** {entry.Timestamp.ToShortDateString()}")
        Next
        Return builder.ToString()
    End Function
    Public Function Validate() As List(Of String)
        Dim messages As New List(Of String)()
        For Each entry In _entries.Items
            If String.IsNullOrWhiteSpace(entry.Category) Then
                messages.Add($"Innovation ID {entry.Id} has an empty title.")
            End If

            If String.IsNullOrWhiteSpace(entry.Message) Then
                messages.Add($"Innovation ID {entry.Id} has an empty description.")
            End If
        Next
        ' Each entry can add up to two messages; an empty list means both texts are present in
        ' every entry.
        Return messages
    End Function
    Public Sub AddUniqueItems(ByVal newItems As List(Of LogEntry)) ' Adds items whose ID is not yet in the list.
        For Each item As LogEntry In newItems
            ' The check runs against the growing list, so if newItems holds the same Id twice only
            ' the first is added; no event is raised.
            If Not _entries.Items.Any(Function(x As LogEntry) x.Id = item.Id) Then
                _entries.Items.Add(item)
            End If
        Next
    End Sub

    Public NotInheritable Class IdMatcher

        ''' <summary>
        ''' Holds a Product's price.
        ''' </summary>
        Public NotInheritable Class Price

#Region "Property"
            Private _amount As Decimal
            Public Property Amount As Decimal
                Get
                    Return _amount
                End Get
                Set(ByVal Value As Decimal)
                    _amount = Value
                End Set
            End Property
#End Region

        End Class

    End Class

End Class
