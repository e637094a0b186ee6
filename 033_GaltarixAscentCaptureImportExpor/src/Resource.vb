' Import/Export Utility
'
' FILE: RESOURCE.BAS
'
' PURPOSE: Resource ids for resources not connected to user expossed 
'           functionality
'
' CONTENTS: Resource ids
'

Friend Module Resource
	''' <summary>
	''' Id of the database not initialized message resource.
	''' </summary>
	Public Const IDS_DATABASE_NOT_INITIALIZED As Integer = 1209
End Module
