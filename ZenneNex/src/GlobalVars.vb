''' <summary>
''' Declares Job, a plain record grouping a job's name, schedule fields, options, keep and deletion
''' settings, hold flag and last run time.
''' </summary>
Public Module GlobalVars

	Structure Job
		Dim Valid As Boolean
		Dim Name As String
		Dim Frequency As String
		Dim TimeOfDay As String
		Dim Day As String
		Dim Options As String
		Dim Last_Run As DateTime
		Dim Description As String
		Dim Keep_Type As String
		Dim Keep_Value As String

		Dim Deletion_Policy As Integer
		Dim On_Hold As Boolean
		Dim File_Index As Integer

	End Structure
End Module
