' Formatting helpers that turn dates, times, prices and percentages into display strings. Date and
' time patterns come from the current thread's culture. Price, percent and number patterns are
' fixed strings, but the culture still supplies their separators when they are applied. Every
' value formatter returns Nothing for DBNull, and the date and time formatters also treat 1
' January 1900 as empty.
Imports System.Threading
Public Class BCulture

    ''' <summary>
    ''' ID is the 1-based month number passed to GetMonthName, so 3 gives the culture's name for
    ''' March; values outside 1 to 13 throw.
    ''' </summary>
    Public Shared Function GetNomeMes(ByVal ID As Integer) As String
        Return Thread.CurrentThread.CurrentCulture.DateTimeFormat.GetMonthName(ID)
    End Function

    Public Shared Function GetDateFormat() As String
        Return Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Function

    ''' <summary>
    ''' Joins the short date and short time patterns with a space, so a culture using dd/MM/yyyy and
    ''' HH:mm gives "dd/MM/yyyy HH:mm".
    ''' </summary>
    Public Shared Function GetDateTimeFormat() As String
        Return String.Format("{0} {1}", Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern, Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern)
    End Function

    ''' <summary>
    ''' The euro sign is literal text and does not depend on the culture. Only the group and decimal
    ''' separators vary.
    ''' </summary>
    Public Shared Function GetPriceFormat() As String
        Return "#,0.00 €"
    End Function

    Public Shared Function GetPercentFormat() As String
        Return "#,0.00 %"
    End Function

    Public Shared Function GetNumberFormat() As String
        Return "#,0"
    End Function

    Public Shared Function GetDecimalNumberFormat() As String
        Return "#,0.00"
    End Function

    Public Shared Function GetTimeFormat() As String
        Return Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern
    End Function

    Public Shared Function GetDate(ByVal Data As Object) As String
        ' 1900-01-01 counts as "no date" and returns Nothing. Otherwise the value is formatted
        ' with the short pattern, converted back to Date and rendered as a short date string.
        If Data IsNot System.DBNull.Value AndAlso Not Data = New DateTime(1900, 1, 1) Then
            Return CType(Format(Data, Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern), Date).ToShortDateString
        Else
            Return Nothing
        End If
    End Function


    Public Shared Function GetFullDate(ByVal Data As Object) As String
        If Data IsNot System.DBNull.Value AndAlso Not Data = New DateTime(1900, 1, 1) Then
            ' Same round trip as GetDate but with the long date pattern, so it includes the
            ' culture's day and month names.
            Return CType(Format(Data, Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongDatePattern), Date).ToLongDateString
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetTime(ByVal Time As Object) As String
        If Time IsNot System.DBNull.Value AndAlso Not Time = New DateTime(1900, 1, 1) Then
            ' Only the time part is shown. For example, 14:30 under an HH:mm culture returns
            ' "14:30" whatever the date part is.
            Return CType(Format(Time, Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern), Date).ToShortTimeString
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetPrice(ByVal Price As Object) As String
        If Price IsNot System.DBNull.Value AndAlso IsNumeric(Price) Then
            If Not System.Globalization.CultureInfo.CurrentUICulture.IsNeutralCulture Then
                ' Dots become the current culture's decimal separator before CDec. Under a comma
                ' culture, 1234.5 then shows as 1.234,50 €, with a literal euro sign.
                Return Format(CDec(Price.ToString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)), "#,0.00 €")
            Else
                Return Format(CDec(Price.ToString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)), "#,0.00 €")
            End If
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Same conversion as GetPrice but with no decimal places. For example, 1234.4 under a
    ''' comma-decimal culture shows as 1.234 €.
    ''' </summary>
    Public Shared Function GetRoundPrice(ByVal Price As Object) As String
        If Price IsNot System.DBNull.Value AndAlso IsNumeric(Price) Then
            If Not System.Globalization.CultureInfo.CurrentUICulture.IsNeutralCulture Then
                Return Format(CDec(Price.ToString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)), "#,0 €")
            Else
                Return Format(CDec(Price.ToString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)), "#,0 €")
            End If
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function GetPercent(ByVal Rate As Object) As String
        If Rate IsNot System.DBNull.Value AndAlso IsNumeric(Rate) Then
            ' Values above 1 count as whole percentages: 15 becomes 0.15 and shows as 15% with two
            ' decimals. Values up to 1 count as fractions, so exactly 1 shows as 100%.
            If CDec(Rate) > 1 Then
                Return FormatPercent(CDec(Rate.ToString) / 100)
            Else
                Return FormatPercent((CDec(Rate.ToString)))
            End If

        Else
            Return Nothing
        End If
    End Function
End Class
