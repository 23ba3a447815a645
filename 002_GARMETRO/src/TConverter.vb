' Generic value conversion built on the TypeConverter that TypeDescriptor supplies for the target
' type. The one-argument overloads return the default of T for Nothing. Otherwise they pass
' GetType(T) to the two-argument overloads. Those ask the converter whether the value is valid and
' return the default of T when it is not, so bad input yields Nothing or 0 instead of an
' exception. String input goes through ConvertFromString and any other object through ConvertFrom.
' RegisterTypeConverter attaches a converter to a type at run time so later conversions to that
' type can find it.
Public NotInheritable Class TConverter
    ''' <summary>
    ''' 指定された型に値を変換します。
    ''' </summary>
    ''' <typeparam name="T">変換後の型。</typeparam>
    ''' <param name="value">変換する値。</param>
    ''' <returns>変換した値。<paramref name="value"/>が <c>Nothing</c> の場合、<typeparamref name="T"/> の既定値。</returns>
    ''' <example>
    '''   <code lang="vbnet">
    '''     Dim value As String = "95"
    '''     Dim val0 As Integer? = TConverter.ChangeType(Of Integer?)(value)
    '''     Dim val1 As Double = TConverter.ChangeType(Of Double)(value)
    '''     Dim val2 As Decimal? = TConverter.ChangeType(Of Decimal?)(value)
    '''   </code>
    ''' </example>
    Public Shared Function ChangeType(Of T)(value As Object) As T
        ' Return Nothing gives the default of T here: Nothing for Integer?, 0 for Double.
        If (IsNothing(value)) Then Return Nothing
        Return ChangeType(Of T)(GetType(T), value)
    End Function

    ''' <summary>
    ''' 指定された型に値を変換します。
    ''' </summary>
    ''' <typeparam name="T">変換後の型。</typeparam>
    ''' <param name="value">変換する値。</param>
    ''' <returns>変換した値。<paramref name="value"/>が <c>Nothing</c> の場合、<typeparamref name="T"/> の既定値。</returns>
    ''' <example>
    '''   <code lang="vbnet">
    '''     Dim value As String = "95"
    '''     Dim val0 As Integer? = TConverter.ChangeType(Of Integer?)(value)
    '''     Dim val1 As Double = TConverter.ChangeType(Of Double)(value)
    '''     Dim val2 As Decimal? = TConverter.ChangeType(Of Decimal?)(value)
    '''   </code>
    ''' </example>
    Public Shared Function ChangeType(Of T)(value As String) As T
        ' A String argument resolves to this overload rather than the Object one, so "95" reaches
        ' ConvertFromString.
        If (IsNothing(value)) Then Return Nothing
        Return ChangeType(Of T)(GetType(T), value)
    End Function

    ''' <summary>
    ''' 指定された型に値を変換します。
    ''' </summary>
    ''' <typeparam name="T">変換後の型。</typeparam>
    ''' <param name="type">変換後の型。</param>
    ''' <param name="value">変換する値。</param>
    ''' <returns>変換した値。変換できない場合、<typeparamref name="T"/> の既定値。</returns>
    Public Shared Function ChangeType(Of T)(ByVal type As Type, ByVal value As Object) As T
        Dim Converter As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(type)
        ' The type argument picks the converter and the result is then cast to T, so the two must
        ' agree.
        If (Not Converter.IsValid(value)) Then Return Nothing
        Return CType(Converter.ConvertFrom(value), T)
    End Function

    ''' <summary>
    ''' 指定された型に値を変換します。
    ''' </summary>
    ''' <typeparam name="T">変換後の型。</typeparam>
    ''' <param name="type">変換後の型。</param>
    ''' <param name="value">変換する値。</param>
    ''' <returns>変換した値。変換できない場合、<typeparamref name="T"/> の既定値。</returns>
    Public Shared Function ChangeType(Of T)(ByVal type As Type, ByVal value As String) As T
        Dim Converter As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(type)
        ' For example, "95" to Double passes and gives 95.0, while "abc" to Integer fails IsValid
        ' and gives 0.
        If (Not Converter.IsValid(value)) Then Return Nothing
        Return CType(Converter.ConvertFromString(value), T)
    End Function

    ''' <summary>
    ''' 指定された型の <see cref="System.ComponentModel.TypeConverter"/> を登録します。
    ''' </summary>
    ''' <remarks>
    ''' コントロールを作成する場合、このメソッドを利用することにより、<see cref="TConverter.ChangeType(Of T)(Object)"/> で型変換ができるようになります。
    ''' </remarks>
    ''' <typeparam name="T">型。</typeparam>
    ''' <typeparam name="TC">型 <typeparamref name="T"/> の <see cref="System.ComponentModel.TypeConverter"/>。</typeparam>
    Public Shared Sub RegisterTypeConverter(Of T, TC As ComponentModel.TypeConverter)()
        ' This changes what TypeDescriptor.GetConverter returns for T for the rest of the process,
        ' so it must run before ChangeType is used with T.
        ComponentModel.TypeDescriptor.AddAttributes(GetType(T), New ComponentModel.TypeConverterAttribute(GetType(TC)))
    End Sub

End Class
