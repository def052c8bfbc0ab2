Imports Microsoft.Win32

Namespace BusinessLayer
Public Class CLS_DateTime
    Public Enum eMonthNames
        ''' <summary>
        ''' Numbering starts at 1 so each value equals its month number.
        ''' </summary>
        Enero = 1
        Febrero
        Marzo
        Abril
        Mayo
        Junio
        Julio
        Agosto
        Septiembre
        Octubre
        Noviembre
        Diciembre
    End Enum
    ''' <summary>
    ''' Names are listed in declaration order, so index = month number - 1, for example 3 -&gt;
    ''' "Marzo".
    ''' </summary>
    Public Shared MonthArray() As String = [Enum].GetNames(GetType(eMonthNames))

    Public Shared Function GetMonthName_ESMX(MonthNumber As Integer) As String
        GetMonthName_ESMX = Nothing
        Try
            ' Numbers outside 1 to 12 return Nothing instead of raising an error.
            If (MonthNumber > 0) AndAlso (MonthNumber < 13) Then
                GetMonthName_ESMX = MonthArray(MonthNumber - 1)
            End If
        Catch ex As Exception
            Dim strError As String = String.Format("Error obteniendo el nombre del Mes mediante el numero de mes: {0}", ex.Message)
            System.Console.WriteLine(strError)
            Throw New System.Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Gets the current date format of the current culture info.
    ''' </summary>
    ''' <returns>short date pattern</returns>
    Public Shared Function GetCurrentDateFormats() As String
        Return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Function

    ''' <summary>
    ''' Parses a date value using several day, month and year formats, written with slashes (/) or dashes (-).
    ''' </summary>
    ''' <param name="DateString">The date to be parse.</param>
    ''' <returns>The date parsed.</returns>
    Public Shared Function ParseExact(ByVal DateString As String) As Date
        Try
            ' Formats are tried in order, so an ambiguous "03/04/2024" parses as 3 April.
            ' "04/25/2024" fails day-first and falls through to month-first. The "/" in a pattern
            ' matches the current culture's date separator.
            Dim dateFormats() As String = {"dd/MM/yyyy", "MM/dd/yyyy", "yyyy/MM/dd", "dd/MM/yy", "MM/dd/yy",
                                           "dd-MM-yyyy", "MM-dd-yyyy", "yyyy-MM-dd", "dd-MM-yy", "MM-dd-yy"}

            Dim finalDate As Date = Date.ParseExact(DateString, dateFormats, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None)
            ' Only the date part is kept, with its full year even where the user's short date
            ' pattern writes two digits.
            finalDate = finalDate.Date
            Return finalDate
        Catch exFormat As Exception
            ' Every failure, including a null input, surfaces as FormatException carrying only the
            ' original message.
            Throw New FormatException(exFormat.Message)
        End Try
    End Function

    Public Shared Function GetCurrentDateFormatsCustom() As String
        Dim ShortDateFormat As String

        Try
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Control Panel\International", False)
            ShortDateFormat = String.Empty

            If regKey IsNot Nothing Then
                ' If sShortDate is absent, the default 0 makes this return "0". A missing key or
                ' any error returns an empty string.
                ShortDateFormat = CStr(regKey.GetValue("sShortDate", 0))
                regKey.Close()
            End If

        Catch
            ShortDateFormat = String.Empty
        End Try
        Return ShortDateFormat
    End Function
End Class
End Namespace
