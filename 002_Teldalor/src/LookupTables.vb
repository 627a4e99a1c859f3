''' <summary>
''' Holds three assembly-wide shared maps from string keys to integer values, one copy for all
''' callers.
''' </summary>
Class LookupTables
	Friend Shared IndexMapOne As Dictionary(Of String, Integer)
	Friend Shared IndexMapTwo As Dictionary(Of String, Integer)
	Friend Shared IndexMapThree As Dictionary(Of String, Integer)
End Class
