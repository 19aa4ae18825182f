' Computes a job's next run time by moving a candidate date forward one field at a time, from year
' down to second. Each field is tested against the job's masks through the check functions at the
' end. Labels 1 to 4 open the month, day, hour and minute stages. When a stage runs out of
' candidates, it steps back to where it began, adds one of the next larger unit and jumps to an
' earlier stage. Date.MinValue signals that no time was found: past the twenty-year limit, on an
' exhausted month scan, on a second restart, or after any exception.
Namespace VisualCronService
Module NextExecutionTime
    Public Function CalcNextExecution(dteStarted As Date, ByRef j As Job) As Date
        ' dteRealTime stays one second after the start. Each stage compares a single field of the
        ' candidate with it to choose between scanning on from the candidate's current value and
        ' scanning from the start of that unit.
        Dim dteCurrent As Date = dteStarted
        Dim dteRealTime As Date = dteStarted
        Dim restarted As Boolean
        LogAPI.Log(LogAPI.EventType.Debug, "Calculating next execution for job: " & j.Name, j.Id)
        ' Starting one second later means a job that matches the current second is scheduled for
        ' its next match, not for now.
        dteCurrent = dteCurrent.AddSeconds(1)
        dteRealTime = dteRealTime.AddSeconds(1)
        Try
            ' If Years holds no later year, AddYears eventually runs past Date.MaxValue and
            ' throws, and the Catch returns Date.MinValue.
            While YearOK(dteCurrent, j) = False 'Fix year
                dteCurrent = dteCurrent.AddYears(1)
            End While
            ' Once the year has moved on, the search restarts at 1 January 00:00 of that year.
            If dteCurrent > dteRealTime Then
                dteCurrent = New Date(dteCurrent.Year, 1, 1, 0, 0, 0) 'Reset to first of month for setting next available month
            End If
            'Begin month
1:
            ' Backtracking jumps to this label can keep pushing the year forward; a search started
            ' in year Y gives up once the candidate reaches year Y+21.
            If dteCurrent.Year > dteStarted.Year + 20 Then
                'We reached infinite loop
                Return Date.MinValue
            End If
            ' Within the current year, the month scan also rechecks YearOK because AddMonths can
            ' cross into the next year. A December-only job checked in March takes 9 steps. An
            ' empty Months mask exceeds the 20-step cap and yields Date.MinValue.
            If dteCurrent.Year = dteRealTime.Year Then
                Dim i As Integer = 0
                While YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddMonths(1)
                    i = i + 1
                    If i > 20 Then
                        Return Date.MinValue
                    End If
                End While
                ' Moving to a later month resets to day 1 at midnight so the day stage scans the
                ' whole month; staying in the current month keeps the time.
                If dteCurrent > dteRealTime Then
                    dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, 1, 0, 0, 0)
                End If
            Else
                ' In a later year, months are scanned from January. A candidate pushed past
                ' December into a disallowed year is caught by the year check that follows.
                dteCurrent = New Date(dteCurrent.Year, 1, 1, 0, 0, 0)
                Dim i As Integer = 0
                While MonthOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddMonths(1)
                    i = i + 1
                    If i > 20 Then
                        Return Date.MinValue
                    End If
                End While
            End If

            'Begin year
            If YearOK(dteCurrent, j) = False Then
                ' restarted is never reset, so the whole search allows only one of these restarts; a
                ' second one gives up.
                If restarted = True Then
                    'Error
                    Return Date.MinValue
                End If
                restarted = True
                ' The restart moves to 1 January of the following year and repeats the month
                ' stage.
                dteCurrent = dteCurrent.AddYears(1)
                dteCurrent = New Date(dteCurrent.Year, 1, 1, 0, 0, 0)
                GoTo 1
            End If
            'Begin month
