' Holds two helpers on the service class. One tests source text against a routing rule chosen by a
' numeric type and returns 1 or 0. The other switches the current thread's culture and records any
' failure in the shared field strCultureError instead of throwing.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Net.Mail
Imports Pop3.Net
Imports AlreRen.belroLor.Library

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Declarations "

#End Region

#Region " Functions "

    ''' <summary>
    ''' Returns 0 unless the rule matches, so unknown rule types never match.
    ''' </summary>
    Public Function CheckRoutingCondition(ByVal intRuleTypeID As Integer, ByVal strSourceData As String, ByVal strRuleData As String) As Integer
        CheckRoutingCondition = 0
        Try
            Select Case intRuleTypeID
                Case 1
                    ' Types 1 and 2 run the same case-insensitive substring test, and a position
                    ' above zero counts as a match.
                    If InStr(strSourceData, strRuleData, CompareMethod.Text) Then CheckRoutingCondition = 1 : Exit Function
                Case 2
                    If InStr(strSourceData, strRuleData, CompareMethod.Text) Then CheckRoutingCondition = 1 : Exit Function
                Case 3
                    ' Advanced word searching here
                    Dim rank As Integer = 0
                    Dim maxrank As Integer = 0
                    Dim aryChecks As String()
                    ' Type 3 treats the rule as a comma list of words and stops at the first word
                    ' that matches.
                    aryChecks = Split(strRuleData, ",")
                    maxrank = UBound(aryChecks)
                    For rank = 0 To maxrank
                        ' Each word is trimmed and escaped, then must sit between word boundaries,
                        ' case-sensitively: "cat" matches "a cat sat" but not "category" or "Cat".
                        If System.Text.RegularExpressions.Regex.IsMatch(strSourceData, "\b" & System.Text.RegularExpressions.Regex.Escape(aryChecks(rank).Trim) & "\b") Then
                            CheckRoutingCondition = 1
                            Exit For
                        End If
                    Next rank
                Case Else

            End Select

        Catch excError As Exception
            ' Any exception, such as a null source reaching Regex.IsMatch, is logged and the rule
            ' yields 0.
            CheckRoutingCondition = 0 ' In the event of any other situation, the rule must become void

            Dim strErrorSource As String = excError.Source
            Dim strErrorMessage As String = excError.Message

            ' Write the error to the log file
            Logging.WriteToLogFile(strDebugLogFileName, (Now() & ">> Error in CheckRoutingCondition: " & strErrorSource & " - " & strErrorMessage))

        End Try

    End Function


#End Region

#Region " Functions "

    ''' <summary>
    ''' Always returns True, so callers must inspect strCultureError, which is cleared only when a
    ''' culture name is given.
    ''' </summary>
    Public Function ChangeCulture(ByVal strCulture As String) As Boolean
        If strCulture = "" Then
            Return True
        Else
            strCultureError = ""
            Try
                'first try to change the culture
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(strCulture, False)
                ' Runs only if the first assignment succeeded.
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(strCulture, False)
            Catch excError As Exception
                strCultureError = excError.Source & " - " & excError.Message & " - " & excError.StackTrace
            End Try
        End If

        Return True
    End Function

#End Region

End Class
