''' <summary>
''' Exercises InnovationRegistry, which stores LogEntry items with Category as title and Message as
''' description. Tests build registries from title and description pairs through NewRegistry and
''' backdate Timestamp values to drive the date-based queries, sorting and pruning. File round trips
''' run in a throwaway temp folder, and console output is read through Capture. The rules test
''' covers unknown ids, an invalid sort field and an empty registry.
''' </summary>
Public Class InnovationRegistryTests

    ''' <summary>
    ''' Arguments alternate title and description, so an odd count would index past the end of the
    ''' array.
    ''' </summary>
    Private Shared Function NewRegistry(ParamArray pairs As String()) As InnovationRegistry
        Dim registry As New InnovationRegistry()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            registry.AddInnovation(pairs(i), pairs(i + 1))
        Next
        Return registry
    End Function

    <Fact>
    Public Sub J4_KeepsInnovationsWithEvents()
        Dim registry As New InnovationRegistry()
        Dim added As New List(Of String)()
        Dim removed As New List(Of Integer)()
        AddHandler registry.InnovationAdded, Sub(entry) added.Add(entry.Category)
        ' IdChanged carries the removed id. The later assertion expects exactly one call, so
        ' UpdateInnovation does not raise it.
        AddHandler registry.IdChanged, Sub(changed) removed.Add(changed)
        registry.AddInnovation("Drone", "Aerial view")
        registry.AddInnovation("Hose", "Longer reach")
        Dim id = registry.Items(0).Id

        registry.UpdateInnovation(id, "Drone 2", "Thermal camera")
        Assert.Equal("Thermal camera", registry.FindById(id).Message)
        Assert.True(registry.ContainsId(id))
        Assert.True(registry.RemoveInnovation(id))
        Assert.False(registry.ContainsId(id))
        Assert.Equal({"Drone", "Hose"}, added)
        Assert.Equal({id}, removed)
        Assert.Equal(1, registry.GetInnovationCount())
        registry.ClearInnovations()
        Assert.Equal(0, registry.GetInnovationCount())
    End Sub

    <Fact>
    Public Sub J5_ListsAndReports()
        ' The quotes and backslash check that ToJson escapes them and that the original text
        ' survives parsing.
        Dim registry = NewRegistry("Drone", "Aerial ""view"" C:\x")
        Dim line = registry.Items(0).FormatLine()
        Assert.Equal(line & Environment.NewLine, Capture(Sub() registry.PrintAll()))
        Assert.Equal(line, registry.ToText())
        Assert.StartsWith($"ID: {registry.Items(0).Id}, Title: Drone", registry.BuildReport())
        Assert.Contains("## Total Innovations: 1", registry.ToMarkdown())
        Assert.Contains("Latest Innovation: Drone", Capture(Sub() registry.PrintSummary()))
        Assert.Equal("Aerial ""view"" C:\x", JArray.Parse(registry.ToJson())(0)("Description").ToString())
    End Sub

    <Fact>
    Public Sub J6_WritesAndReadsFiles()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Dim input = Path.Combine(folder, "in.txt")
        ' A third field is ignored, a line without a pipe is skipped, and a comma inside the title
        ' is kept.
        File.WriteAllLines(input, {"Drone|Aerial view|extra", "no pipe here", "Hose, long|Longer reach"})
        Dim registry As New InnovationRegistry()
        registry.LoadFromFile(input)
        Assert.Equal({"Drone", "Hose, long"}, registry.Items.Select(Function(x) x.Category))

        registry.SaveToTextFile(Path.Combine(folder, "out.txt"))
        Assert.Equal(registry.ToText(), String.Join(Environment.NewLine, File.ReadAllLines(Path.Combine(folder, "out.txt"))))
        registry.ExportCsv(Path.Combine(folder, "out.csv"))
        Dim csv = File.ReadAllLines(Path.Combine(folder, "out.csv"))
        Assert.Equal("Id,Title,Description,DateAdded", csv(0))
        Assert.StartsWith($"{registry.Items(1).Id},""Hose, long"",Longer reach,", csv(2))
        registry.AppendLog(Path.Combine(folder, "out.log"))
        registry.AppendLog(Path.Combine(folder, "out.log"))
        ' Each AppendLog call writes one line per item, so two items over two calls give four
        ' lines.
        Assert.Equal(4, File.ReadAllLines(Path.Combine(folder, "out.log")).Length)
        registry.SaveXml(Path.Combine(folder, "out.xml"))
        Dim xml = XDocument.Load(Path.Combine(folder, "out.xml"))
        Assert.Equal({"Aerial view", "Longer reach"}, xml.Descendants("Message").Select(Function(x) x.Value))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub J7_QueriesAndOrders()
        Dim registry = NewRegistry("beta", "a long description", "Alpha", "short", "gamma", "mid text")
        Dim items = registry.Items
        items(0).Timestamp = DateTime.Now.AddDays(-40)
        items(1).Timestamp = New DateTime(2020, 5, 1)
        ' The first two items are backdated, which leaves the third as the latest.
        Assert.Same(items(2), registry.GetLatest())
        Assert.Equal({items(0)}, registry.GetBetween(DateTime.Now.AddDays(-41), DateTime.Now.AddDays(-39)))
        ' With two items per page, the second page holds only the third item.
        Assert.Equal({items(2)}, registry.GetPage(2, 2))
        Assert.Same(items(0), registry.GetLongestDescription())
        ' Search ignores case, so "ALP" finds "Alpha".
        Assert.Equal({"Alpha"}, registry.SearchTitles("ALP"))
        Assert.Equal("gamma", registry.ToIdTitleDictionary()(items(2).Id))
        Assert.Equal({items(1)}, registry.GroupByYear()(2020))
        ' The item backdated by years alone contributes its age divided by 3 to the average, which
        ' sets the lower bound.
        Assert.InRange(registry.GetAverageAgeDays(), (DateTime.Now - New DateTime(2020, 5, 1)).TotalDays / 3, 1000)

        registry.Sort("Title", True)
        Assert.Equal({"Alpha", "beta", "gamma"}, registry.Items.Select(Function(x) x.Category))
        registry.Sort("DateAdded", False)
        ' Descending by date: the undated item is newest, then the one 40 days back, then the
        ' oldest.
        Assert.Equal({"gamma", "beta", "Alpha"}, registry.Items.Select(Function(x) x.Category))
        ' Both backdated items are older than 30 days and are removed.
        registry.RemoveOlderThan(30)
        Assert.Equal({"gamma"}, registry.Items.Select(Function(x) x.Category))
    End Sub

    <Fact>
    Public Sub J8_CountsWordsAndRecentShare()
        ' The double space is not counted as an extra word, so the two descriptions give 3 + 2 = 5
        ' words, with "fire" appearing three times.
        Dim registry = NewRegistry("a", "fire  fire hose", "b", "hose fire")
        registry.Items(1).Timestamp = DateTime.Now.AddDays(-31)
        Assert.Equal(5, registry.CountWords())
        Assert.Equal("fire", registry.GetMostCommonWord())
        ' One of the two items is older than 30 days, so 50% are recent.
        Assert.Equal(50.0, registry.GetPercentage())
    End Sub

    <Fact>
    Public Sub J9_BulkInputAndChecks()
        ' The second entry has a blank title and an empty description, which Validate reports
        ' later.
        Dim registry = NewRegistry("Drone", "Aerial view", " ", "")
        Dim id = registry.Items(0).Id
        ' The known id is updated in place, and the unknown id -1 is ignored rather than added.
        registry.ImportItems(New Dictionary(Of Integer, Object) From {{id, Tuple.Create("Robot", "Walks")}, {-1, Tuple.Create("x", "y")}})
        Assert.Equal("Robot|Walks", registry.Items(0).Category & "|" & registry.Items(0).Message)

        Dim fresh As New LogEntry("Hose", "Longer reach")
        ' The already-present item is skipped and the duplicate fresh entry is added once, so the
        ' count goes from 2 to 3.
        registry.AddUniqueItems(New List(Of LogEntry) From {registry.Items(0), fresh, fresh})
        Assert.Equal(3, registry.GetInnovationCount())

        Dim objects = registry.CreateObjectList(registry.ToJson())
        Assert.Equal(3, objects.Count)
        Assert.Equal("Walks", CType(objects(0), JObject)("Description").ToString())
        Dim blank = registry.Items(1).Id
        Assert.Equal({$"Innovation ID {blank} has an empty title.", $"Innovation ID {blank} has an empty description."}, registry.Validate())
    End Sub

    <Fact>
    Public Sub J10_RecentAlertReachesTheCaller()
        Dim registry = NewRegistry("Drone", "x", "Hose", "y", "Old", "z")
        registry.Items(2).Timestamp = DateTime.Now.AddDays(-31)
        Dim message = "unchanged"
        registry.BuildRecentAlert(message)
        ' The item 31 days old is left out, and each recent title follows the header on its own
        ' line.
        Assert.Equal(String.Join(Environment.NewLine, "New Innovations:", "- Drone", "- Hose"), message)

        registry.ClearInnovations()
        registry.BuildRecentAlert(message)
        ' An empty registry still produces the header.
        Assert.StartsWith("New Innovations:", message)
    End Sub

    <Fact>
    Public Sub Rules_UnknownIdsBadSortFieldAndEmptyRegistry()
        Dim registry = NewRegistry("Drone", "x")
        Assert.False(registry.RemoveInnovation(-1))
        ' Removing an unknown id returns false, while updating one throws.
        Assert.Throws(Of ArgumentException)(Sub() registry.UpdateInnovation(-1, "a", "b"))
        Assert.Throws(Of ArgumentException)(Sub() registry.Sort("size", True))
        registry.ClearInnovations()
        Assert.Null(registry.GetLatest())
        ' An empty registry gives an average age of 0 rather than dividing by zero.
        Assert.Equal(0.0, registry.GetAverageAgeDays())
        Assert.Contains("Latest Innovation: None", Capture(Sub() registry.PrintSummary()))
    End Sub

End Class
