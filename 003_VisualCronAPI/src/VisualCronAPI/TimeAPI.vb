' Builds shared lookup tables of day and month entries whose display names come from
' LangAPI.Translate applied to keys returned by StringDecoder.v. The tables stay empty until
' InitDays and InitMonths are called, so those calls must run before anything reads DAYS or
' MONTHS. Names are translated when each Init method runs, so later changes in LangAPI show up
' only after the method is called again. Each call builds new objects and replaces the ones
' already in the arrays.
Namespace VisualCronAPI

    Public Class TimeAPI

        ''' <summary>
        ''' Twelve slots (indices 0 to 11), each Nothing until InitMonths fills it. The field is
        ''' public and shared, so any caller can replace an element.
        ''' </summary>
        Public Shared MONTHS() As VisualCron.MonthClass = New VisualCron.MonthClass(11) {}

        ''' <summary>
        ''' Thirty-one slots (indices 0 to 30), but InitDays fills only indices 0 to 6. Slots 7 to
        ''' 30 stay Nothing, so loops over the whole array must skip null elements.
        ''' </summary>
        Public Shared DAYS() As VisualCron.DayClass = New VisualCron.DayClass(30) {}

        ''' <summary>
        ''' Fills DAYS(0) to DAYS(6) in order, each with a new DayClass that has an Id and a
        ''' translated Name. Every name uses the same pattern: the decoded key and 65535 are passed
        ''' to LangAPI.Translate.
        ''' </summary>
        Public Shared Sub InitDays()

            Dim h As VisualCron.DayClass = New VisualCron.DayClass
            ' The first six entries have Id = index + 1, so DAYS(0).Id is 1 and DAYS(5).Id is 6.
            h.Id = 1
            h.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBNAE8ATgBEAEEAWQA="), 65535)

            DAYS(0) = h

            Dim h2 As VisualCron.DayClass = New VisualCron.DayClass
            h2.Id = 2
            h2.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBUAFUARQBTAEQAQQBZAA=="), 65535)

            DAYS(1) = h2

            Dim h3 As VisualCron.DayClass = New VisualCron.DayClass
            h3.Id = 3
            h3.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBXAEUARABOAEUAUwBEAEEAWQA="), 65535)

            DAYS(2) = h3

            Dim h4 As VisualCron.DayClass = New VisualCron.DayClass
            h4.Id = 4
            h4.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBUAEgAVQBSAFMARABBAFkA"), 65535)

            DAYS(3) = h4

            Dim h5 As VisualCron.DayClass = New VisualCron.DayClass
            h5.Id = 5
            h5.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBGAFIASQBEAEEAWQA="), 65535)

            DAYS(4) = h5

            Dim h6 As VisualCron.DayClass = New VisualCron.DayClass
            h6.Id = 6
            h6.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBTAEEAVABVAFIARABBAFkA"), 65535)

            DAYS(5) = h6

            Dim h7 As VisualCron.DayClass = New VisualCron.DayClass
            ' The last entry breaks that pattern: it sits at index 6 but has Id 0. Code that looks
            ' up a day by Id must search the array rather than use the Id as an index; DAYS(0)
            ' holds Id 1, not Id 0.
            h7.Id = 0
            h7.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBTAFUATgBEAEEAWQA="), 65535)

            ' Nothing is written after index 6, so the remaining slots keep whatever they held
            ' before, which is Nothing on a first call.
            DAYS(6) = h7

        End Sub

        ''' <summary>
        ''' Fills all twelve MONTHS slots in order, each with a new MonthClass that has an Id, a
        ''' translated Name and a translated ShortName.
        ''' </summary>
        Public Shared Sub InitMonths()

            Dim h As VisualCron.MonthClass = New VisualCron.MonthClass
            ' Every month has Id = index + 1 with no exception, so MONTHS(id - 1) finds a month by
            ' Id for any Id from 1 to 12.
            h.Id = 1
            h.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBKAEEATgBVAEEAUgBZAA=="), 65535)
            ' ShortName is translated separately from Name with its own decoded key, so the two
            ' values can differ independently.
            h.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBKAEEATgBVAEEAUgBZAF8AUwBIAE8AUgBUAA=="), 65535)

            MONTHS(0) = h

            Dim h2 As VisualCron.MonthClass = New VisualCron.MonthClass
            h2.Id = 2
            h2.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBGAEUAQgBSAFUAQQBSAFkA"), 65535)
            h2.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBGAEUAQgBSAFUAQQBSAFkAXwBTAEgATwBSAFQA"), 65535)

            MONTHS(1) = h2

            Dim h3 As VisualCron.MonthClass = New VisualCron.MonthClass
            h3.Id = 3
            h3.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBNAEEAUgBTAA=="), 65535)
            h3.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBNAEEAUgBTAF8AUwBIAE8AUgBUAA=="), 65535)

            MONTHS(2) = h3

            Dim h4 As VisualCron.MonthClass = New VisualCron.MonthClass
            h4.Id = 4
            h4.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBBAFAAUgBJAEwA"), 65535)
            h4.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBBAFAAUgBJAEwAXwBTAEgATwBSAFQA"), 65535)

            MONTHS(3) = h4

            Dim h5 As VisualCron.MonthClass = New VisualCron.MonthClass
            h5.Id = 5
            h5.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBNAEEAWQA="), 65535)
            h5.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBNAEEAWQBfAFMASABPAFIAVAA="), 65535)

            MONTHS(4) = h5

            Dim h6 As VisualCron.MonthClass = New VisualCron.MonthClass
            h6.Id = 6
            h6.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBKAFUATgBFAA=="), 65535)
            h6.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBKAFUATgBFAF8AUwBIAE8AUgBUAA=="), 65535)

            MONTHS(5) = h6

            Dim h7 As VisualCron.MonthClass = New VisualCron.MonthClass
            h7.Id = 7
            h7.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBKAFUATABZAA=="), 65535)
            h7.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBKAFUATABZAF8AUwBIAE8AUgBUAA=="), 65535)

            MONTHS(6) = h7

            Dim h8 As VisualCron.MonthClass = New VisualCron.MonthClass
            h8.Id = 8
            h8.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBBAFUARwBVAFMAVAA="), 65535)
            h8.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBBAFUARwBVAFMAVABfAFMASABPAFIAVAA="), 65535)

            MONTHS(7) = h8

            Dim h9 As VisualCron.MonthClass = New VisualCron.MonthClass
            h9.Id = 9
            h9.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBTAEUAUABUAEUATQBCAEUAUgA="), 65535)
            h9.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBTAEUAUABUAEUATQBCAEUAUgBfAFMASABPAFIAVAA="), 65535)

            MONTHS(8) = h9

            Dim h10 As VisualCron.MonthClass = New VisualCron.MonthClass
            h10.Id = 10
            h10.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBPAEMAVABPAEIARQBSAA=="), 65535)
            h10.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBPAEMAVABPAEIARQBSAF8AUwBIAE8AUgBUAA=="), 65535)

            MONTHS(9) = h10

            Dim h11 As VisualCron.MonthClass = New VisualCron.MonthClass
            h11.Id = 11
            h11.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBOAE8AVgBFAE0AQgBFAFIA"), 65535)
            h11.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBOAE8AVgBFAE0AQgBFAFIAXwBTAEgATwBSAFQA"), 65535)

            MONTHS(10) = h11

            Dim h12 As VisualCron.MonthClass = New VisualCron.MonthClass
            h12.Id = 12
            h12.Name = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBEAEUAQwBFAE0AQgBFAFIA"), 65535)
            h12.ShortName = LangAPI.Translate(StringDecoder.v("RABUAEUAXwBEAEUAQwBFAE0AQgBFAFIAXwBTAEgATwBSAFQA"), 65535)

            ' Index 11 is the array's upper bound, so after this line no MONTHS slot is Nothing.
            MONTHS(11) = h12

        End Sub

    End Class

End Namespace
