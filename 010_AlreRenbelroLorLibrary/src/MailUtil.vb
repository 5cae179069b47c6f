Imports System.Text.RegularExpressions

''' <summary>
''' Fills mail templates. GetCallDetails loads the call whose values ParseMailText puts in place of
''' the call tags; ParseActionMailText does the same for a task. Tags are matched in any case, and
''' a date that is not set gives "".
''' </summary>
Public Class MailUtil
    Private _strConnectionString As String
    Private oCallDetails As New CallDetails

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the call whose tags ParseMailText fills. False when there is no such call.
    ''' </summary>
    Public Function GetCallDetails(ByVal intCallID As Integer) As Boolean
        oCallDetails = New CallDetails
        oCallDetails.ConnectionString = _strConnectionString
        oCallDetails.CallID = intCallID
        Return oCallDetails.GetCallDetails()
    End Function

    ''' <summary>
    ''' Replaces the call tags: [CALLID], [SUBJECT], [DESCRIPTION], [SOLUTION], [CALLSTATUS],
    ''' [CALLTYPE], [PRIORITY], [QUEUENAME], [GROUPNAME], [OWNER] (the assigned user),
    ''' [OWNEREMAIL], [LOGGEDBY], [KEY1] .. [KEY3], [COMPANYNAME], [FIRSTNAME], [LASTNAME],
    ''' [EMAIL], [PHONE], the requester's [REQFIRSTNAME], [REQLASTNAME], [REQEMAIL],
    ''' [REQCOMPANYNAME], and the dates [DATEENTERED], [DUEDATE], [ESTSOLDATE] in the Region's
    ''' display format.
    ''' </summary>
    Public Function ParseMailText(ByVal strText As String, ByVal intRegionID As Integer) As String
        Dim c As CallDetails = oCallDetails
        Dim strValues As String() = {"CALLID", CStr(c.CallID), "SUBJECT", c.Problem, "DESCRIPTION", c.Description, _
            "SOLUTION", c.Solution, "CALLSTATUS", c.CallStatus, "CALLTYPE", c.CallType, "PRIORITY", CStr(c.PriorityID), _
            "QUEUENAME", c.QueueName, "GROUPNAME", c.SkillGroupName, "OWNER", c.UserFullName, "OWNEREMAIL", c.UserEmail, _
            "LOGGEDBY", c.HDUserFullName, "KEY1", c.Key1Text, "KEY2", c.Key2Text, "KEY3", c.Key3Text, _
            "COMPANYNAME", c.CompanyName, "FIRSTNAME", c.FirstName, "LASTNAME", c.LastName, "EMAIL", c.Email, "PHONE", c.Phone, _
            "REQFIRSTNAME", c.ReqFirstName, "REQLASTNAME", c.ReqLastName, "REQEMAIL", c.ReqEmail, "REQCOMPANYNAME", c.ReqCompanyName, _
            "DATEENTERED", DateText(c.DateEntered, intRegionID), "DUEDATE", DateText(c.DueDate, intRegionID), _
            "ESTSOLDATE", DateText(c.EstSolDate, intRegionID)}
        Return ReplaceTags(strText, strValues)
    End Function

    ''' <summary>
    ''' Replaces the task tags: [ACTIONID], [ACTIONTITLE], [ACTIONDESCRIPTION], [ACTIONNOTES],
    ''' [ACTIONRESOLUTION], [PERCENTCOMPLETE], [ACTIONDUEDATE], [ASSIGNEDTO] (first and last
    ''' name), [ASSIGNEDTOEMAIL] and [ESCALATIONLEVEL] (intLevel).
    ''' </summary>
    Public Function ParseActionMailText(ByVal oAction As CallActionDetails, ByVal strText As String, ByVal intRegionID As Integer, ByVal intLevel As Integer) As String
        Dim strValues As String() = {"ACTIONID", CStr(oAction.CallActionID), "ACTIONTITLE", oAction.ActionTitle, _
            "ACTIONDESCRIPTION", oAction.ActionDescription, "ACTIONNOTES", oAction.Notes, "ACTIONRESOLUTION", oAction.Resolution, _
            "PERCENTCOMPLETE", CStr(oAction.PercentComplete), "ACTIONDUEDATE", DateText(oAction.DueDate, intRegionID), _
            "ASSIGNEDTO", Trim(oAction.AssignedToFirstName & " " & oAction.AssignedToLastName), _
            "ASSIGNEDTOEMAIL", oAction.AssignedToEmail, "ESCALATIONLEVEL", CStr(intLevel)}
        Return ReplaceTags(strText, strValues)
    End Function

    ''' <summary>
    ''' Puts the survey link in place of [SURVEYLINK]: the survey address with the call number and
    ''' its check number, so the survey page can tell a real link from an edited one.
    ''' </summary>
    Public Function ApplySurveyCheckSum(ByVal strBody As String, ByVal strSurveyURL As String, ByVal intCallID As Integer) As String
        Dim objUtils As New utils1
        Dim strLink As String = strSurveyURL & If(InStr(strSurveyURL, "?") > 0, "&", "?") & "CallID=" & intCallID & "&CheckSum=" & objUtils.CalcCheckSum(CStr(intCallID))
        Return ReplaceTags(strBody, {"SURVEYLINK", strLink})
    End Function

    ''' <summary>
    ''' Adds strFooter at the end of the HTML: just before its last &lt;/body&gt;, or at the very end.
    ''' </summary>
    Public Function AppendToHTML(ByVal strHTML As String, ByVal strFooter As String) As String
        Dim intPos As Integer = InStrRev(If(strHTML, ""), "</body>", -1, CompareMethod.Text)
        If intPos = 0 Then Return strHTML & strFooter
        Return strHTML.Insert(intPos - 1, strFooter)
    End Function

    ''' <summary>
    ''' Puts strPrefix at the start of the HTML: just after its &lt;body ...&gt; tag, or in front.
    ''' </summary>
    Public Function PrefixToHTML(ByVal strHTML As String, ByVal strPrefix As String) As String
        Dim objMatch As Match = Regex.Match(If(strHTML, ""), "<body[^>]*>", RegexOptions.IgnoreCase)
        If Not objMatch.Success Then Return strPrefix & strHTML
        Return strHTML.Insert(objMatch.Index + objMatch.Length, strPrefix)
    End Function

    Private Shared Function ReplaceTags(ByVal strText As String, ByVal strValues As String()) As String
        If String.IsNullOrEmpty(strText) Then Return ""
        For i As Integer = 0 To strValues.Length - 1 Step 2
            strText = Replace(strText, "[" & strValues(i) & "]", If(strValues(i + 1), ""), 1, -1, CompareMethod.Text)
        Next
        Return strText
    End Function

    Private Shared Function DateText(ByVal datDate As Date, ByVal intRegionID As Integer) As String
        Dim oDateTools As New DateFormatTools
        If datDate = Nothing Then Return ""
        oDateTools.Region = intRegionID
        Return oDateTools.DisplayFormat(datDate)
    End Function
End Class
