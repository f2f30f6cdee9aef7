''' <summary>
''' Status codes, each a distinct bit except All, which is zero.
''' </summary>
Public Enum StatusEnum As Integer
	All = 0
	Approved = 1
	Archived = 2
	Uploaded = 4
	Suspended = 8
	Added = 16
	Modified = 32
End Enum
