''' <summary>
''' Converts values to a requested type through the component-model type converter found for that
''' type. It returns the type's default when the input is Nothing or the converter rejects it. A
''' custom converter can be attached to a type at run time, and later conversions then use it.
''' Alongside are enums for comparisons, link opening and numeric display scaling, a formatter that
''' turns numeric text into grouped or scaled text, and audio playback settings.
''' </summary>
Public NotInheritable Class TConverter
    Public Shared Function ChangeType(Of T)(value As Object) As T
        ' In a generic function Return Nothing gives the default of T, such as 0 for Integer
        ' rather than a null.
        If IsNothing(value) Then Return Nothing
        Return ChangeType(Of T)(GetType(T), value)
    End Function

    Public Shared Function ChangeType(Of T)(value As String) As T
        If IsNothing(value) Then Return Nothing
        Return ChangeType(Of T)(GetType(T), value)
    End Function

    Public Shared Function ChangeType(Of T)(type As Type, value As Object) As T
        Dim tc = System.ComponentModel.TypeDescriptor.GetConverter(type)
        ' Text the converter reports as invalid yields the default instead of an exception; a
        ' converted value not compatible with T still fails at DirectCast.
        If Not tc.IsValid(value) Then Return Nothing
        Return DirectCast(tc.ConvertFrom(value), T)
    End Function

    Public Shared Function ChangeType(Of T)(type As Type, value As String) As T
        Dim tc = System.ComponentModel.TypeDescriptor.GetConverter(type)
        If Not tc.IsValid(value) Then Return Nothing
        Return DirectCast(tc.ConvertFromString(value), T)
    End Function

    Public Shared Sub RegisterTypeConverter(Of T, TC As System.ComponentModel.TypeConverter)()
        ' After this call, GetConverter for T returns a TC, so the ChangeType overloads above
        ' convert through it.
        System.ComponentModel.TypeDescriptor.AddAttributes(GetType(T), New Attribute() {New System.ComponentModel.TypeConverterAttribute(GetType(TC))})
    End Sub
End Class

Public Enum ComparisonPredicate
    Equal
    Unequal
    LessThan
    LessThanOrEqualTo
    GreaterThan
    GreaterThanOrEqualTo
End Enum

Public Enum DisplayFormat
    None
    Numeric
    NumericInUnitsOfThounsands
    NumericInUnitsOfMillions
End Enum

Public Class DisplayFormatter

    Public Shared ReadOnly Property NumericFormatString As String = "{0:#,0}"
    ''' <summary>
    ''' Each comma before the closing brace divides by 1000, so 1234567 shows as "1,235" here and
    ''' "1" in millions.
    ''' </summary>
    Public Shared ReadOnly Property NumericInUnitsOfThounsandsFormatString As String = "{0:#,###0,}"
    Public Shared ReadOnly Property NumericInUnitsOfMillionsFormatString As String = "{0:#,##0,,}"

    Public Shared Function Format(val As String, displayFormat As DisplayFormat) As String
        Try
            Dim formatString = GetFormatString(displayFormat)
            ' For None the text is returned as is; text Decimal.Parse rejects falls to the catch
            ' and is also returned unchanged.
            Return If(String.IsNullOrEmpty(formatString), val, String.Format(formatString, Decimal.Parse(val)))
        Catch ex As Exception
            Return val
        End Try
    End Function

    Public Shared Function GetFormatString(format As DisplayFormat) As String
        Select Case format
            Case DisplayFormat.Numeric
                Return NumericFormatString
            Case DisplayFormat.NumericInUnitsOfThounsands
                Return NumericInUnitsOfThounsandsFormatString
            Case DisplayFormat.NumericInUnitsOfMillions
                Return NumericInUnitsOfMillionsFormatString
        End Select
        ' Reached for None and any value not listed above.
        Return String.Empty
    End Function
End Class

Public Class AudioSource

    Public Enum PlayModes
        PlayTime
        RepeatCount
    End Enum

    Public Property Path As String = String.Empty
    Public Property PlayMode As PlayModes = PlayModes.RepeatCount
    Public Property SettingValue As Integer = 1

End Class

Public Enum LinkOpenBehavior
    CurrentWindow
    NewWindow
End Enum
