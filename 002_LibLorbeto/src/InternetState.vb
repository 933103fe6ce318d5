''' <summary>
''' Download or connection states, from starting and ready through progress, finished and errored.
''' </summary>
Public Enum InternetState
	Ready
	Busy
	Errored
	Progress
	Finished
	Starting

End Enum
