' Extracts call details embedded in an e-mail body between {LogCall} and {/LogCall} markers and
' copies them into a CallDetails object passed by reference. Process_CallXML tries the plain-text
' body first and the standard body second. It stops at the first body whose markers are found and
' whose contents are parsed without an exception. The marked text has its braces turned into angle
' brackets and is loaded as an XmlDocument; each child of every CallData element is then matched
' by name to a CallDetails field. Invalid numeric, date and flag values are replaced with fixed
' defaults, text values are cut to fixed maximum lengths, and progress and failures go to the
' debug log named by strDebugLogFileName.
Option Strict Off
Option Explicit On 

Imports System.Math
Imports System.Web.Services
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient
Imports System.Xml


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


#Region "Fields"

#End Region


#Region "DEFUNCT METHODS"

    ''' <summary>
    ''' Returns True when one of the two bodies held both markers and its contents loaded and mapped
    ''' without an exception, even if there was no CallData element or no known child. Returns False
    ''' when neither body qualified. oEmailCallDetails is changed in place, so fields set before a
    ''' failure on the first body stay set unless the second body overwrites them. Fields whose
    ''' elements are absent keep whatever value the caller gave them.
    ''' </summary>
    Public Function Process_CallXML(ByVal strBody As String, ByVal strBodyPlainText As String, ByRef oEmailCallDetails As CallDetails) As Boolean

        ' Default result; each pass through the loop below resets it and may then clear it.
        Process_CallXML = True

        Dim strTextToParse As String
        Dim strXMLData As String
        Dim iCallXMLStart As Integer
        Dim iCallXMLEnd As Integer
        Dim iLoop1 As Integer

        strTextToParse = ""
        strXMLData = ""
        iLoop1 = 0
        iCallXMLStart = 0
        iCallXMLEnd = 0

        Dim objCallXML As New XmlDocument
        ' With no resolver, LoadXml does not fetch external DTDs or entities referenced from the
        ' message text.
        objCallXML.XmlResolver = Nothing
        Dim objDateTools = New DateFormatTools()
        objDateTools.Region = intRegionID

        'Try the Plain Text body first (Otherwise the LCF is destroyed by the HTML formatting)
        'if that does not work try the standard Body
        For iLoop1 = 1 To 2

            ' This reset is needed because a failed first pass leaves the result False; without it
            ' a successful second pass would still report failure.
            Process_CallXML = True

            Select Case iLoop1

                Case 1
                    ' Each log entry is prefixed with the current date and time taken from Now.
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Processing Call XML (Text Body)")
                Case 2
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Processing Call XML (Standard Body)")

            End Select


            ' Any failure inside this block, whether malformed XML or a failed numeric conversion,
            ' is caught below. It turns into a False result for this pass, which lets the loop go
            ' on to the next body.
            Try

                'Select correct body type
                Select Case iLoop1
                    Case 1
                        strTextToParse = strBodyPlainText
                    Case 2
                        strTextToParse = strBody
                End Select

                ' InStr returns a 1-based position, or 0 when the marker is absent.
                ' CompareMethod.Text makes the marker search ignore letter case, so {logcall} also
                ' matches. Only the first occurrence of each marker is used.
                iCallXMLStart = InStr(strTextToParse, "{LogCall}", CompareMethod.Text)
                iCallXMLEnd = InStr(strTextToParse, "{/LogCall}", CompareMethod.Text)

                ' Cleared on each pass so that text extracted from the first body is never reused
                ' when the second body has no markers.
                strXMLData = ""

                ' Both markers must be present. The Mid length adds 10, the length of {/LogCall},
                ' so the end marker is included. With the start at 5 and the end at 40 the length
                ' is 45, covering positions 5 to 49, and 49 is the last character of the end
                ' marker. If the end marker lies more than 10 characters before the start marker
                ' the length is negative, Mid raises an exception and the Catch reports this pass
                ' as failed.
                If iCallXMLStart <> 0 And iCallXMLEnd <> 0 Then

                    'We found the xml start and stop tags

                    'Return all the text between the start and stop tags (including the start and top tags)
                    strXMLData = Mid(strTextToParse, iCallXMLStart, (iCallXMLEnd + 10 - iCallXMLStart))

                End If

                ' Every brace in the extracted text is converted, including any inside field
                ' values, so a value containing braces becomes markup. A literal < or & in a value
                ' makes the text malformed, and LoadXml then throws.
                If strXMLData <> "" Then

                    'We found Call XML

                    'Replace the standard {} tags with <> so the Call XML in already in Well Formed 
                    strXMLData = Replace(strXMLData, "{", "<")
                    ' After both replacements the text is parsed by LoadXml. Because objCallXML is
                    ' shared by both passes, this replaces any content loaded on an earlier pass.
                    strXMLData = Replace(strXMLData, "}", ">")

                    'Read the Call XML
                    objCallXML.LoadXml(strXMLData)

                    'Loop though the customer data
                    Dim objCustNodes As XmlNodeList
                    Dim objCustXMLNode As XmlNode

                    ' GetElementsByTagName searches the whole document, so several CallData
                    ' elements are all processed in document order. A later element's value
                    ' overwrites an earlier one's for the same field.
                    objCustNodes = objCallXML.GetElementsByTagName("CallData")

                    For Each objCustXMLNode In objCustNodes

                        Dim strNodeName As String
                        Dim strNodeValue As String
                        Dim objChildNodes As XmlNodeList
                        Dim objChildNode As XmlNode


                        strNodeName = ""
                        strNodeValue = ""

                        ' Only direct children are examined; anything nested below them
                        ' contributes only through InnerText.
                        objChildNodes = objCustXMLNode.ChildNodes

                        ' Children are applied in document order, so a repeated child name keeps
                        ' the last value. Non-element children such as text nodes have names like
                        ' #text and match no case below.
                        For Each objChildNode In objChildNodes

                            ' InnerText joins all descendant text, so any markup inside a value is
                            ' flattened to plain text.
                            strNodeName = objChildNode.Name()
                            strNodeValue = objChildNode.InnerText()


                            ' Each case checks the raw text before storing it, and an unrecognised
                            ' name falls through with no effect.
                            Select Case strNodeName

                                ' CallID, CallPID and ResUserID become 0 when their text is not
                                ' numeric, so bad input reads as zero rather than keeping the
                                ' caller's value.
                                Case "CallID"

                                    ' IsNumeric accepts values that CInt cannot store exactly. A
                                    ' decimal such as 12.6 is rounded to 13. A value beyond the
                                    ' Integer range passes IsNumeric but makes CInt throw, which
                                    ' fails the whole pass and leaves the fields set so far in
                                    ' place.
                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.CallID = CInt(strNodeValue)

                                    Else

                                        oEmailCallDetails.CallID = 0

                                    End If

                                Case "CallPID"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.CallPID = CInt(strNodeValue)

                                    Else

                                        oEmailCallDetails.CallPID = 0

                                    End If

                                ' Unlike most identifiers here, SiteID and HDUserID fall back to 1
                                ' rather than 0 when the value is not numeric.
                                Case "SiteID"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.SiteID = CInt(strNodeValue)

                                    Else

                                        oEmailCallDetails.SiteID = 1

                                    End If

                                Case "HDUserID"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.HDUserID = CInt(strNodeValue)

                                    Else

                                        oEmailCallDetails.HDUserID = 1

                                    End If

                                ' When IsDate accepts the text, date fields store the text itself
                                ' and rely on the implicit conversion that Option Strict Off
                                ' permits. Otherwise they get New Date, the minimum Date value,
                                ' midnight on 1 January of year 1.
                                Case "Closed"

                                    If IsDate(strNodeValue) Then

                                        oEmailCallDetails.Closed = strNodeValue

                                    Else

                                        oEmailCallDetails.Closed = New Date

                                    End If

                                Case "PerformedOn"

                                    If IsDate(strNodeValue) Then

                                        oEmailCallDetails.PerformedOn = strNodeValue

                                    Else

                                        oEmailCallDetails.PerformedOn = New Date

                                    End If

                                Case "ResUserID"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.ResUserID = CInt(strNodeValue)

                                    Else

                                        oEmailCallDetails.ResUserID = 0

                                    End If

                                Case "DateStarted"

                                    If IsDate(strNodeValue) Then

                                        oEmailCallDetails.DateStarted = strNodeValue

                                    Else

                                        oEmailCallDetails.DateStarted = New Date

                                    End If

                                ' ElapsedTime, CallType, ReceivedBy, SolutionTypeID and Key1 to
                                ' Key3 store the numeric text without CInt. The conversion,
                                ' including any rounding or overflow, is left to the implicit
                                ' conversion into each field's own type.
                                Case "ElapsedTime"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.ElapsedTime = strNodeValue

                                    Else

                                        oEmailCallDetails.ElapsedTime = 0

                                    End If


                                ' The CallType element is stored in CallTypeID, and the ReceivedBy
                                ' element below is stored in ReceivedByID.
                                Case "CallType"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.CallTypeID = strNodeValue

                                    Else

                                        oEmailCallDetails.CallTypeID = 0

                                    End If


                                Case "ReceivedBy"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.ReceivedByID = strNodeValue

                                    Else

                                        oEmailCallDetails.ReceivedByID = 0

                                    End If

                                ' Kept within 1 through 8. For example, 9 or 0 becomes 1 and 3
                                ' stays 3; non-numeric text also becomes 1.
                                Case "CallStatusID"

                                    If IsNumeric(strNodeValue) Then

                                        If CInt(strNodeValue) < 1 Or CInt(strNodeValue) > 8 Then

                                            oEmailCallDetails.CallStatusID = 1

                                        Else

                                            oEmailCallDetails.CallStatusID = CInt(strNodeValue)

                                        End If

                                    Else

                                        oEmailCallDetails.CallStatusID = 1

                                    End If

                                ' Subject fills the Problem field and is cut to its first 255
                                ' characters, so a 300-character subject keeps characters 1 to
                                ' 255.
                                Case "Subject"

                                    If Len(strNodeValue) > 255 Then
                                        strNodeValue = Mid(strNodeValue, 1, 255)
                                    End If

                                    oEmailCallDetails.Problem = strNodeValue

                                ' Description, like Solution below, is stored at full length with
                                ' no truncation.
                                Case "Description"

                                    oEmailCallDetails.Description = strNodeValue


                                Case "SolutionTypeID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.SolutionTypeID = strNodeValue
                                    Else
                                        oEmailCallDetails.SolutionTypeID = 0
                                    End If

                                Case "Solution"

                                    oEmailCallDetails.Solution = strNodeValue

                                ' Out-of-range and non-numeric values get different defaults. For
                                ' example, 0 or 11 becomes 1, text such as high becomes 5, and
                                ' values 1 through 10 are kept.
                                Case "PriorityID"
                                    If IsNumeric(strNodeValue) Then

                                        If CInt(strNodeValue) < 1 Or CInt(strNodeValue) > 10 Then

                                            oEmailCallDetails.PriorityID = 1

                                        Else

                                            oEmailCallDetails.PriorityID = CInt(strNodeValue)

                                        End If
                                    Else
                                        oEmailCallDetails.PriorityID = 5
                                    End If
                                ' Key1 to Key3 each default to 0 when their text is not numeric.
                                Case "Key1"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.Key1 = strNodeValue

                                    Else

                                        oEmailCallDetails.Key1 = 0

                                    End If

                                Case "Key2"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.Key2 = strNodeValue

                                    Else

                                        oEmailCallDetails.Key2 = 0

                                    End If

                                Case "Key3"

                                    If IsNumeric(strNodeValue) Then

                                        oEmailCallDetails.Key3 = strNodeValue

                                    Else

                                        oEmailCallDetails.Key3 = 0

                                    End If

                                ' DueDate follows the same date rule as Closed, so an unparseable
                                ' due date ends up as the minimum Date value rather than being
                                ' left unchanged.
                                Case "DueDate"

                                    If IsDate(strNodeValue) Then
                                        oEmailCallDetails.DueDate = strNodeValue
                                    Else
                                        oEmailCallDetails.DueDate = New Date
                                    End If

                                ' QueueID, GroupID and UserID default to 0; the GroupID element
                                ' fills SkillGroupID.
                                Case "QueueID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.QueueID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.QueueID = 0
                                    End If

                                Case "GroupID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.SkillGroupID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.SkillGroupID = 0
                                    End If

                                Case "UserID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.UserID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.UserID = 0
                                    End If


                                ' EstSolDate uses the same IsDate check and minimum-date fallback
                                ' as the other date fields.
                                Case "EstSolDate"

                                    If IsDate(strNodeValue) Then
                                        oEmailCallDetails.EstSolDate = strNodeValue
                                    Else
                                        oEmailCallDetails.EstSolDate = New Date
                                    End If


                                ' Notification is stored as the integer 1 or 0, not as a Boolean
                                ' like the flags that follow. Only a value that CInt turns into 1,
                                ' such as 1 or 1.2, gives 1; a value of 2 gives 0.
                                Case "Notification"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.Notification = 1
                                        Else
                                            oEmailCallDetails.Notification = 0
                                        End If
                                    Else
                                        oEmailCallDetails.Notification = 0
                                    End If

                                ' A flag becomes True only for a numeric value equal to 1 after
                                ' CInt. Values such as 0, 2 or yes, and an empty element, all give
                                ' False.
                                Case "EmailNotification"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.EmailNotification = True
                                        Else
                                            oEmailCallDetails.EmailNotification = False
                                        End If
                                    Else
                                        oEmailCallDetails.EmailNotification = False
                                    End If

                                ' ClosedOnCall follows the same rule: only a value that converts
                                ' to 1 gives True.
                                Case "ClosedOnCall"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.ClosedOnCall = True
                                        Else
                                            oEmailCallDetails.ClosedOnCall = False
                                        End If
                                    Else
                                        oEmailCallDetails.ClosedOnCall = False
                                    End If


                                ' Text fields are cut with Mid to a fixed maximum: 250 for company
                                ' names; 100 for GUID, name, e-mail and phone fields; 200 for
                                ' username, division, department, location and computer fields.
                                ' Shorter values, including empty ones, are stored unchanged.
                                Case "CompanyName"

                                    If Len(strNodeValue) > 250 Then
                                        strNodeValue = Mid(strNodeValue, 1, 250)
                                    End If

                                    oEmailCallDetails.CompanyName = strNodeValue

                                ' CompanyID and ContactID default to 0 when not numeric,
                                ' independently of the GUID fields below.
                                Case "CompanyID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.CompanyID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.CompanyID = 0
                                    End If

                                Case "ContactID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.ContactID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.ContactID = 0
                                    End If

                                ' The GUID text is not checked for format; only its length is
                                ' limited, to 100 characters.
                                Case "CompanyIDGUID"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.CompanyIDGUID = strNodeValue

                                Case "ContactIDGUID"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ContactIDGUID = strNodeValue

                                Case "FirstName"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.FirstName = strNodeValue

                                Case "LastName"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.LastName = strNodeValue

                                Case "Email"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.Email = strNodeValue

                                Case "Username"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.Username = strNodeValue

                                Case "Phone"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.Phone = strNodeValue

                                Case "Division"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.Division = strNodeValue

                                Case "Department"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.Department = strNodeValue

                                Case "Location"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.Location = strNodeValue

                                Case "Computer"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.Computer = strNodeValue

                                ' The Req-prefixed elements repeat the limits and defaults of
                                ' their unprefixed counterparts above, but fill a separate set of
                                ' CallDetails fields.
                                Case "ReqCompanyName"

                                    If Len(strNodeValue) > 250 Then
                                        strNodeValue = Mid(strNodeValue, 1, 250)
                                    End If

                                    oEmailCallDetails.ReqCompanyName = strNodeValue

                                ' ReqCompanyID and ReqContactID default to 0 when not numeric, as
                                ' CompanyID and ContactID do.
                                Case "ReqCompanyID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.ReqCompanyID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.ReqCompanyID = 0
                                    End If

                                Case "ReqContactID"

                                    If IsNumeric(strNodeValue) Then
                                        oEmailCallDetails.ReqContactID = CInt(strNodeValue)
                                    Else
                                        oEmailCallDetails.ReqContactID = 0
                                    End If

                                Case "ReqCompanyIDGUID"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ReqCompanyIDGUID = strNodeValue

                                Case "ReqContactIDGUID"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ReqContactIDGUID = strNodeValue

                                Case "ReqFirstName"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ReqFirstName = strNodeValue

                                Case "ReqLastName"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ReqLastName = strNodeValue

                                Case "ReqEmail"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ReqEmail = strNodeValue

                                Case "ReqUsername"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.ReqUsername = strNodeValue

                                Case "ReqPhone"

                                    If Len(strNodeValue) > 100 Then
                                        strNodeValue = Mid(strNodeValue, 1, 100)
                                    End If

                                    oEmailCallDetails.ReqPhone = strNodeValue

                                Case "ReqDivision"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.ReqDivision = strNodeValue

                                Case "ReqDepartment"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.ReqDepartment = strNodeValue

                                Case "ReqLocation"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.ReqLocation = strNodeValue

                                Case "ReqComputer"

                                    If Len(strNodeValue) > 200 Then
                                        strNodeValue = Mid(strNodeValue, 1, 200)
                                    End If

                                    oEmailCallDetails.ReqComputer = strNodeValue


                                ' The remaining notification flags use the same rule, where only a
                                ' value that converts to 1 sets True and anything else, numeric or
                                ' not, sets False.
                                Case "DueDateNotification"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.DueDateNotification = True
                                        Else
                                            oEmailCallDetails.DueDateNotification = False
                                        End If
                                    Else
                                        oEmailCallDetails.DueDateNotification = False
                                    End If

                                Case "EstSolDateNotification"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.EstSolDateNotification = True
                                        Else
                                            oEmailCallDetails.EstSolDateNotification = False
                                        End If
                                    Else
                                        oEmailCallDetails.EstSolDateNotification = False
                                    End If

                                Case "OpenNotificationOnLog"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.OpenNotificationOnLog = True
                                        Else
                                            oEmailCallDetails.OpenNotificationOnLog = False
                                        End If
                                    Else
                                        oEmailCallDetails.OpenNotificationOnLog = False
                                    End If

                                Case "CloseNotificationOnLog"

                                    If IsNumeric(strNodeValue) Then
                                        If CInt(strNodeValue) = 1 Then
                                            oEmailCallDetails.CloseNotificationOnLog = True
                                        Else
                                            oEmailCallDetails.CloseNotificationOnLog = False
                                        End If
                                    Else
                                        oEmailCallDetails.CloseNotificationOnLog = False
                                    End If
                            End Select

                        Next

                    Next


                Else

                    'Call XML was not detected - If we are using the text body first
                    'we will retry using the standard (styled) body
                    Select Case iLoop1
                        ' When the markers are missing, the full body text is written to the log,
                        ' so the log shows exactly what was searched.
                        Case 1
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call XML was not detected (Text Body)" & vbNewLine & strTextToParse)
                        Case 2
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call XML was not detected (Standard Body)" & vbNewLine & strTextToParse)
                    End Select
                    ' A False result here lets the loop try the standard body; on the second pass
                    ' it becomes the final result.
                    Process_CallXML = False

                End If

            Catch ex As Exception

                ' Any field assignments made before the exception remain in oEmailCallDetails, and
                ' the loop still moves on to the second body after a first-pass failure.
                Process_CallXML = False
                Select Case iLoop1
                    Case 1
                        ' Only the exception's Source and Message are logged, not its stack trace
                        ' or the XML text being parsed.
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Processing Call XML (Text Body): " & ex.Source & " - " & ex.Message)
                    Case 2
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Processing Call XML (Standard Body): " & ex.Source & " - " & ex.Message)
                End Select

            End Try

            'Only retry if we did not find call XML
            If Process_CallXML = True Then Exit For

        Next

    End Function

#End Region


End Class