2:
            ' Day stage: in the current month the scan starts at the candidate's own day and
            ' rechecks year and month, since stepping by days can leave the month.
            If dteCurrent.Month = dteRealTime.Month Then
                Dim i As Integer = 0
                While YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddDays(1)
                    i = i + 1
                    ' Worked case: a job allowing only day 31 in any month, with the candidate on
                    ' April 5. After 32 steps the candidate backs off to April 5, becomes May 5
                    ' and returns to label 1, which resets it to May 1. The day stage then scans
                    ' from May 1 and stops on May 31.
                    If i > 31 Then 'Couldnt find any days this month, try the next month
                        dteCurrent = dteCurrent.AddDays(-i)
                        dteCurrent = dteCurrent.AddMonths(1)
                        GoTo 1
                    End If
                End While
                ' A later day starts at midnight so the hour stage scans it from hour 0.
                If dteCurrent > dteRealTime Then
                    dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, 0, 0, 0)
                End If
            Else
                ' In a later month the scan starts at day 1; 31 steps cover any month length.
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, 1, 0, 0, 0)
                Dim i As Integer = 0
                While DayOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddDays(1)
                    i = i + 1
                    If i > 31 Then
                        dteCurrent = dteCurrent.AddDays(-i)
                        dteCurrent = dteCurrent.AddMonths(1)
                        GoTo 1
                    End If
                End While
            End If
            ' The day scan may have crossed into a month or year the job does not allow; the
            ' restart resumes from the first of the next month.
            If YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Then
                If restarted = True Then
                    'Error
                    Return Date.MinValue
                End If
                restarted = True
                dteCurrent = dteCurrent.AddMonths(1)
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, 1, 0, 0, 0)
                GoTo 1
            End If

            'Begin Day
3:
            ' Hour stage, capped at 24 steps; on running out of hours it adds a day and returns to
            ' the day stage at label 2.
            If dteCurrent.Day = dteRealTime.Day Then
                Dim i As Integer = 0
                While YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False Or HourOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddHours(1)
                    i = i + 1
                    If i > 24 Then
                        dteCurrent = dteCurrent.AddHours(-i)
                        dteCurrent = dteCurrent.AddDays(1)
                        GoTo 2
                    End If
                End While
                ' A later hour starts at minute 0 so the minute stage scans all of it.
                If dteCurrent > dteRealTime Then
                    dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, 0, 0)
                End If
            Else
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, 0, 0, 0)
                Dim i As Integer = 0
                While HourOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddHours(1)
                    i = i + 1
                    If i > 24 Then
                        dteCurrent = dteCurrent.AddHours(-i)
                        dteCurrent = dteCurrent.AddDays(1)
                        GoTo 2
                    End If
                End While
            End If
            ' Consistency check for the date fields after the hour scan; the restart resumes on
            ' the following day at label 1.
            If YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False Then
                If restarted = True Then
                    'Error
                    Return Date.MinValue
                End If
                restarted = True
                dteCurrent = dteCurrent.AddDays(1)
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, 1, 0, 0)
                GoTo 1
            End If
            'Begin hour

