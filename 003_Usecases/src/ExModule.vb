Friend Module ExModule

	'''<summary>Split the elements of a sequence into chunks of size at most <paramref name="chunkSize"/>.</summary>
	Public Iterator Function Chunk(Of T)(self As IEnumerable(Of T), chunkSize As Integer) As IEnumerable(Of IEnumerable(Of T))
		' This check runs only when enumeration starts, not at the call.
		If chunkSize <= 0 Then Throw New ArgumentException("Chunk size must be greater than 0.", "chunkSize")
		' Each pass re-enumerates the source from its start, skipping already chunked items.
		While self.Any()
			Yield self.Take(chunkSize)
			self = self.Skip(chunkSize)
		End While
	End Function

End Module
