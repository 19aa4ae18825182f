' Holds the settings and run statistics of one job as a serializable object. These cover the
' command line, HTTP request fields, process and keystroke targets, reminder and email options,
' per-unit calendar selections and execution counters. Each setting sits in a private field behind
' a public read/write property, so XmlSerializer reads and writes the job through those properties
' and through the one public field, TimeExceptions. The constructor fills in defaults before any
' property is assigned. Four Get functions turn dates and counters into display text, using a
' translated not-available word for unset values.
Imports System.ComponentModel
Imports System.Xml.Serialization


Namespace VisualCronService
''' <summary>
''' Serializable lets field-based formatters copy the private fields too. XmlSerializer ignores that
''' attribute and uses only the public properties and public fields.
''' </summary>
<Serializable(), Description("Unique id for the job")> Public Class Job

    ''' <summary>
    ''' Most private fields below back a property of similar name. XML element names come from the
    ''' properties, not these fields, so renaming a field leaves saved data readable, but renaming a
    ''' property changes the element it is stored under.
    ''' </summary>
    Dim strId As String
    Dim bolTest As Boolean
    Dim typJob As JobAPI.Types
    Dim strName As String
    Dim strDescription As String
    Dim typKillType As JobAPI.KillTypes
    Dim bolUseRunRandomValue As Boolean
    Dim intRunRandomValue As Integer
    Dim bolUseCredentials As Boolean
    ''' <summary>
    ''' Credentials are kept as raw byte arrays, not strings. UserName and PassWord hand out and
    ''' accept the array reference itself, so changing an element through either property changes
    ''' the value this job holds.
    ''' </summary>
    Dim bytUserName As Byte()
    Dim bytPassWord As Byte()
    Dim strDomain As String
    Dim typLogonType As JobAPI.LogonTypes
    Dim bolRemoveAfterExecution As Boolean
    Dim strCmdLine As String
    Dim strArguments As String
    Dim bolUseShellExecute As Boolean
    Dim bolUseWorkingDirectory As Boolean
    Dim strWorkingDirectory As String
    Dim bolUseKillAfterX As Boolean
    Dim intKillAfterX As Integer
    Dim typKillAfterXTimeType As JobAPI.TimeTypes
    Dim typKillAfterXKillType As JobAPI.KillTypes
    ''' <summary>
    ''' Uses the framework's ProcessPriorityClass enumeration, which the constructor starts at
    ''' Normal.
    ''' </summary>
    Dim typPriority As ProcessPriorityClass
    Dim strHTTPMethod As String
    Dim strHTTPURL As String
    Dim strHTTPParameters As String
    Dim intHTTPTimeOut As Integer
    Dim strHTTPNetworkCredential As String
    Dim bolPlayReminderSound As Boolean
    Dim strReminderSound As String
    Dim bolPopupMessage As Boolean
    Dim strPopupMessage As String
    Dim bolSendReminderEmail As Boolean
    Dim strReminderEmails As String
    Dim strProcessToKill As String
    Dim bolProcessToKillCaseSensitive As Boolean
    Dim typSendKeysType As JobAPI.SendKeysTypes
    Dim strSendToApplicationName As String
    Dim strSendToProcessName As String
    Dim strKeysToSend As String
    Dim bolSendKeysCaseSensitive As Boolean

    ''' <summary>
    ''' This is the only public field, so XmlSerializer writes it directly. XmlArrayItem declares
    ''' the untyped ArrayList's entries as strings, so each entry is written and read as a string
    ''' element. Items of any other type are outside that declaration.
    ''' </summary>
    <XmlArrayItem(GetType(String))> Public TimeExceptions As New ArrayList

    Dim bolRunMissed As Boolean
    Dim bolAllYears As Boolean
    Dim bolYearIsBetween As Boolean
    ''' <summary>
    ''' Each time unit has an All flag, an IsBetween flag with Start and Stop bounds, and an array.
    ''' These are stored independently. Nothing here checks that Start is not after Stop or that
    ''' bounds fit the array sizes.
    ''' </summary>
    Dim intYearBetweenStart As Integer
    Dim intYearBetweenStop As Integer
    ''' <summary>
    ''' VB upper bound 19 gives 20 Integer slots, indices 0 to 19. The other unit arrays hold on/off
    ''' flags, but this one holds numbers.
    ''' </summary>
    Dim intYears(19) As Integer
    Dim bolAllMonths As Boolean
    Dim bolMonthIsBetween As Boolean
    Dim intMonthBetweenStart As Integer
    Dim intMonthBetweenStop As Integer
    ''' <summary>
    ''' Upper bound 11 gives 12 flags, indices 0 to 11.
    ''' </summary>
    Dim bolMonths(11) As Boolean
    Dim bolAllDays As Boolean
    Dim bolDayType As Boolean
    Dim bolDayIsBetween As Boolean
    Dim intDayBetweenStart As Integer
    Dim intDayBetweenStop As Integer
    ''' <summary>
    ''' Upper bound 30 gives 31 flags, indices 0 to 30.
    ''' </summary>
    Dim bolDays(30) As Boolean
    ''' <summary>
    ''' Upper bound 6 gives 7 flags, indices 0 to 6.
    ''' </summary>
    Dim bolWeekDays(6) As Boolean
    Dim bolAllHours As Boolean
    Dim bolHourIsBetween As Boolean
    Dim intHourBetweenStart As Integer
    Dim intHourBetweenStop As Integer
    ''' <summary>
    ''' Upper bound 23 gives 24 flags, indices 0 to 23.
    ''' </summary>
    Dim bolHours(23) As Boolean
    Dim bolAllMinutes As Boolean
    Dim bolMinuteIsBetween As Boolean
    Dim intMinuteBetweenStart As Integer
    Dim intMinuteBetweenStop As Integer
    ''' <summary>
    ''' Upper bound 59 gives 60 flags, indices 0 to 59.
    ''' </summary>
    Dim bolMinutes(59) As Boolean
    Dim bolAllSeconds As Boolean
    ''' <summary>
    ''' 60 flags like the minutes array. The constructor sets index 0, so a new job starts with one
    ''' second selected.
    ''' </summary>
    Dim bolSeconds(59) As Boolean
    Dim bolSecondIsBetween As Boolean
    Dim intSecondBetweenStart As Integer
    Dim intSecondBetweenStop As Integer

    ''' <summary>
    ''' None of these is set by the constructor, so a new job starts with Status 0, every flag False
    ''' and every string Nothing.
    ''' </summary>
    Dim intStatus As Integer
    Dim bolRunOnce As Boolean
    Dim bolActive As Boolean
    Dim bolLogToFile As Boolean
    Dim bolRunHidden As Boolean
    Dim bolRedirectOutput As Boolean
    Dim bolAppendToFile As Boolean
    Dim strOutputFile As String
    Dim bolSendEmailStart As Boolean
    Dim bolSendEmailDone As Boolean
    Dim strToEmail As String
    Dim bolUseSendOutputToEmail As Boolean
    Dim strSendOutputToEmail As String
    Dim bolUseSendExitCodeEmail As Boolean
    Dim strSendExitCodeEmail As String
    Dim bolCheckIfRunning As Boolean
    Dim strJobProcessName As String

    ''' <summary>
    ''' Dates stay at Date.MinValue until assigned, and the Get functions treat that value as not
    ''' available.
    ''' </summary>
    Dim dteCreated As Date
    Dim dteModified As Date
    Dim dteLastRun As Date
    Dim dteNextRun As Date
    Dim lngNoExecutes As Long
    ''' <summary>
    ''' Stored at full precision; only the ExecutionTime getter rounds it.
    ''' </summary>
    Dim dblExecutionTime As Double


    <Description("Unique id for the job")> _
    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property Test() As Boolean
        Get
            Return Me.bolTest
        End Get
        Set(ByVal Value As Boolean)
            Me.bolTest = Value
        End Set
    End Property
    ''' <summary>
    ''' The constructor makes Execute the default job type.
    ''' </summary>
    Public Property Type() As JobAPI.Types
        Get
            Return Me.typJob
        End Get
        Set(ByVal Value As JobAPI.Types)
            Me.typJob = Value
        End Set
    End Property
    ''' <summary>
    ''' KillType is separate from KillAfterXKillType. The constructor starts this one at Kill and
    ''' the kill-after one at CloseMainWindow, so the two can differ.
    ''' </summary>
    Public Property KillType() As JobAPI.KillTypes
        Get
            Return Me.typKillType
        End Get
        Set(ByVal Value As JobAPI.KillTypes)
            Me.typKillType = Value
        End Set
    End Property
    Public Property KillAfterXKillType() As JobAPI.KillTypes
        Get
            Return Me.typKillAfterXKillType
        End Get
        Set(ByVal Value As JobAPI.KillTypes)
            Me.typKillAfterXKillType = Value
        End Set
    End Property
    ''' <summary>
    ''' A flag and its value are stored independently, as with UseWorkingDirectory and
    ''' WorkingDirectory. Turning the flag off keeps the value, and setting the value does not turn
    ''' the flag on.
    ''' </summary>
    Public Property UseRunRandomValue() As Boolean
        Get
            Return Me.bolUseRunRandomValue
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseRunRandomValue = Value
        End Set
    End Property
    Public Property RunRandomValue() As Integer
        Get
            Return Me.intRunRandomValue
        End Get
        Set(ByVal Value As Integer)
            Me.intRunRandomValue = Value
        End Set
    End Property
    Public Property UseCredentials() As Boolean
        Get
            Return Me.bolUseCredentials
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseCredentials = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the live array, not a copy, so edits made by the caller change the stored user name.
    ''' </summary>
    Public Property UserName() As Byte()
        Get
            Return Me.bytUserName
        End Get
        Set(ByVal Value As Byte())
            Me.bytUserName = value
        End Set
    End Property
    Public Property PassWord() As Byte()
        Get
            Return Me.bytPassWord
        End Get
        Set(ByVal Value As Byte())
            Me.bytPassWord = Value
        End Set
    End Property
    Public Property Domain() As String
        Get
            Return Me.strDomain
        End Get
        Set(ByVal Value As String)
            Me.strDomain = Value
        End Set
    End Property
    Public Property UseWorkingDirectory() As Boolean
        Get
            Return Me.bolUseWorkingDirectory
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseWorkingDirectory = Value
        End Set
    End Property
    Public Property WorkingDirectory() As String
        Get
            Return Me.strWorkingDirectory
        End Get
        Set(ByVal Value As String)
            Me.strWorkingDirectory = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to ProcessPriorityClass.Normal from the constructor. Any enumeration value is
    ''' accepted here.
    ''' </summary>
    Public Property Priority() As ProcessPriorityClass
        Get
            Return Me.typPriority
        End Get
        Set(ByVal Value As ProcessPriorityClass)
            Me.typPriority = Value
        End Set
    End Property
    Public Property ProcessToKill() As String
        Get
            Return Me.strProcessToKill
        End Get
        Set(ByVal Value As String)
            Me.strProcessToKill = Value
        End Set
    End Property
    Public Property ProcessToKillCaseSensitive() As Boolean
        Get
            Return Me.bolProcessToKillCaseSensitive
        End Get
        Set(ByVal Value As Boolean)
            Me.bolProcessToKillCaseSensitive = Value
        End Set
    End Property
    Public Property CheckIfRunning() As Boolean
        Get
            Return Me.bolCheckIfRunning
        End Get
        Set(ByVal Value As Boolean)
            Me.bolCheckIfRunning = Value
        End Set
    End Property
    Public Property JobProcessName() As String
        Get
            Return Me.strJobProcessName
        End Get
        Set(ByVal Value As String)
            Me.strJobProcessName = Value
        End Set
    End Property
    Public Property RedirectOutput() As Boolean
        Get
            Return Me.bolRedirectOutput
        End Get
        Set(ByVal Value As Boolean)
            Me.bolRedirectOutput = value
        End Set
    End Property
    Public Property AppendToFile() As Boolean
        Get
            Return Me.bolAppendToFile
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAppendToFile = Value
        End Set
    End Property
    Public Property OutputFile() As String
        Get
            Return Me.strOutputFile
        End Get
        Set(ByVal Value As String)
            Me.strOutputFile = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor does not stamp this date. A new job reads Date.MinValue, and GetCreatedDate
    ''' reports not available until a caller assigns the date.
    ''' </summary>
    Public Property DateCreated() As Date
        Get
            Return Me.dteCreated
        End Get
        Set(ByVal Value As Date)
            Me.dteCreated = Value
        End Set
    End Property
    Public Property DateModified() As Date
        Get
            Return Me.dteModified
        End Get
        Set(ByVal Value As Date)
            Me.dteModified = Value
        End Set
    End Property
    ''' <summary>
    ''' GetLastExecutedDate compares this with Date.MinValue to decide between a formatted date and
    ''' the not-available word.
    ''' </summary>
    Public Property DateLastExecution() As Date
        Get
            Return Me.dteLastRun
        End Get
        Set(ByVal value As Date)
            Me.dteLastRun = value
        End Set
    End Property
    Public Property DateNextExecution() As Date
        Get
            Return Me.dteNextRun
        End Get
        Set(ByVal value As Date)
            Me.dteNextRun = value
        End Set
    End Property
    ''' <summary>
    ''' A Long counter. GetNoExecutes shows zero as not available rather than as 0.
    ''' </summary>
    Public Property NoExecutes() As Long
        Get
            Return Me.lngNoExecutes
        End Get
        Set(ByVal value As Long)
            Me.lngNoExecutes = value
        End Set
    End Property
    ''' <summary>
    ''' The getter rounds to two decimals with Math.Round's default midpoint-to-even rule; for
    ''' example, a stored 12.3456 reads as 12.35. XmlSerializer reads through this getter, so a job
    ''' that is saved and reloaded keeps only those two decimals.
    ''' </summary>
    Public Property ExecutionTime() As Double
        Get
            Return Math.Round(Me.dblExecutionTime, 2)
        End Get
        Set(ByVal value As Double)
            Me.dblExecutionTime = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal Value As String)
            Me.strName = Value
        End Set
    End Property
    Public Property CmdLine() As String
        Get
            Return Me.strCmdLine
        End Get
        Set(ByVal Value As String)
            Me.strCmdLine = Value
        End Set
    End Property
    Public Property Arguments() As String
        Get
            Return Me.strArguments
        End Get
        Set(ByVal Value As String)
            Me.strArguments = Value
        End Set
    End Property
    Public Property UseShellExecute() As Boolean
        Get
            Return Me.bolUseShellExecute
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseShellExecute = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return Me.strDescription
        End Get
        Set(ByVal Value As String)
            Me.strDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, while KillAfterX starts at 1 and KillAfterXTimeType at Minute, so the
    ''' amount is ready before the flag is set.
    ''' </summary>
    Public Property UseKillAfterX() As Boolean
        Get
            Return Me.bolUseKillAfterX
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseKillAfterX = Value
        End Set
    End Property
    Public Property KillAfterX() As Integer
        Get
            Return Me.intKillAfterX
        End Get
        Set(ByVal Value As Integer)
            Me.intKillAfterX = Value
        End Set
    End Property
    Public Property KillAfterXTimeType() As JobAPI.TimeTypes
        Get
            Return Me.typKillAfterXTimeType
        End Get
        Set(ByVal Value As JobAPI.TimeTypes)
            Me.typKillAfterXTimeType = Value
        End Set
    End Property
    Public Property RunMissed() As Boolean
        Get
            Return Me.bolRunMissed
        End Get
        Set(ByVal Value As Boolean)
            Me.bolRunMissed = Value
        End Set
    End Property
    Public Property HTTPMethod() As String
        Get
            Return Me.strHTTPMethod
        End Get
        Set(ByVal Value As String)
            Me.strHTTPMethod = Value
        End Set
    End Property
    Public Property HTTPURL() As String
        Get
            Return Me.strHTTPURL
        End Get
        Set(ByVal Value As String)
            Me.strHTTPURL = Value
        End Set
    End Property
    Public Property HTTPParameters() As String
        Get
            Return Me.strHTTPParameters
        End Get
        Set(ByVal Value As String)
            Me.strHTTPParameters = Value
        End Set
    End Property
    ''' <summary>
    ''' An Integer whose unit this class does not fix. It stays 0 because the constructor leaves it
    ''' unset.
    ''' </summary>
    Public Property HTTPTimeOut() As Integer
        Get
            Return Me.intHTTPTimeOut
        End Get
        Set(ByVal Value As Integer)
            Me.intHTTPTimeOut = Value
        End Set
    End Property
    ''' <summary>
    ''' The only string the constructor initialises; every other string property reads Nothing until
    ''' assigned.
    ''' </summary>
    Public Property HTTPNetworkCredential() As String
        Get
            Return Me.strHTTPNetworkCredential
        End Get
        Set(ByVal Value As String)
            Me.strHTTPNetworkCredential = Value
        End Set
    End Property
    Public Property AllYears() As Boolean
        Get
            Return Me.bolAllYears
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAllYears = Value
        End Set
    End Property
    Public Property YearIsBetween() As Boolean
        Get
            Return Me.bolYearIsBetween
        End Get
        Set(ByVal Value As Boolean)
            Me.bolYearIsBetween = Value
        End Set
    End Property
    Public Property AllMonths() As Boolean
        Get
            Return Me.bolAllMonths
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAllMonths = Value
        End Set
    End Property
    Public Property YearBetweenStart() As Integer
        Get
            Return Me.intYearBetweenStart
        End Get
        Set(ByVal Value As Integer)
            Me.intYearBetweenStart = Value
        End Set
    End Property
    Public Property YearBetweenStop() As Integer
        Get
            Return Me.intYearBetweenStop
        End Get
        Set(ByVal Value As Integer)
            Me.intYearBetweenStop = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the live 20-slot array, so a caller that edits elements changes the job
    ''' in place. The setter stores whatever array it is given, of any length or Nothing, and
    ''' deserialization assigns an array whose length comes from the XML.
    ''' </summary>
    Public Property Years() As Integer()
        Get
            Return Me.intYears
        End Get
        Set(ByVal Value As Integer())
            Me.intYears = Value
        End Set
    End Property
    ''' <summary>
    ''' The property name has an s that the field lacks. Saved XML uses this property name, so
    ''' renaming the property would leave bolMonthIsBetween unset when existing data is read.
    ''' </summary>
    Public Property MonthsIsBetween() As Boolean
        Get
            Return Me.bolMonthIsBetween
        End Get
        Set(ByVal Value As Boolean)
            Me.bolMonthIsBetween = Value
        End Set
    End Property
    Public Property MonthBetweenStart() As Integer
        Get
            Return Me.intMonthBetweenStart
        End Get
        Set(ByVal Value As Integer)
            Me.intMonthBetweenStart = Value
        End Set
    End Property
    Public Property MonthBetweenStop() As Integer
        Get
            Return Me.intMonthBetweenStop
        End Get
        Set(ByVal Value As Integer)
            Me.intMonthBetweenStop = Value
        End Set
    End Property
    ''' <summary>
    ''' Same shared-reference behaviour as Years; the default array has 12 elements, all False.
    ''' </summary>
    Public Property Months() As Boolean()
        Get
            Return Me.bolMonths
        End Get
        Set(ByVal Value As Boolean())
            Me.bolMonths = Value
        End Set
    End Property
    Public Property AllDays() As Boolean
        Get
            Return Me.bolAllDays
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAllDays = Value
        End Set
    End Property
    Public Property DayType() As Boolean
        Get
            Return Me.bolDayType
        End Get
        Set(ByVal Value As Boolean)
            Me.bolDayType = Value
        End Set
    End Property
    Public Property DaysIsBetween() As Boolean
        Get
            Return Me.bolDayIsBetween
        End Get
        Set(ByVal Value As Boolean)
            Me.bolDayIsBetween = Value
        End Set
    End Property
    Public Property DayBetweenStart() As Integer
        Get
            Return Me.intDayBetweenStart
        End Get
        Set(ByVal Value As Integer)
            Me.intDayBetweenStart = Value
        End Set
    End Property
    Public Property DayBetweenStop() As Integer
        Get
            Return Me.intDayBetweenStop
        End Get
        Set(ByVal Value As Integer)
            Me.intDayBetweenStop = Value
        End Set
    End Property
    ''' <summary>
    ''' Same shared-reference behaviour; the default array has 31 elements, all False.
    ''' </summary>
    Public Property Days() As Boolean()
        Get
            Return Me.bolDays
        End Get
        Set(ByVal Value As Boolean())
            Me.bolDays = Value
        End Set
    End Property
    Public Property AllHours() As Boolean
        Get
            Return Me.bolAllHours
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAllHours = Value
        End Set
    End Property
    Public Property HoursIsBetween() As Boolean
        Get
            Return Me.bolHourIsBetween
        End Get
        Set(ByVal Value As Boolean)
            Me.bolHourIsBetween = Value
        End Set
    End Property
    Public Property HourBetweenStart() As Integer
        Get
            Return Me.intHourBetweenStart
        End Get
        Set(ByVal Value As Integer)
            Me.intHourBetweenStart = Value
        End Set
    End Property
    Public Property HourBetweenStop() As Integer
        Get
            Return Me.intHourBetweenStop
        End Get
        Set(ByVal Value As Integer)
            Me.intHourBetweenStop = Value
        End Set
    End Property
    ''' <summary>
    ''' Same shared-reference behaviour; the default array has 24 elements, all False.
    ''' </summary>
    Public Property Hours() As Boolean()
        Get
            Return Me.bolHours
        End Get
        Set(ByVal Value As Boolean())
            Me.bolHours = Value
        End Set
    End Property
    Public Property AllMinutes() As Boolean
        Get
            Return Me.bolAllMinutes
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAllMinutes = Value
        End Set
    End Property
    Public Property MinutesIsBetween() As Boolean
        Get
            Return Me.bolMinuteIsBetween
        End Get
        Set(ByVal Value As Boolean)
            Me.bolMinuteIsBetween = Value
        End Set
    End Property
    Public Property MinuteBetweenStart() As Integer
        Get
            Return Me.intMinuteBetweenStart
        End Get
        Set(ByVal Value As Integer)
            Me.intMinuteBetweenStart = Value
        End Set
    End Property
    Public Property MinuteBetweenStop() As Integer
        Get
            Return Me.intMinuteBetweenStop
        End Get
        Set(ByVal Value As Integer)
            Me.intMinuteBetweenStop = Value
        End Set
    End Property
    ''' <summary>
    ''' Same shared-reference behaviour; the default array has 60 elements, all False.
    ''' </summary>
    Public Property Minutes() As Boolean()
        Get
            Return Me.bolMinutes
        End Get
        Set(ByVal Value As Boolean())
            Me.bolMinutes = Value
        End Set
    End Property
    Public Property AllSeconds() As Boolean
        Get
            Return Me.bolAllSeconds
        End Get
        Set(ByVal Value As Boolean)
            Me.bolAllSeconds = Value
        End Set
    End Property
    ''' <summary>
    ''' Same shared-reference behaviour; the default array has element 0 True and the other 59
    ''' False.
    ''' </summary>
    Public Property Seconds() As Boolean()
        Get
            Return Me.bolSeconds
        End Get
        Set(ByVal Value As Boolean())
            Me.bolSeconds = Value
        End Set
    End Property
    Public Property SecondsIsBetween() As Boolean
        Get
            Return Me.bolSecondIsBetween
        End Get
        Set(ByVal Value As Boolean)
            Me.bolSecondIsBetween = Value
        End Set
    End Property
    Public Property SecondBetweenStart() As Integer
        Get
            Return Me.intSecondBetweenStart
        End Get
        Set(ByVal Value As Integer)
            Me.intSecondBetweenStart = Value
        End Set
    End Property
    Public Property SecondBetweenStop() As Integer
        Get
            Return Me.intSecondBetweenStop
        End Get
        Set(ByVal Value As Integer)
            Me.intSecondBetweenStop = Value
        End Set
    End Property
    ''' <summary>
    ''' A plain Integer with no values defined in this class; it starts at 0.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Return Me.intStatus
        End Get
        Set(ByVal Value As Integer)
            Me.intStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts False, because the constructor does not set it.
    ''' </summary>
    Public Property Active() As Boolean
        Get
            Return Me.bolActive
        End Get
        Set(ByVal Value As Boolean)
            Me.bolActive = Value
        End Set
    End Property
    Public Property LogToFile() As Boolean
        Get
            Return Me.bolLogToFile
        End Get
        Set(ByVal Value As Boolean)
            Me.bolLogToFile = Value
        End Set
    End Property
    Public Property RunOnce() As Boolean
        Get
            Return Me.bolRunOnce
        End Get
        Set(ByVal Value As Boolean)
            Me.bolRunOnce = Value
        End Set
    End Property
    Public Property RunHidden() As Boolean
        Get
            Return Me.bolRunHidden
        End Get
        Set(ByVal Value As Boolean)
            Me.bolRunHidden = Value
        End Set
    End Property
    Public Property SendEmailStart() As Boolean
        Get
            Return Me.bolSendEmailStart
        End Get
        Set(ByVal Value As Boolean)
            Me.bolSendEmailStart = Value
        End Set
    End Property
    Public Property SendEmailDone() As Boolean
        Get
            Return Me.bolSendEmailDone
        End Get
        Set(ByVal Value As Boolean)
            Me.bolSendEmailDone = Value
        End Set
    End Property
    Public Property ToEmail() As String
        Get
            Return Me.strToEmail
        End Get
        Set(ByVal Value As String)
            Me.strToEmail = Value
        End Set
    End Property
    Public Property PlayReminderSound() As Boolean
        Get
            Return Me.bolPlayReminderSound
        End Get
        Set(ByVal Value As Boolean)
            Me.bolPlayReminderSound = Value
        End Set
    End Property
    Public Property ReminderSound() As String
        Get
            Return Me.strReminderSound
        End Get
        Set(ByVal Value As String)
            Me.strReminderSound = Value
        End Set
    End Property
    ''' <summary>
    ''' The property adds a Use prefix that the field lacks. Saved XML follows the property name,
    ''' not bolPopupMessage.
    ''' </summary>
    Public Property UsePopupMessage() As Boolean
        Get
            Return Me.bolPopupMessage
        End Get
        Set(ByVal Value As Boolean)
            Me.bolPopupMessage = Value
        End Set
    End Property
    Public Property PopupMessage() As String
        Get
            Return Me.strPopupMessage
        End Get
        Set(ByVal Value As String)
            Me.strPopupMessage = Value
        End Set
    End Property
    Public Property SendReminderEmail() As Boolean
        Get
            Return Me.bolSendReminderEmail
        End Get
        Set(ByVal Value As Boolean)
            Me.bolSendReminderEmail = Value
        End Set
    End Property
    Public Property ReminderEmails() As String
        Get
            Return Me.strReminderEmails
        End Get
        Set(ByVal Value As String)
            Me.strReminderEmails = Value
        End Set
    End Property
    Public Property UseSendOutputToEmail() As Boolean
        Get
            Return Me.bolUseSendOutputToEmail
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseSendOutputToEmail = Value
        End Set
    End Property
    Public Property SendOutputToEmail() As String
        Get
            Return Me.strSendOutputToEmail
        End Get
        Set(ByVal Value As String)
            Me.strSendOutputToEmail = Value
        End Set
    End Property
    Public Property UseSendExitCodeEmail() As Boolean
        Get
            Return Me.bolUseSendExitCodeEmail
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseSendExitCodeEmail = Value
        End Set
    End Property
    Public Property SendExitCodeEmail() As String
        Get
            Return Me.strSendExitCodeEmail
        End Get
        Set(ByVal Value As String)
            Me.strSendExitCodeEmail = Value
        End Set
    End Property
    Public Property SendKeysType() As JobAPI.SendKeysTypes
        Get
            Return Me.typSendKeysType
        End Get
        Set(ByVal Value As JobAPI.SendKeysTypes)
            Me.typSendKeysType = Value
        End Set
    End Property
    Public Property SendToApplicationName() As String
        Get
            Return Me.strSendToApplicationName
        End Get
        Set(ByVal Value As String)
            Me.strSendToApplicationName = Value
        End Set
    End Property
    Public Property SendToProcessName() As String
        Get
            Return Me.strSendToProcessName
        End Get
        Set(ByVal Value As String)
            Me.strSendToProcessName = Value
        End Set
    End Property
    Public Property KeysToSend() As String
        Get
            Return Me.strKeysToSend
        End Get
        Set(ByVal Value As String)
            Me.strKeysToSend = Value
        End Set
    End Property
    Public Property SendKeysCaseSensitive() As Boolean
        Get
            Return Me.bolSendKeysCaseSensitive
        End Get
        Set(ByVal Value As Boolean)
            Me.bolSendKeysCaseSensitive = Value
        End Set
    End Property
    ''' <summary>
    ''' The constructor makes NetworkCredentialsOnly the default.
    ''' </summary>
    Public Property LogonType() As JobAPI.LogonTypes
        Get
            Return Me.typLogonType
        End Get
        Set(ByVal Value As JobAPI.LogonTypes)
            Me.typLogonType = Value
        End Set
    End Property
    Public Property RemoveAfterExecution() As Boolean
        Get
            Return Me.bolRemoveAfterExecution
        End Get
        Set(ByVal Value As Boolean)
            Me.bolRemoveAfterExecution = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns display text for DateCreated. CStr formats it with the current culture's date and
    ''' time patterns, so the same job shows different text under different cultures.
    ''' </summary>
    Public Function GetCreatedDate() As String
        Dim strDate As String
        ' CStr of a Date whose date part is the default gives only the time, in the current
        ' culture's long time format, so this line compares DateCreated with the unset value
        ' (year 1, midnight) itself rather than its text. When they match, the
        ' not-available text is returned instead of a date.
        If DateCreated = Date.MinValue Then
            ' The not-available text comes from Main.Translation using the key LBL_NOTAVAILABLE.
            ' The same call is repeated in all four Get functions.
            strDate = Main.Translation.GetWord("LBL_NOTAVAILABLE", 65535)
        Else
            strDate = CStr(DateCreated)
        End If
        Return strDate
    End Function
    ''' <summary>
    ''' Uses the same Date.MinValue test as GetCreatedDate. A job whose last-run date was never set
    ''' shows the not-available word instead of a bare midnight time.
    ''' </summary>
    Public Function GetLastExecutedDate() As String
        Dim strDate As String
        If DateLastExecution = Date.MinValue Then
            strDate = Main.Translation.GetWord("LBL_NOTAVAILABLE", 65535)
        Else
            strDate = CStr(DateLastExecution)
        End If
        Return strDate
    End Function
    ''' <summary>
    ''' Zero is the unset marker: NoExecutes = 0 gives the translated not-available word, while 7
    ''' gives "7". A value of 0 cannot be told apart from a counter that was reset to 0.
    ''' </summary>
    Public Function GetNoExecutes() As String
        Dim strNoExecutes As String
        If NoExecutes = 0 Then
            strNoExecutes = Main.Translation.GetWord("LBL_NOTAVAILABLE", 65535)
        Else
            strNoExecutes = NoExecutes.ToString
        End If
        Return strNoExecutes
    End Function
    ''' <summary>
    ''' Reads the already-rounded ExecutionTime, so the zero test applies after rounding. A stored
    ''' 0.004 rounds to 0 and shows not available, while 2.5678 becomes "2.57", a space and the
    ''' translated short seconds word. The decimal separator follows the current culture.
    ''' </summary>
    Public Function GetExecutionTime() As String
        Dim strTime As String
        If ExecutionTime = 0 Then
            strTime = Main.Translation.GetWord("LBL_NOTAVAILABLE", 65535)
        Else
            strTime = ExecutionTime.ToString + " " + Main.Translation.GetWord("DTE_SECONDS_SHORT", 65535)
        End If
        Return strTime
    End Function
    ''' <summary>
    ''' Defaults are assigned here, not in the field declarations. XmlSerializer calls this
    ''' parameterless constructor before applying stored values, so any setting missing from the XML
    ''' keeps the default set below.
    ''' </summary>
    Public Sub New()
        ' A fresh random GUID in its 36-character hyphenated text form. A deserialized job
        ' replaces it when its XML contains an Id.
        strId = Guid.NewGuid.ToString
        typJob = JobAPI.Types.Execute
        typKillType = JobAPI.KillTypes.Kill
        typLogonType = JobAPI.LogonTypes.NetworkCredentialsOnly
        bolUseShellExecute = False
        ' The kill-after amount starts at 1 with time type Minute; UseKillAfterX itself stays
        ' False.
        intKillAfterX = 1
        typKillAfterXTimeType = JobAPI.TimeTypes.Minute
        typKillAfterXKillType = JobAPI.KillTypes.CloseMainWindow
        typPriority = ProcessPriorityClass.Normal
        strHTTPNetworkCredential = ""
        ' AllYears is the only All flag set; AllMonths, AllDays, AllHours, AllMinutes and
        ' AllSeconds start False.
        bolAllYears = True
        ' Second 0 is the only selected entry; every other Boolean array starts all False and
        ' Years starts all zeros.
        bolSeconds(0) = True
    End Sub
End Class


End Namespace