4:
            ' Minute stage, capped at 60 steps before it moves to the next hour and returns to
            ' label 3.
            If dteCurrent.Hour = dteRealTime.Hour Then
                Dim i As Integer = 0
                While YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False Or HourOK(dteCurrent, j) = False Or MinuteOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddMinutes(1)
                    i = i + 1
                    If i > 60 Then
                        dteCurrent = dteCurrent.AddMinutes(-i)
                        dteCurrent = dteCurrent.AddHours(1)
                        GoTo 3
                    End If
                End While
                If dteCurrent > dteRealTime Then
                    dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, dteCurrent.Minute, 0)
                End If
            Else
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, 0, 0)
                Dim i As Integer = 0
                While MinuteOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddMinutes(1)
                    i = i + 1
                    If i > 60 Then
                        dteCurrent = dteCurrent.AddMinutes(-i)
                        dteCurrent = dteCurrent.AddHours(1)
                        GoTo 3
                    End If
                End While
            End If
            If YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False Or HourOK(dteCurrent, j) = False Then
                If restarted = True Then
                    'Error
                    Return Date.MinValue
                End If
                restarted = True
                dteCurrent = dteCurrent.AddHours(1)
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, 0, 0)
                GoTo 1
            End If

            'Begin Minute

            If dteCurrent.Minute = dteRealTime.Minute Then
                ' Second stage: in the current minute the scan rechecks every larger field. After
                ' 60 failed steps it moves to the next minute and returns to label 4.
                Dim i As Integer = 0
                While YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False Or HourOK(dteCurrent, j) = False Or MinuteOK(dteCurrent, j) = False Or SecondOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddSeconds(1)
                    i = i + 1
                    If i > 60 Then
                        dteCurrent = dteCurrent.AddSeconds(-i)
                        dteCurrent = dteCurrent.AddMinutes(1)
                        GoTo 4
                    End If
                End While
                If dteCurrent > dteRealTime Then
                    ' Rebuilding from fields drops the fraction of a second carried over from
                    ' dteStarted, so an advanced result lands on a whole second.
                    dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, dteCurrent.Minute, dteCurrent.Second)
                End If
            Else
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, dteCurrent.Minute, 0)
                Dim i As Integer = 0
                While SecondOK(dteCurrent, j) = False
                    dteCurrent = dteCurrent.AddSeconds(1)
                    i = i + 1
                    If i > 60 Then
                        dteCurrent = dteCurrent.AddSeconds(-i)
                        dteCurrent = dteCurrent.AddMinutes(1)
                        GoTo 4
                    ElseIf dteCurrent.Year > dteStarted.Year + 20 Then
                        Return Date.MinValue
                    End If
                End While
            End If
            ' Last check over all larger fields; passing it means the candidate matches every
            ' mask.
            If YearOK(dteCurrent, j) = False Or MonthOK(dteCurrent, j) = False Or DayOK(dteCurrent, j) = False Or HourOK(dteCurrent, j) = False Or MinuteOK(dteCurrent, j) = False Then
                If restarted = True Then
                    'Error
                    Return Date.MinValue
                End If
                restarted = True
                dteCurrent = dteCurrent.AddMinutes(1)
                dteCurrent = New Date(dteCurrent.Year, dteCurrent.Month, dteCurrent.Day, dteCurrent.Hour, dteCurrent.Minute, 0)
                GoTo 1
            End If

        Catch
            ' Any exception, such as date arithmetic past Date.MaxValue, is reported as no next
            ' execution.
            Return Date.MinValue
        End Try
        Return dteCurrent
    End Function

#Region "Private Checkfunctions"

    ''' <summary>
    ''' Seconds is indexed by the second itself, 0 to 59; AllSeconds bypasses the mask. MinuteOK and
    ''' HourOK follow the same pattern, with minutes indexed 0 to 59 and hours 0 to 23.
    ''' </summary>
    Private Function SecondOK(d As Date, j As Job) As Boolean
        If j.AllSeconds = True Then
            Return True
        End If
        If j.Seconds(d.Second) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function MinuteOK(d As Date, j As Job) As Boolean
        If j.AllMinutes = True Then
            Return True
        End If
        If j.Minutes(d.Minute) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function HourOK(d As Date, j As Job) As Boolean
        If j.AllHours = True Then
            Return True
        End If
        If j.Hours(d.Hour) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' DayType chooses how Days is read: True indexes it by day of month minus one, so the 15th
    ''' reads Days(14); False indexes it by weekday.
    ''' </summary>
    Private Function DayOK(d As Date, j As Job) As Boolean
        If j.AllDays = True Then
            Return True
        End If
        'Special: Does d match the daytype (monthly or weekly)
        If j.DayType = True Then
            'Monthly
            If j.Days(d.Day - 1) = True Then
                Return True
            Else
                Return False
            End If
        Else
            Dim weekdayIndex As Integer
            ' The weekday index runs from Monday 0 to Sunday 6, matching the DAYS table. Wednesday
            ' (DayOfWeek 3) reads Days(2), and Sunday (DayOfWeek 0) reads Days(6).
            If d.DayOfWeek = DayOfWeek.Sunday Then
                weekdayIndex = 6
            Else
                weekdayIndex = d.DayOfWeek - 1
            End If
            If j.Days(weekdayIndex) = True Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Function MonthOK(d As Date, j As Job) As Boolean
        If j.AllMonths = True Then
            Return True
        End If
        ' Months is indexed by month minus one, so March reads Months(2).
        If j.Months(d.Month - 1) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Years lists explicit year numbers and is scanned linearly; with AllYears False and no
    ''' entries, no date matches.
    ''' </summary>
    Private Function YearOK(d As Date, j As Job) As Boolean
        If j.AllYears = True Then
            Return True
        End If
        For x As Integer = 0 To j.Years.Length - 1
            If j.Years(x) = d.Year Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region
End Module
End Namespace
