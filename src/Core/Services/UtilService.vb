Namespace Global.InovarMais.Core.Services

    Public NotInheritable Class UtilService

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A tolerant date parse: what CDate reads in the current culture; otherwise "dd-MM-yyyy" or
        ''' "yyyy-MM-dd" (a first part above 100 is the year) or "MM/dd/yyyy". Anything after the year
        ''' (a time) is ignored in those forms. Throws FormatException when nothing fits.
        ''' </summary>
        Public Shared Function CDateMinha(data As String) As Date
            If data IsNot Nothing AndAlso IsDate(data) Then Return CDate(data)

            Dim text As String = If(data, "").Trim()
            Dim separator As Char = If(text.Contains("-"), "-"c, "/"c)
            Dim parts As String() = text.Split(separator)
            If parts.Length >= 3 Then
                Dim a, b, c As Integer
                If Integer.TryParse(parts(0).Trim(), a) AndAlso Integer.TryParse(parts(1).Trim(), b) AndAlso
                   Integer.TryParse(YearOrDay(parts(2)), c) Then
                    Try
                        If separator = "-"c Then
                            If a > 100 Then Return New Date(a, b, c) ' yyyy-MM-dd
                            Return New Date(c, b, a)                 ' dd-MM-yyyy
                        End If
                        Return New Date(c, a, b)                     ' MM/dd/yyyy
                    Catch ex As ArgumentOutOfRangeException
                    End Try
                End If
            End If
            Throw New FormatException("Not a date: '" & data & "'.")
        End Function

        ' The leading digits of the last part ("2009 10:30" gives "2009", "05T00:00" gives "05").
        Private Shared Function YearOrDay(part As String) As String
            Dim digits = part.Trim().TakeWhile(Function(ch) Char.IsDigit(ch)).Take(4)
            Return New String(digits.ToArray())
        End Function

    End Class

End Namespace
