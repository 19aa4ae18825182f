' Keeps a fixed-size ring of raw Windows performance counter samples, and on each Update collects
' a new sample and stores the mean over the stored window. Update is meant to be called
' repeatedly, and once the ring is full each call overwrites the oldest slot.
Imports System.ComponentModel
Imports VisualCronAPI.Win32

Namespace PerformanceCounters
	Friend Class PerformanceCounterSampler
		Inherits Counter
		Private nextIndex As Integer = 0
		Private firstIndex As Integer = 0
		Private sampleCount As Integer = 0

		Private ReadOnly rawValues() As PDH_RAW_COUNTER

		Public Sub New(ByVal machineName As String, ByVal objectName As String, ByVal counterName As String, ByVal instanceName As String, ByVal rawCapacity As Integer)
			MyBase.New(machineName, objectName, counterName, instanceName)
			' rawCapacity is the window size and must be at least one, so that slot nextIndex
			' exists.
			rawValues = New PDH_RAW_COUNTER((rawCapacity - 1)) {}
		End Sub

		Public Overrides Sub Update()
			Dim status As Integer
			status = VisualCronAPI.Win32.PdhCollectQueryData(voMIs5qLV)
			If (status <> 0) Then
				Throw New System.ComponentModel.Win32Exception(status)
			End If

			Dim counterType As Integer = 0
			status = VisualCronAPI.Win32.PdhGetRawCounterValue(uh, CUInt(counterType), rawValues(nextIndex))
			If (status <> 0) Then
				Throw New System.ComponentModel.Win32Exception(status)
			End If

			' With capacity 3, the fourth Update writes slot 0, nextIndex becomes 1 and the count
			' stays 3, so firstIndex becomes 1, the oldest remaining sample.
			sampleCount = Math.Min(sampleCount + 1, rawValues.Length)
			nextIndex = nextIndex + 1
			If (nextIndex = rawValues.Length) Then
				nextIndex = 0
			End If
			If (sampleCount >= rawValues.Length) Then
				firstIndex = nextIndex
			End If

			Dim statistics As PDH_STATISTICS = New PDH_STATISTICS()
			Dim format As Integer = &H200 ' PDH_FMT_DOUBLE

			' Statistics cover sampleCount entries starting at firstIndex and wrap around the
			' ring.
			status = VisualCronAPI.Win32.PdhComputeCounterStatistics(uh, format, firstIndex, sampleCount, rawValues, statistics)
			If (status <> 0) Then
				Throw New System.ComponentModel.Win32Exception(status)
			End If

			Me.ug = statistics.mean.Data
		End Sub
	End Class
End Namespace
