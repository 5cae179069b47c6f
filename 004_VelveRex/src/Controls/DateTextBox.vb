Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel

Namespace Controls
#Region "DateTextBox"
    <ToolboxData("<{0}:DateTextBox runat=""server""></{0}:DateTextBox>")> _
    Public Class DateTextBox
        Inherits System.Web.UI.WebControls.TextBox

        ''' <summary>
        ''' Fallback for allowNull while no value has been put in view state, so an unconfigured box
        ''' accepts empty input.
        ''' </summary>
        Private _allowNull As Boolean = True
        Private _min As String = "1/1/1900"
        Private _max As String = "12/31/2999"
        ''' <summary>
        ''' Result of the latest ValidateDateEntry call. That method resets it to True before
        ''' checking, so an old failure never carries into a new check.
        ''' </summary>
        Public Shadows isValid As Boolean = True
        Private _errSource As String

        Public Property ErrorMessage As String = ""

        Public Property errSource() As String
            Get
                Return _errSource
            End Get
            Set(ByVal Value As String)
                _errSource = Value
            End Set
        End Property

        Public ReadOnly Property isNull() As Boolean
            Get
                ' Whitespace-only text counts as empty because the text is trimmed before its
                ' length is tested.
                isNull = (Me.Text.Trim.Length = 0)
            End Get
        End Property

        Public Property allowNull() As Boolean
            Get
                ' A value set through the setter is kept in view state and so survives postbacks.
                ' Until then the field default applies.
                If ViewState("allowNull") Is Nothing Then
                    Return _allowNull
                End If
                allowNull = CBool(ViewState("allowNull"))
            End Get
            Set(ByVal Value As Boolean)
                ViewState("allowNull") = Value
            End Set
        End Property

        Public Property Min() As Date
            Get
                'Do not allow min date to be before SQL min date 1/1/1753
                If CDate(ViewState("minDate")) < ConvertDate("minDate", "1/1/1753") Then
                    ' When minDate was never set, CDate of the missing view-state entry yields the
                    ' earliest Date value, which is below the floor. So an unset Min reads as
                    ' 1/1/1753, and that value is written back.
                    ViewState("minDate") = "1/1/1753"
                End If

                Return CDate(ViewState("minDate"))
            End Get
            Set(ByVal Value As Date)
                'Do not allow min date to be before SQL min date 1/1/1753
                If CDate(Value) < ConvertDate("minDate", "1/1/1753") Then
                    ' Earlier dates are raised to the floor through implicit string-to-Date
                    ' conversion, so setting 1/1/1700 stores 1/1/1753.
                    Value = "1/1/1753"
                End If
                ViewState("minDate") = Value
            End Set
        End Property

        Public Property Max() As Date
            Get
                If ViewState("maxDate") Is Nothing Then
                    ' An unset maximum falls back to the 12/31/2999 default in _max, parsed
                    ' through ConvertDate.
                    Return ConvertDate("maxDate", _max)
                End If

                'Do not allow max date to be after SQL max date 12/31/9999
                If CDate(ViewState("maxDate")) > ConvertDate("maxDate", "12/31/9999") Then
                    ' A stored value above the ceiling is replaced in view state, so later reads
                    ' return the ceiling directly.
                    ViewState("maxDate") = "12/31/9999"
                End If

                Return CDate(ViewState("maxDate"))
            End Get
            Set(ByVal Value As Date)
                'Do not allow max date to be after SQL max date 12/31/9999
                If CDate(Value) > ConvertDate("maxDate", "12/31/9999") Then
                    Value = "12/31/9999"
                End If

                ViewState("maxDate") = Value
            End Set
        End Property

        ''' <summary>
        ''' Parses strForm with CDate, which follows the current culture's date format. Any parse
        ''' failure becomes a plain Exception naming who, with underscores shown as spaces; e.g. who
        ''' "max_date" gives "Invalid format in max date.".
        ''' </summary>
        Private Function ConvertDate(ByVal who As String, ByVal strForm As String) As Date
            Try
                Return CDate(strForm)
            Catch e As Exception
                Throw New Exception("Invalid format in " & Replace(who, "_", " ") & ".")
            End Try
        End Function

        ' Hide default validation setting from property box
        Public Overrides Property CausesValidation() As Boolean
            Get
                Return MyBase.CausesValidation
            End Get
            Set(ByVal Value As Boolean)
                ' Whatever is assigned, the base value is set to False, so this box never triggers
                ' page validation on postback. Checking happens only through ValidateDateEntry and
                ' ValidateDateRange.
                MyBase.CausesValidation = False
            End Set
        End Property

        ''' <summary>
        ''' Checks that strTextValue, not the control's own Text, parses as a date, updates isValid
        ''' and throws on failure. A Nothing argument fails at the Length test.
        ''' </summary>
        Public Sub ValidateDateEntry(ByVal strName As String, ByVal strTextValue As String)
            Dim strErrMessage As String
            Dim dtmNull As Date

            strErrMessage = ErrorMessage
            isValid = True

            ' Non-empty text must convert. Empty text is valid only when allowNull is True, so
            ' with allowNull False an empty box throws the error below.
            If strTextValue.Length > 0 Then
                Try
                    ' Already validated on keypress, but just in case...
                    dtmNull = CDate(strTextValue)
                Catch e As Exception
                    isValid = False
                End Try
            Else
                ' Validate based on new allowNull property
                isValid = allowNull
            End If


            If Not isValid Then
                If strErrMessage.Length = 0 Then
                    ' A custom ErrorMessage wins. Otherwise, e.g., strName "Start Date" with text
                    ' "abc" throws "Start Date must be a valid Date.".
                    strErrMessage = strName & " must be a valid Date."
                End If

                Throw New Exception(strErrMessage)
            End If

        End Sub

        ''' <summary>
        ''' Expects text that already passed ValidateDateEntry, since CDate throws its own cast
        ''' error on unparsable text. Empty text skips the check, and both bounds are inclusive, so
        ''' a date equal to Min or Max passes.
        ''' </summary>
        Public Sub ValidateDateRange(ByVal strName As String, ByVal strTextValue As String)
            ' range validation and error message
            Dim strMinErrMessage As String
            Dim strMaxErrMessage As String
            Dim dtmTmp As DateTime

            ' Both messages are built up front by concatenating the bound dates as text in the
            ' current culture. For an unset Min, this reads as "<name> must be beyond" followed by
            ' 1753-01-01.
            strMinErrMessage = strName & " must be beyond " & Min()
            strMaxErrMessage = strName & " must be before " & Max()

            If strTextValue.Length > 0 Then
                dtmTmp = CDate(strTextValue)

                If dtmTmp < Min() Then
                    Throw New System.Exception(strMinErrMessage)
                End If

                If dtmTmp > Max() Then
                    Throw New System.Exception(strMaxErrMessage)
                End If
            End If

        End Sub
    End Class
#End Region
End Namespace
