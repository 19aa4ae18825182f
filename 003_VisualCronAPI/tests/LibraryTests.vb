Imports VisualCronAPI.Babel

' One test per job of the library that runs without a server.
Public Class LibraryTests

    Private Shared Function TempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "vcapi-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d & Path.DirectorySeparatorChar
    End Function

    ' The library reads its data as "<base folder>" & name, counting on the trailing separator that
    ' a program's base folder has. The xunit host gives the folder without it, so the shipped files
    ' are also put where the library then looks (beside the folder).
    Private Shared Sub PlaceShipped(ParamArray names As String())
        Dim base As String = AppDomain.CurrentDomain.BaseDirectory
        For Each n As String In names
            If Not System.IO.File.Exists(base & n) Then System.IO.File.Copy(Path.Combine(base, n), base & n)
        Next
    End Sub

    ' Babel reads "<folder><prefix><file name>"; the prefix is the code's own hidden string.
    Private Const LangPrefix As String = "XABsAGEAbgBnAFwA"

    Private Shared Sub WriteLanguage(dir As String, file As String, id As Integer, words As String)
        System.IO.File.WriteAllText(dir & LangPrefix & file,
            "<Language Id=""" & id & """ LongName=""L" & id & """ LeftToRight=""true""><FileName>" & file & "</FileName>" & words & "</Language>")
    End Sub

    <Fact>
    Public Sub Babel_loads_project_and_languages_and_translates()
        Dim dir As String = TempDir()
        System.IO.File.WriteAllText(dir & LangPrefix & "p.xml",
            "<Project><DefaultLanguageId>1</DefaultLanguageId>" &
            "<AvailLang Id=""1"" LongName=""One""><FileName>one.xml</FileName></AvailLang>" &
            "<AvailLang Id=""2"" LongName=""Two""><FileName>two.xml</FileName></AvailLang></Project>")
        WriteLanguage(dir, "one.xml", 1, "<Words Tag=""A""><Content>a-one</Content></Words><Words Tag=""B""><Content>b-one</Content></Words>")
        WriteLanguage(dir, "two.xml", 2, "<Words Tag=""A""><Content>a-two</Content></Words>")

        Dim f As New Functions With {.StartupPath = dir}
        Dim p As Project = f.LoadProject("p.xml")
        f.LoadLanguages(2)

        Assert.Equal(2, p.AvailLang.Count)
        Assert.Equal(2, f.GetLangId("Two"))
        Assert.Equal("a-two", f.GetWord("A"))          ' primary language
        Assert.Equal("b-one", f.GetWord("B"))          ' default language fills the gap
        Assert.Equal("C", f.GetWord("C"))              ' unknown tag comes back as is
        Assert.StartsWith("a-t", f.GetWord("A", 3))    ' cropped to the length asked
    End Sub

    <Fact>
    Public Sub LangAPI_texts_come_from_the_shipped_language()
        PlaceShipped("XABsAGEAbgBnAFwAdgBjAF8AbABhAG4AZwAuAHgAbQBsAA==", "XABsAGEAbgBnAFwAen.xml")
        LangAPI.LoadProject()
        LangAPI.LoadLanguages(1)
        ' The shipped language holds no words, so each text is its tag, and the two differ.
        Assert.NotEqual(LangAPI.GetYesNo(True), LangAPI.GetYesNo(False))
        Assert.Equal(LangAPI.GetYesNo(True), LangAPI.GetYesNo(True))
    End Sub

    <Fact>
    Public Sub ExitCodes_describe_codes_from_the_data_file()
        PlaceShipped("ZABhAHQAYQBcAEUAeABpAHQAQwBvAGQAZQBzAC4AeABtAGwA")
        ExitCodes.Load()
        Assert.Equal("The system cannot find the file specified.", ExitCodes.GetDescription(2))
        Assert.Contains("4242", ExitCodes.GetDescription(4242))      ' not in the file: a "not found" text
    End Sub

    <Fact>
    Public Sub ExitCodes_without_loaded_data_give_the_not_found_text()
        Dim field = GetType(ExitCodes).GetField("exitCodeData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim saved As Object = field.GetValue(Nothing)
        field.SetValue(Nothing, New Data.DataSet())                  ' as before any Load
        Try
            Assert.Contains("4242", ExitCodes.GetDescription(4242))
        Finally
            field.SetValue(Nothing, saved)
        End Try
    End Sub

    <Fact>
    Public Sub FunctionsAPI_matches_wildcards()
        Assert.True(FunctionsAPI.Match("rep*.t?t", "report.txt"))
        Assert.False(FunctionsAPI.Match("rep*.t?t", "report.csv"))
        Assert.True(FunctionsAPI.Match("REP*", "report", False))
        Assert.False(FunctionsAPI.Match("REP*", "report", True))
    End Sub

    <Fact>
    Public Sub SearchAPI_finds_and_replaces()
        Dim dir As String = TempDir()
        System.IO.File.WriteAllText(dir & "a.txt", "hello world")
        System.IO.File.WriteAllText(dir & "b.txt", "bye")
        System.IO.File.WriteAllText(dir & "c.log", "hello")
        Dim ff As New VisualCron.FileFilterClass With {.SourceFolder = dir, .IncludeFileMask = "*.txt", .IncludeAllAttributes = True,
                                                       .CheckContent = True, .Content = "hello"}
        Dim found As List(Of String) = SearchAPI.FindFiles(ff)
        Assert.Equal({dir & "a.txt"}, found.ToArray())
        ff.CaseSensitive = True
        Assert.Equal(found, SearchAPI.FindFiles(ff))
        ff.IncludeFileMask = "a.t?t"
        Assert.Equal(found, SearchAPI.FindFiles(ff))
        ff.ExcludeFiles = True
        ff.ExcludeFileMask = "a.txt"
        Assert.Empty(SearchAPI.FindFiles(ff))
        ff.ExcludeFiles = False
        ff.IncludeFileMaskIsRegEx = True
        ff.IncludeFileMask = "[ab]\.txt$"
        Assert.Equal(found, SearchAPI.FindFiles(ff))

        Assert.Equal(found, SearchAPI.ReplaceInFiles(found, "world", "there", Nothing, False))
        Assert.Equal("hello there", System.IO.File.ReadAllText(dir & "a.txt"))
    End Sub

    <Fact>
    Public Sub SearchAPI_size_and_date_filters_keep_files_inside_the_limits()
        Dim dir As String = TempDir()
        System.IO.File.WriteAllText(dir & "small.txt", New String("x"c, 10))
        System.IO.File.WriteAllText(dir & "big.txt", New String("x"c, 3000))
        System.IO.File.WriteAllText(dir & "old.txt", New String("x"c, 2000))
        System.IO.File.SetLastWriteTime(dir & "old.txt", Now.AddDays(-10))
        Dim ff As New VisualCron.FileFilterClass With {.SourceFolder = dir, .IncludeFileMask = "*.txt", .IncludeAllAttributes = True,
                                                       .UseLargerThanSize = True, .LargerThanSize = 1, .LargerThanSizeType = VisualCron.FileFilterClass.SizeT.Kb}
        Dim found As List(Of String) = SearchAPI.FindFiles(ff)
        found.Sort()
        Assert.Equal({dir & "big.txt", dir & "old.txt"}, found.ToArray())

        ff.UseNewerThan = True
        ff.NewerThanDate = Now.AddDays(-1)
        Assert.Equal({dir & "big.txt"}, SearchAPI.FindFiles(ff).ToArray())

        ff.UseNewerThan = False
        ff.UseOlderThan = True
        ff.OlderThanDate = Now.AddDays(-1)
        Assert.Equal({dir & "old.txt"}, SearchAPI.FindFiles(ff).ToArray())
    End Sub

    <Fact>
    Public Sub TimeAPI_names_months_and_days()
        TimeAPI.InitMonths()
        TimeAPI.InitDays()
        Assert.Equal(12, TimeAPI.MONTHS(11).Id)
        Assert.NotEqual(TimeAPI.MONTHS(0).Name, TimeAPI.MONTHS(0).ShortName)
        Assert.NotEqual(TimeAPI.MONTHS(0).Name, TimeAPI.MONTHS(1).Name)
        Assert.Equal(1, TimeAPI.DAYS(0).Id)
        Assert.Equal(0, TimeAPI.DAYS(6).Id)
        Assert.Null(TimeAPI.DAYS(7))
    End Sub

    <Fact>
    Public Sub StringCodec_round_trips()
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(New String("z"c, 500))
        Dim packed As Byte() = App.Compression.StringCodec.Compress(bytes)
        Assert.True(packed.Length < bytes.Length)
        Assert.Equal(bytes, App.Compression.StringCodec.Decompress(packed))
        Assert.Equal("Grüße", App.Compression.StringCodec.DecodeFromCompressedBase64(App.Compression.StringCodec.CompressToBase64("Grüße")))
    End Sub

    <Fact>
    Public Sub UniqueNameGenerator_keeps_base_and_makes_others_unique()
        Dim g As New Naming.Generation.UniqueNameGenerator()
        g.SetUniqueNames("job")
        Assert.Equal("job", g.GetBaseName)
        Assert.StartsWith("job", g.GetSecondaryName)
        Assert.NotEqual(g.GetSecondaryName, g.GetTertiaryName)
        Assert.Equal("x", g.SetAllNames("x").GetTertiaryName)
    End Sub

    <Fact>
    Public Sub ExceptionHandler_raises_to_listeners_and_LogAPI_logs_event_and_daily_file()
        Dim seen As Exception = Nothing
        Dim logged As New List(Of String)
        Dim onEx As ExceptionHandler.DelegateThrowException = Sub(e) seen = e
        Dim onLog As LogAPI.DelegateOnLog = Sub(t, m) logged.Add(t.ToString() & "|" & m)
        AddHandler ExceptionHandler.EventThrowException, onEx
        AddHandler LogAPI.EventOnLog, onLog
        Dim c As New Client()
        c.LogToFile = True
        Dim marker As String = "marker-" & Guid.NewGuid().ToString("N")
        Try
            ExceptionHandler.RaiseException(New InvalidOperationException(marker))
        Finally
            RemoveHandler ExceptionHandler.EventThrowException, onEx
            RemoveHandler LogAPI.EventOnLog, onLog
            c.LogToFile = False
        End Try

        Assert.Equal(marker, seen.Message)
        Assert.Contains("Err|" & marker, logged)
        ' The day's file: "<base>" & folder & name & year & ... (names as the code gives them).
        Dim logFile As String = AppDomain.CurrentDomain.BaseDirectory & "LwBsAG8AZwAvAA==" & "bABvAGcAXwBhAHAAaQA=" & Now.Year.ToString()
        Dim files As String() = Directory.GetFiles(Path.GetDirectoryName(logFile), Path.GetFileName(logFile) & "*")
        Assert.Contains(files, Function(f) System.IO.File.ReadAllText(f).Contains(marker))
    End Sub
End Class
