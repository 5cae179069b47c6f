' Turns dates into display text and turns typed date text into a year-month-day string, all
' steered by the Region value, which must be set before any call. Region 1 or -1 puts the month
' first and 2 or -2 the day first. For the display methods, a negative code gives a 24-hour clock
' and a positive one a 12-hour clock with an AM/PM marker. CorrectFormat reads digit groups from
' the input, reorders them to year-month-day by the same codes and returns the text only if IsDate
' accepts it.
Option Strict On
Option Explicit On 

Public Class DateFormatTools
    Private _intRegionID As Integer


    Public Property Region() As Integer
        Get
            Return _intRegionID
        End Get

        Set(ByVal Value As Integer)
            _intRegionID = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the sign and size of Region matter here, so -2 gives day/month/year with HH (00-23),
    ''' while 1 gives month/day/year with h (no leading zero) and tt. Any unlisted code, including
    ''' 0, falls to the month-first 12-hour form.
    ''' </summary>
    Public Function DisplayFormat(ByVal datFormDate As Date) As String
        Dim strModDate As String = ""

        Select Case _intRegionID
            Case -1
                strModDate = Format(datFormDate, "MM/dd/yyyy HH:mm:ss")
            Case -2  ''   British
                strModDate = Format(datFormDate, "dd/MM/yyyy HH:mm:ss")

            Case 1   ''   American
                strModDate = Format(datFormDate, "MM/dd/yyyy h:mm:ss tt")
            Case 2   ''   British
                strModDate = Format(datFormDate, "dd/MM/yyyy h:mm:ss tt")

            Case Else ''   Default to American
                strModDate = Format(datFormDate, "MM/dd/yyyy h:mm:ss tt")
        End Select


        Return strModDate
    End Function
    ''' <summary>
    ''' No time part is produced, so the sign of Region makes no difference: -1 and 1 give the same
    ''' pattern, as do -2 and 2.
    ''' </summary>
    Public Function DisplayShortFormat(ByVal datFormDate As Date) As String
        Dim strModDate As String

        Select Case _intRegionID
            Case -1
                strModDate = Format(datFormDate, "MM/dd/yyyy")
            Case -2  ''   British
                strModDate = Format(datFormDate, "dd/MM/yyyy")

            Case 1   ''   American
                strModDate = Format(datFormDate, "MM/dd/yyyy")
            Case 2   ''   British
                strModDate = Format(datFormDate, "dd/MM/yyyy")

            Case Else ''   Default to American
                strModDate = Format(datFormDate, "MM/dd/yyyy")
        End Select
        Return strModDate
    End Function

    Public Function CorrectFormat(ByVal strFormDate As String) As String
        Dim strRetDate As String
        Dim lintI As Integer
        Dim lstrDateArray(3) As String
        Dim lintArrayCode As Integer
        Dim lstrTemp, lstrReturnDate, lstrExtra As String


        lstrExtra = ""
        lstrTemp = ""
        lstrReturnDate = ""
        lintI = 0
        lintArrayCode = 0


        lintArrayCode = 1
        lstrDateArray(1) = ""
        lstrDateArray(2) = ""
        lstrDateArray(3) = ""
        lstrTemp = ""
        lstrExtra = ""
        lstrReturnDate = ""

        ' Digits fill up to three groups, and each non-digit moves to the next group. For
        ' "25/12/2023 10:30" with Region 2, the groups are "25", "12" and "2023", and the extra
        ' text is " 10:30", so the result is "2023-12-25 10:30".
        For lintI = 1 To Len(strFormDate)
            lstrTemp = Mid$(strFormDate, lintI, 1)
            If IsNumeric(lstrTemp) And lintArrayCode < 4 Then
                lstrDateArray(lintArrayCode) = lstrDateArray(lintArrayCode) & lstrTemp
            Else
                ' Separators before the third group are dropped. From the first separator after
                ' the year onward, every character, digits included, goes into lstrExtra, because
                ' lintArrayCode is then 4 or more.
                If lintArrayCode >= 3 Then
                    lstrExtra = lstrExtra + lstrTemp
                End If
                lintArrayCode = lintArrayCode + 1
            End If
        Next

        Select Case _intRegionID
            Case -1
                lstrTemp = lstrDateArray(3) & "-" & lstrDateArray(1) & "-" & lstrDateArray(2)
            Case -2      ''   British
                lstrTemp = lstrDateArray(3) & "-" & lstrDateArray(2) & "-" & lstrDateArray(1)

            Case 1          ''   American
                lstrTemp = lstrDateArray(3) & "-" & lstrDateArray(1) & "-" & lstrDateArray(2)
            Case 2   ''   British
                lstrTemp = lstrDateArray(3) & "-" & lstrDateArray(2) & "-" & lstrDateArray(1)


            Case Else ''   Default to British
                lstrTemp = lstrDateArray(3) & "-" & lstrDateArray(2) & "-" & lstrDateArray(1)
        End Select


        lstrReturnDate = Trim(lstrTemp + lstrExtra)
        ' An empty input builds "--", which IsDate rejects, so the method returns "".
        If IsDate(lstrReturnDate) = False Then
            lstrReturnDate = ""
        End If

        strRetDate = lstrReturnDate
        Return strRetDate
    End Function
End Class
