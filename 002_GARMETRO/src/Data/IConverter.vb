' Two-way conversion contract between values of type T and TConv.
Namespace Data
    Public Interface IConverter(Of T, TConv)
        Function Convert(value As T) As TConv
        Function ConvertBack(value As TConv) As T
    End Interface
End Namespace
