''' <summary>
''' Formats values as Spanish text: it fills a "XXX" placeholder, writes one date or a date range in
''' words, turns typed amounts into numbers, spells whole numbers in capitals and builds WHERE/AND
''' filter text. CantidadEnMoneda rests on NumeroAletras, which spells every compound number by
''' calling itself on its parts. No state is kept between calls. Each method works only on its
''' arguments, and SumaWhereAnd writes its result back into its ByRef filter.
''' </summary>
Public Class Cadenas
    Public Function CambXXX(ByVal stMensaje As String, ByVal stValor As String) As String
        ' Start 1 and count -1 replace every occurrence, and CompareMethod.Text makes the match
        ' case-insensitive, so "xxx" is replaced as well.
        Return Replace(stMensaje, "XXX", stValor, 1, -1, CompareMethod.Text)
    End Function

    ''' <summary>
    ''' Either argument may be empty or not a date. A valid start alone gives "Desde el ...", a
    ''' valid end alone gives "Hasta el ...", both give "Del ... al ...", and neither returns
    ''' Nothing. With both, the parts the dates share are written once: a 5th and a 20th of the same
    ''' month and year give "Del 5 al 20 de &lt;month&gt; del &lt;year&gt;".
    ''' </summary>
    Public Function FechaCompleta(Optional ByVal dtFechaI As String = "", Optional ByVal dtFechaF As String = "") As String
        Dim Dia As Byte, Mes As Byte, Anio As Integer
        Dim stFechaLetra As String = Nothing

        If IsDate(dtFechaI) Then
            ' Reassigning the parsed date drops any time part and leaves a string that the later
            ' IsDate checks still accept.
            dtFechaI = DateValue(dtFechaI)
            Dia = DateAndTime.Day(dtFechaI)
            Mes = Month(dtFechaI)
            Anio = Year(dtFechaI)
            If Not IsDate(dtFechaF) Then
                stFechaLetra = "Desde el " & Dia & " de " & Format(DateValue(dtFechaI), "MMMM") & " del " & Anio
            End If
        End If

        Dim DiaF As Byte, MesF As Byte, AnioF As Integer
        If IsDate(dtFechaF) Then
            dtFechaF = DateValue(dtFechaF)
            DiaF = DateAndTime.Day(dtFechaF)
            MesF = Month(dtFechaF)
            AnioF = Year(dtFechaF)
            If Not IsDate(dtFechaI) Then
                stFechaLetra = "Hasta el " & DiaF & " de " & Format(DateValue(dtFechaF), "MMMM") & " del " & AnioF
            End If
        End If
        If IsDate(dtFechaI) And IsDate(dtFechaF) Then
            ' Checked from the widest difference down. A different year writes both full dates,
            ' and a different month writes the year once. A different day writes month and year
            ' once, and the same day gives a single date.
            If Anio <> AnioF Then
                stFechaLetra = "Del " & Dia & " de " & Format(DateValue(dtFechaI), "MMMM") & " del " & Anio _
                & " al " & DiaF & " de " & Format(DateValue(dtFechaF), "MMMM") & " del " & AnioF
            ElseIf Mes <> MesF Then
                stFechaLetra = "Del " & Dia & " de " & Format(DateValue(dtFechaI), "MMMM") _
                & " al " & DiaF & " de " & Format(DateValue(dtFechaF), "MMMM") & " del " & AnioF
            ElseIf Dia <> DiaF Then
                stFechaLetra = "Del " & Dia & " al " & DiaF & " de " & Format(DateValue(dtFechaF), "MMMM") & " del " & AnioF
            Else
                stFechaLetra = "Del " & Dia & " de " & Format(DateValue(dtFechaF), "MMMM") & " del " & AnioF
            End If
        End If
        Return stFechaLetra
    End Function

    ''' <summary>
    ''' Removes "$", commas and spaces before Val, so "$1,234.50" becomes "1234.50" and returns
    ''' 1234.5. Val reads a period as the decimal point, stops at the first character it can't read,
    ''' and gives 0 when nothing numeric leads.
    ''' </summary>
    Public Function jlVal(ByVal stCantidad As String) As Double
        jlVal = Val(Replace(Replace(Replace(stCantidad, "$", Nothing), ",", Nothing), Space(1), Nothing))
    End Function

    ''' <summary>
    ''' Fractions are dropped with Int before the Select. Cases are tested top to bottom, so each
    ''' "Is &lt;" range only sees values no earlier case took. For example, 345 reaches "&lt; 1000",
    ''' which joins NumeroAletras(300) = "TRESCIENTOS" and NumeroAletras(45) = "CUARENTA Y CINCO".
    ''' </summary>
    Public Function NumeroAletras(ByVal value As Double) As String
        Dim s As String
        ' A negative amount is read as its size after MENOS.
        If value < 0 Then Return "MENOS " & NumeroAletras(-value)
        value = Int(value)

        Select Case value
            Case Is = 0
                s = "CERO" : Return s
            Case Is = 1
                s = "UN" : Return s
            Case Is = 2
                s = "DOS" : Return s
            Case Is = 3
                s = "TRES" : Return s
            Case Is = 4
                s = "CUATRO" : Return s
            Case Is = 5
                s = "CINCO" : Return s
            Case Is = 6
                s = "SEIS" : Return s
            Case Is = 7
                s = "SIETE" : Return s
            Case Is = 8
                s = "OCHO" : Return s
            Case Is = 9
                s = "NUEVE" : Return s
            Case Is = 10
                s = "DIEZ" : Return s
            Case Is = 11
                s = "ONCE" : Return s
            Case Is = 12
                s = "DOCE" : Return s
            Case Is = 13
                s = "TRECE" : Return s
            Case Is = 14
                s = "CATORCE" : Return s
            Case Is = 15
                s = "QUINCE" : Return s
            Case Is < 20
                s = "DIECI" & NumeroAletras(value - 10) : Return s
            Case Is = 20
                s = "VEINTE" : Return s
            Case Is < 30
                s = "VEINTI" & NumeroAletras(value - 20) : Return s
            Case Is = 30
                s = "TREINTA" : Return s
            Case Is = 40
                s = "CUARENTA" : Return s
            Case Is = 50
                s = "CINCUENTA" : Return s
            Case Is = 60
                s = "SESENTA" : Return s
            Case Is = 70
                s = "SETENTA" : Return s
            Case Is = 80
                s = "OCHENTA" : Return s
            Case Is = 90
                s = "NOVENTA" : Return s

            Case Is < 100
                s = NumeroAletras(Int(value \ 10) * 10) & " Y " & NumeroAletras(value Mod 10) : Return s
            Case Is = 100
                s = "CIEN" : Return s
            Case Is < 200
                s = "CIENTO " & NumeroAletras(value - 100) : Return s
            Case Is = 200, 300, 400, 600, 800
                ' The hundreds digit is spelled and "CIENTOS" appended, so 200 gives "DOSCIENTOS".
                ' 500, 700 and 900 have their own words below.
                s = NumeroAletras(Int(value \ 100)) & "CIENTOS" : Return s
            Case Is = 500
                s = "QUINIENTOS" : Return s
            Case Is = 700
                s = "SETECIENTOS" : Return s
            Case Is = 900
                s = "NOVECIENTOS" : Return s


            Case Is < 1000
                s = NumeroAletras(Int(value \ 100) * 100) & Space(1) & NumeroAletras(value Mod 100) : Return s
            Case Is = 1000
                s = "MIL" : Return s
            Case Is < 2000
                s = "MIL " & NumeroAletras(value Mod 1000) : Return s


            Case Is < 1000000
                s = NumeroAletras(Int(value \ 1000)) & " MIL"
                ' A nonzero remainder counts as True, so round thousands such as 21000 stay
                ' "VEINTIUN MIL" with no trailing word.
                If value Mod 1000 Then s = s & Space(1) & NumeroAletras(value Mod 1000)
                Return s
            Case Is = 1000000
                s = "UN MILLON" : Return s
            Case Is < 2000000
                s = "UN MILLON " & NumeroAletras(value Mod 1000000) : Return s
            Case Is < 1000000000000.0#
                ' From 2,000,000 to just below 10^12. For example, 3,500,000 gives "TRES MILLONES"
                ' followed by the remainder 500,000 as "QUINIENTOS MIL".
                s = NumeroAletras(Int(value / 1000000)) & " MILLONES"
                If (value - Int(value / 1000000) * 1000000) Then s = s & Space(1) & NumeroAletras(value - Int(value / 1000000) * 1000000)
                Return s
            Case Is = 1000000000000.0#
                s = "UN BILLON" : Return s
            Case Is < 2000000000000.0#
                s = "UN BILLON " & NumeroAletras(value - Int(value / 1000000000000.0#) * 1000000000000.0#) : Return s
            Case Else
                s = NumeroAletras(Int(value / 1000000000000.0#)) & " BILLONES"
                If (value - Int(value / 1000000000000.0#) * 1000000000000.0#) Then s = s & Space(1) & NumeroAletras(value - Int(value / 1000000000000.0#) * 1000000000000.0#)
                Return s
        End Select
    End Function

    ''' <summary>
    ''' If the filter already contains "where" in any case, " AND " is appended; otherwise the whole
    ''' filter is replaced by " WHERE ". Called repeatedly, it builds " WHERE a", then " WHERE a AND
    ''' b".
    ''' </summary>
    Public Sub SumaWhereAnd(ByRef Filtro As String, Optional ByVal stAconcatenar As String = Nothing)
        If InStr(LCase(Filtro), "where") Then
            Filtro = Filtro & " AND "
        Else
            Filtro = " WHERE "
        End If
        ' Comparing with Nothing treats an empty string the same, so an empty condition appends
        ' nothing.
        If stAconcatenar <> Nothing Then
            Filtro = Filtro + stAconcatenar
        End If
    End Sub

    Public Function CantidadEnMoneda(ByVal Monto As Double, Optional ByVal NombreMoneda As String = "PESOS MEXICANOS", Optional ByVal AbreviaturaMoneda As String = "MXN", Optional ByVal Fracciones As String = "100") As String
        Dim Resto As Short
        ' Rounded to cents first, so that cents that round to 100 carry into the whole part.
        Monto = Math.Round(Monto, 2)
        ' Abs keeps the cents positive for negative amounts, whose sign NumeroAletras writes as
        ' MENOS. For 1234.567, the rounded 1234.57 leaves a fraction near 0.57, which CShort
        ' rounds to 57. PadLeft then gives "(MIL DOSCIENTOS TREINTA Y CUATRO PESOS MEXICANOS
        ' 57/100 MXN)", and 5 cents would print as "05".
        Resto = CShort(Math.Abs(Monto - Fix(Monto)) * 100)
        CantidadEnMoneda = "(" & NumeroAletras(Monto) & Space(1) & NombreMoneda & Space(1) & Resto.ToString.PadLeft(2, "0") & "/" & Fracciones & Space(1) & AbreviaturaMoneda & ")"
    End Function
End Class
