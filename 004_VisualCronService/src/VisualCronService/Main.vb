' Brings the scheduling service up, either by handing a service object to the host's service
' runner or, outside a separate domain, by running the same startup directly. Startup opens the
' log and loads settings, checks the license, and loads the translation project and language. Only
' then does it fill the shared STATUS, MONTHS and DAYS tables, because their names come from the
' translator. Jobs, time exceptions, conditions, notifications, certificates, key rings and
' credentials follow. Every job then gets its next execution time before missed runs are handled
' and the picker and putter threads start, and the socket server starts only after Startup
' returns.
Imports Babel
Imports System.Threading
Imports System.IO
Namespace VisualCronService
Partial Module Main
    Public Delegate Sub StartupDelegate()

    Public Translation As New Babel.Functions
    Public TimePutter As New clsTimePutter()
    ''' <summary>
    ''' Handles for the two worker threads; Startup starts them only after every loaded job has a
    ''' computed next execution date.
    ''' </summary>
    Public ThreadTimePicker As Thread
    Public ThreadTimePutter As Thread
    Public TimePicker As New clsTimePicker
    ''' <summary>
    ''' Slot index is the month number minus one, the same order MonthOK uses when it reads a job's
    ''' Months mask.
    ''' </summary>
    Public MONTHS(11) As MonthClass
    ''' <summary>
    ''' Has 31 slots, but InitDays fills only indexes 0 to 6, Monday first, so the higher slots stay
    ''' Nothing.
    ''' </summary>
    Public DAYS(30) As DayClass
    Public STATUS(2) As StatusCodeClass
    Public ERROR_FILE_NOT_FOUND As Integer = 2
    Public ERROR_ACCESS_DENIED As Integer = 5
    ''' <summary>
    ''' Started by StartService only once Startup has finished loading everything.
    ''' </summary>
    Private ssc As New SocketServerClass

    Public Sub main()
        ' A service host (mono-service) runs the program in a domain of its own and wants the
        ' service class; started plainly, the program runs the service itself.
        If AppDomain.CurrentDomain.IsDefaultAppDomain() Then
            StartService()
        Else
            System.ServiceProcess.ServiceBase.Run(New VisualCronService)
        End If
    End Sub

    ''' <summary>
    ''' The handler is attached before Startup so that unhandled exceptions raised during loading,
    ''' or later on the worker threads, reach the log.
    ''' </summary>
    Public Sub StartService()
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf ThreadException
        Startup()
        ssc.Start()
    End Sub

    ''' <summary>
    ''' Slots run from Monday (0) to Sunday (6), matching the weekday index DayOK computes. Id
    ''' follows .NET DayOfWeek numbering, so Sunday sits in slot 6 with Id 0.
    ''' </summary>
    Public Sub InitDays()
        Dim d As New DayClass
        d.Id = 1
        d.Name = Translation.GetWord("DTE_MONDAY", 65535)
        DAYS(0) = d
        Dim d2 As New DayClass
        d2.Id = 2
        d2.Name = Translation.GetWord("DTE_TUESDAY", 65535)
        DAYS(1) = d2
        Dim d3 As New DayClass
        d3.Id = 3
        d3.Name = Translation.GetWord("DTE_WEDNESDAY", 65535)
        DAYS(2) = d3
        Dim d4 As New DayClass
        d4.Id = 4
        d4.Name = Translation.GetWord("DTE_THURSDAY", 65535)
        DAYS(3) = d4
        Dim d5 As New DayClass
        d5.Id = 5
        d5.Name = Translation.GetWord("DTE_FRIDAY", 65535)
        DAYS(4) = d5
        Dim d6 As New DayClass
        d6.Id = 6
        d6.Name = Translation.GetWord("DTE_SATURDAY", 65535)
        DAYS(5) = d6
        Dim d0 As New DayClass
        d0.Id = 0
        d0.Name = Translation.GetWord("DTE_SUNDAY", 65535)
        DAYS(6) = d0
    End Sub

    ''' <summary>
    ''' Fills slot n with month n+1 and both its long and short translated names; for example, slot
    ''' 2 holds March with Id 3.
    ''' </summary>
    Public Sub InitMonths()
        Dim m1 As New MonthClass
        m1.Id = 1
        m1.Name = Translation.GetWord("DTE_JANUARY", 65535)
        m1.ShortName = Translation.GetWord("DTE_JANUARY_SHORT", 65535)
        MONTHS(0) = m1
        Dim m2 As New MonthClass
        m2.Id = 2
        m2.Name = Translation.GetWord("DTE_FEBRUARY", 65535)
        m2.ShortName = Translation.GetWord("DTE_FEBRUARY_SHORT", 65535)
        MONTHS(1) = m2
        Dim m3 As New MonthClass
        m3.Id = 3
        m3.Name = Translation.GetWord("DTE_MARS", 65535)
        m3.ShortName = Translation.GetWord("DTE_MARS_SHORT", 65535)
        MONTHS(2) = m3
        Dim m4 As New MonthClass
        m4.Id = 4
        m4.Name = Translation.GetWord("DTE_APRIL", 65535)
        m4.ShortName = Translation.GetWord("DTE_APRIL_SHORT", 65535)
        MONTHS(3) = m4
        Dim m5 As New MonthClass
        m5.Id = 5
        m5.Name = Translation.GetWord("DTE_MAY", 65535)
        m5.ShortName = Translation.GetWord("DTE_MAY_SHORT", 65535)
        MONTHS(4) = m5
        Dim m6 As New MonthClass
        m6.Id = 6
        m6.Name = Translation.GetWord("DTE_JUNE", 65535)
        m6.ShortName = Translation.GetWord("DTE_JUNE_SHORT", 65535)
        MONTHS(5) = m6
        Dim m7 As New MonthClass
        m7.Id = 7
        m7.Name = Translation.GetWord("DTE_JULY", 65535)
        m7.ShortName = Translation.GetWord("DTE_JULY_SHORT", 65535)
        MONTHS(6) = m7
        Dim m8 As New MonthClass
        m8.Id = 8
        m8.Name = Translation.GetWord("DTE_AUGUST", 65535)
        m8.ShortName = Translation.GetWord("DTE_AUGUST_SHORT", 65535)
        MONTHS(7) = m8
        Dim m9 As New MonthClass
        m9.Id = 9
        m9.Name = Translation.GetWord("DTE_SEPTEMBER", 65535)
        m9.ShortName = Translation.GetWord("DTE_SEPTEMBER_SHORT", 65535)
        MONTHS(8) = m9
        Dim m10 As New MonthClass
        m10.Id = 10
        m10.Name = Translation.GetWord("DTE_OCTOBER", 65535)
        m10.ShortName = Translation.GetWord("DTE_OCTOBER_SHORT", 65535)
        MONTHS(9) = m10
        Dim m11 As New MonthClass
        m11.Id = 11
        m11.Name = Translation.GetWord("DTE_NOVEMBER", 65535)
        m11.ShortName = Translation.GetWord("DTE_NOVEMBER_SHORT", 65535)
        MONTHS(10) = m11
        Dim m12 As New MonthClass
        m12.Id = 12
        m12.Name = Translation.GetWord("DTE_DECEMBER", 65535)
        m12.ShortName = Translation.GetWord("DTE_DECEMBER_SHORT", 65535)
        MONTHS(11) = m12
    End Sub 'InitMonths

    ''' <summary>
    ''' Writes a single error entry that combines the exception text, its source, any inner
    ''' exception and the sender's type.
    ''' </summary>
    Public Sub ThreadException(ByVal sender As [Object], ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = CType(e.ExceptionObject, Exception)
        LogAPI.Log(LogAPI.EventType.Err, "Global threadexception: " & ex.ToString & ", source: " & ex.Source.ToString & ", inner exception: " & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString) & ", sender: " & sender.GetType.ToString, Nothing)
    End Sub

    ''' <summary>
    ''' Order matters here. The log file is set up before most entries are written, and settings
    ''' load before anything reads them. The translator is ready before the name tables are filled,
    ''' and job dates are set before the worker threads start.
    ''' </summary>
    Public Sub Startup()
        LogAPI.LogStart(LogAPI.EventType.Debug, "Startup function called")
        LogAPI.InitLogFile()
        LogAPI.LogStart(LogAPI.EventType.Debug, "Trying to load settings")
        SettingsAPI.Load()
        LogAPI.Log(LogAPI.EventType.Info, "VisualCron - Server: " & SettingsAPI.ServerVersion & " - build: " & SettingsAPI.Build & " - protocol: " & SettingsAPI.ProtocolVersion, Nothing)
        SettingsAPI.GetComputerName()
        ActivationAPI.SetHDSerial()
        ActivationAPI.VerifyLicense()
        LogAPI.Log(LogAPI.EventType.Info, "License status: " & SettingsAPI.LicenseStatus.ToString, Nothing)
        If SettingsAPI.LicenseStatus = LicenseClass.LicStatus.Trial Then
            ' TimeSpan.Days truncates and negative results are clamped to zero. With 2 days 23
            ' hours left the log shows 2, and a trial that ended three days ago shows 0.
            Dim tspDifference As TimeSpan = SettingsAPI.TrialEndTime.Subtract(Now)
            Dim ndays As Integer = tspDifference.Days
            If ndays < 0 Then
                ndays = 0
            End If
            LogAPI.Log(LogAPI.EventType.Info, "Days left for trial: " & ndays.ToString & " (" & SettingsAPI.TrialEndTime.ToString("yyyy-MM-dd HH:mm:ss") & ")", Nothing)
        End If

        'Init ra
        LogAPI.Log(LogAPI.EventType.Debug, "Init RA", Nothing)
        RunAs.Init("<RUNAS_LICENSE_KEY>")


        'Load language

        Try
            ' Trailing slashes of either kind are trimmed and the platform separator is appended.
            ' Where that separator is "/", a base of "/opt/app/" or "/opt/app" both give
            ' "/opt/app/", with exactly one separator.
            Translation.StartupPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c) & IO.Path.DirectorySeparatorChar
            Translation.LoadProject("vc_lang.xml")
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Could not load language project file: " & ex.ToString, Nothing)
        End Try

        LogAPI.Log(LogAPI.EventType.Debug, "Loading language", Nothing)

        ' Separate Try blocks let startup continue when either translation step fails; the name
        ' tables are then filled from whatever GetWord returns.
        Try
            Translation.LoadLanguages(SettingsAPI.ServerLanguageId)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Could not load languagefile: " & ex.ToString, Nothing)
        End Try

        AddStatusCodes()
        InitMonths()
        InitDays()


        Try
            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\settings\timeexceptions.xml") Then
                XML.LoadTimeExceptions()
            End If
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error loading timeexceptions: " & ex.ToString, Nothing)
        End Try

        Try
            ' These four loaders share one Try, so an exception in an earlier one skips the
            ' loaders after it.
            ConditionsAPI.Load()
            NotificationsAPI.Load()
            CertificatesAPI.Load()
            PGPKeyRingsAPI.Load()
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error loading conditions, notifications, certificates or PGP key rings: " & ex.ToString, Nothing)
        End Try


        Try
            CredentialManagement.CredentialStore.LoadCredentials(String.Empty, False, False)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error loading networkcredentials: " & ex.ToString, Nothing)
        End Try

        Try
            ' When no jobs file exists, one is first written from the current job table, so
            ' LoadJobs finds a file to read.
            If Not File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\jobs.xml") Then
                XML.SaveJobs()
            End If
            XML.LoadJobs()

        Catch ex As FileNotFoundException
            LogAPI.Log(LogAPI.EventType.Err, "Could not load jobs (no jobfile defined?): " & ex.ToString, Nothing)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Could not load jobs: " & ex.ToString, Nothing)
        End Try

        ' Each job's next run is computed from the current time; CalcNextExecution yields
        ' Date.MinValue when it finds no match.
        For Each de As DictionaryEntry In JobAPI.Jobs
            Dim j As Job = CType(de.Value, Job)
            j.DateNextExecution = CalcNextExecution(Now, j)
        Next
        JobAPI.RunMissed()

        ' Started only after next execution dates are set and missed runs are handled.
        StartTimePickerThread()
        StartTimePutterThread()

        FunctionsAPI.FlushMemory()
        FunctionsAPI.Init()

        LogAPI.Log(LogAPI.EventType.Debug, "Startup finished", Nothing)
    End Sub

    Private Sub AddStatusCodes()
        ' STATUS order decides meaning: 0 is inactive, 1 is active and 2 is executing.
        Dim inactive As New StatusCodeClass
        Dim executing As New StatusCodeClass
        Dim active As New StatusCodeClass
        inactive.Status = Translation.GetWord("STS_INACTIVE", 65535)
        STATUS(0) = inactive
        active.Status = Translation.GetWord("STS_ACTIVE", 65535)
        STATUS(1) = active
        executing.Status = Translation.GetWord("STS_EXECUTING", 65535)
        STATUS(2) = executing
    End Sub

End Module
End Namespace

Namespace VisualCronService
''' <summary>
''' Holds one translated status label; AddStatusCodes creates the three instances stored in STATUS.
''' </summary>
Friend Class StatusCodeClass
    Private strStatus As String

    Public Property Status() As String
        Get
            Return strStatus
        End Get
        Set(Value As String)
            strStatus = Value
        End Set
    End Property

End Class
End Namespace
