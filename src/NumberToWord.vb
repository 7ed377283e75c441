''' <summary>
''' Spells a whole number from 0 to 999 as English words with only the first letter capitalized, so
''' 342 becomes "Three hundred and forty two". Convert hands the number to Convert3Digits, which
''' handles the hundreds and passes any remainder below 100 to Convert2Digits. Convert2Digits
''' handles the tens and passes any remainder below 20 to ConvertBelowTwenty. Each layer returns a
''' capitalized word, so a caller that appends it after its own prefix lowercases it first. Any
''' value outside 0 to 999, negatives included, yields "N/A".
''' </summary>
Public Class NumberToWord
    ''' <summary>
    ''' Nothing is checked here, so the range rests on Convert3Digits; 1000 or -5 both come back as
    ''' "N/A".
    ''' </summary>
    Public Shared Function Convert(ByVal Number As Integer) As String
        Return NumberToWord.Convert3Digits(Number)
    End Function

    ''' <summary>
    ''' Gives one word for each value from 0 to 19; Convert2Digits calls it with 0 to 19, or with 1
    ''' to 9 when spelling the units left after the tens.
    ''' </summary>
    Private Shared Function ConvertBelowTwenty(ByVal Number As Integer) As String
        Select Case Number
            Case 0
                Return "Zero"
            Case 1
                Return "One"
            Case 2
                Return "Two"
            Case 3
                Return "Three"
            Case 4
                Return "Four"
            Case 5
                Return "Five"
            Case 6
                Return "Six"
            Case 7
                Return "Seven"
            Case 8
                Return "Eight"
            Case 9
                Return "Nine"
            Case 10
                Return "Ten"
            Case 11
                Return "Eleven"
            Case 12
                Return "Twelve"
            Case 13
                Return "Thirteen"
            Case 14
                Return "Fourteen"
            Case 15
                Return "Fifteen"
            Case 16
                Return "Sixteen"
            Case 17
                Return "Seventeen"
            Case 18
                Return "Eighteen"
            Case 19
                Return "Nineteen"
        End Select
        ' Reached only when Number lies outside 0 to 19.
        Return "N/A"
    End Function

    ''' <summary>
    ''' Exact tens have their own cases so that 40 reads "Forty" rather than "Forty zero". A value
    ''' such as 47 takes the 41 To 49 branch and becomes "Forty " plus "seven".
    ''' </summary>
    Private Shared Function Convert2Digits(ByVal Number As Integer) As String
        Select Case Number
            Case 0 To 19
                Return NumberToWord.ConvertBelowTwenty(Number)
            Case 20
                Return "Twenty"
            Case 21 To 29
                Return "Twenty " & NumberToWord.ConvertBelowTwenty(Number - 20).ToLower
            Case 30
                Return "Thirty"
            Case 31 To 39
                Return "Thirty " & NumberToWord.ConvertBelowTwenty(Number - 30).ToLower
            Case 40
                Return "Forty"
            Case 41 To 49
                Return "Forty " & NumberToWord.ConvertBelowTwenty(Number - 40).ToLower
            Case 50
                Return "Fifty"
            Case 51 To 59
                Return "Fifty " & NumberToWord.ConvertBelowTwenty(Number - 50).ToLower
            Case 60
                Return "Sixty"
            Case 61 To 69
                Return "Sixty " & NumberToWord.ConvertBelowTwenty(Number - 60).ToLower
            Case 70
                Return "Seventy"
            Case 71 To 79
                Return "Seventy " & NumberToWord.ConvertBelowTwenty(Number - 70).ToLower
            Case 80
                Return "Eighty"
            Case 81 To 89
                Return "Eighty " & NumberToWord.ConvertBelowTwenty(Number - 80).ToLower
            Case 90
                Return "Ninety"
            Case 91 To 99
                Return "Ninety " & NumberToWord.ConvertBelowTwenty(Number - 90).ToLower
        End Select
        ' The cases above cover 0 to 99 without gaps, so only values outside that range get here.
        Return "N/A"
    End Function

    ''' <summary>
    ''' Exact hundreds have their own cases so that no "and zero" is added. Otherwise the part below
    ''' the hundreds, always 1 to 99, goes to Convert2Digits, so 305 gives "Three hundred and " plus
    ''' "five".
    ''' </summary>
    Private Shared Function Convert3Digits(ByVal Number As Integer) As String
        Select Case Number

            Case 0 To 99
                Return NumberToWord.Convert2Digits(Number)
            Case 100
                Return "One hundred"
            Case 101 To 199
                Return "One hundred and " & NumberToWord.Convert2Digits(Number - 100).ToLower
            Case 200
                Return "Two hundred"
            Case 201 To 299
                Return "Two hundred and " & NumberToWord.Convert2Digits(Number - 200).ToLower
            Case 300
                Return "Three hundred"
            Case 301 To 399
                Return "Three hundred and " & NumberToWord.Convert2Digits(Number - 300).ToLower
            Case 400
                Return "Four hundred"
            Case 401 To 499
                Return "Four hundred and " & NumberToWord.Convert2Digits(Number - 400).ToLower
            Case 500
                Return "Five hundred"
            Case 501 To 599
                Return "Five hundred and " & NumberToWord.Convert2Digits(Number - 500).ToLower
            Case 600
                Return "Six hundred"
            Case 601 To 699
                Return "Six hundred and " & NumberToWord.Convert2Digits(Number - 600).ToLower
            Case 700
                Return "Seven hundred"
            Case 701 To 799
                Return "Seven hundred and " & NumberToWord.Convert2Digits(Number - 700).ToLower
            Case 800
                Return "Eight hundred"
            Case 801 To 899
                Return "Eight hundred and " & NumberToWord.Convert2Digits(Number - 800).ToLower
            Case 900
                Return "Nine hundred"
            Case 901 To 999
                Return "Nine hundred and " & NumberToWord.Convert2Digits(Number - 900).ToLower
        End Select
        ' Any Number above 999 or below 0 falls through every case to here.
        Return "N/A"
    End Function

End Class
