' Holds a license status and a trial end time that assembly code sets through Friend setters, and
' derives validity, display text and status parsing from them. IsLicenseValid and
' GetLicenseStatusText both branch on the status and read TrialEndTime only for Trial.
' ParseLicenseStatus turns a status name into a value that the setter can store.
Imports VisualCron

Namespace VisualCronAPI
<ComClass()> _
Public Class License
    ''' <summary>
    ''' The public parameterless constructor lets COM clients create the class through the ComClass
    ''' attribute.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Defaults to Trial while _trialEndTime defaults to Date.MinValue, so a new instance reports
    ''' an invalid license until the end time is set.
    ''' </summary>
    Private _licenseStatus As VisualCron.LicenseClass.LicStatus = VisualCron.LicenseClass.LicStatus.Trial
    Public Property LicenseStatus() As VisualCron.LicenseClass.LicStatus
        Get
            Return _licenseStatus
        End Get
        Friend Set(ByVal Value As VisualCron.LicenseClass.LicStatus)
            _licenseStatus = Value
        End Set
    End Property
    <VisualCron.DoNotObfuscate()> _
    Public Class TrialTimeExpired
        Inherits Exception
        Public Sub New()
            MyBase.New(StringDecoder.v("VAByAGkAYQBsACAAdABpAG0AZQAgAG8AbgAgAHMAZQByAHYAZQByACAAYQBzACAAZQB4AHAAaQByAGUAZAAuACAAUABsAGUAYQBzAGUAIAByAGUAbgBlAHcAIABsAGkAYwBlAG4AcwBlACAAYQB0ACAAaAB0AHQAcAA6AC8ALwB3AHcAdwAuAHYAaQBzAHUAYQBsAGMAcgBvAG4ALgBjAG8AbQAvAGwAaQBjAGUAbgBzAGUA"))
        End Sub
    End Class

    Private _trialEndTime As Date
    Public Property TrialEndTime() As Date
        Get
            Return _trialEndTime
        End Get
        Friend Set(ByVal Value As Date)
            _trialEndTime = Value
        End Set
    End Property
    Friend Function IsLicenseValid() As Boolean

        Select Case Me.LicenseStatus

            Case LicenseClass.LicStatus.Activated
                Return True
            Case LicenseClass.LicStatus.Trial

                ' Compare returns zero or more when the end time is now or later. For example, an
                ' end time one minute ahead gives 1, so the trial counts as valid, while one
                ' minute past gives -1 and control falls through to Return False.
                Dim c As Integer = Date.Compare(Me.TrialEndTime, Now)

                If c >= 0 Then Return True

        End Select

        Return False

    End Function
    Friend Function GetLicenseStatusText() As String

        Select Case Me.LicenseStatus

            Case LicenseClass.LicStatus.Activated

                Dim encoded As String = "TABpAGMAZQBuAHMAZQAgAHMAdABhAHQAdQBzADoAIABBAGMAdABpAHYAYQB0AGUAZAA="
                Return StringDecoder.v(encoded)

            Case LicenseClass.LicStatus.Trial

                Dim encodedPrefix As String = "TABpAGMAZQBuAHMAZQAgAHMAdABhAHQAdQBzADoAIABUAHIAaQBhAGwAIAAtACAAZQBuAGQAcwAgAGEAdAA6ACAA"
                Dim endTime As Date = Me.TrialEndTime
                ' ToString formats the date with the current culture, so this text varies with
                ' machine settings.
                Dim endTimeText As String = endTime.ToString
                Dim statusText As String = StringDecoder.v(encodedPrefix) & endTimeText
                Return statusText

        End Select

        Dim unknownEncoded As String = "TABpAGMAZQBuAHMAZQAgAHMAdABhAHQAdQBzADoAIABVAG4AawBuAG8AdwBuAA=="
        Return StringDecoder.v(unknownEncoded)

    End Function

    ''' <summary>
    ''' A name that matches neither decoded string also maps to Trial, so unrecognised input can
    ''' never yield Activated.
    ''' </summary>
    Friend Function ParseLicenseStatus(ByVal statusName As String) As VisualCron.LicenseClass.LicStatus

        Select Case statusName

            Case StringDecoder.v("VAByAGkAYQBsAA==")
                Return LicenseClass.LicStatus.Trial

            Case StringDecoder.v("QQBjAHQAaQB2AGEAdABlAGQA")
                Return LicenseClass.LicStatus.Activated

        End Select

        Return LicenseClass.LicStatus.Trial

    End Function
End Class
End Namespace
