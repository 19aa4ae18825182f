' Pairs a job with a trigger and per-entry run settings with default values.
Namespace p
	Class JobTriggerEntry
		Public Job As VisualCron.JobClass
		Public Trigger As VisualCron.TriggerClass
		Public Enabled As Boolean = True
		Public StopOnError As Boolean = False
		Public RetryCount As Int32 = 0
		Public BatchSize As Int32 = 100
	End Class

End Namespace
