Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls
#Region "NumberTextBox"
    <ToolboxData("<{0}:NumberTextBox runat=""server""></{0}:NumberTextBox>")> _
    Public Class NumberTextBox
        Inherits System.Web.UI.WebControls.TextBox

        Private _allowNull As Boolean = False
        ''' <summary>
        ''' Together with _max, this gives a default range of 1 to Decimal.MaxValue, so until Min is
        ''' set, zero and negative numbers fail ValidateRange.
        ''' </summary>
        Private _min As Decimal = 1
        Private _minErrMessage As String
        Private _max As Decimal = Decimal.MaxValue
        Private _maxErrMessage As String

        ''' <summary>
        ''' Outcome of the latest ValidateNumberEntry call; ValidateRange does not change it.
        ''' </summary>
        Public Property isValid As Boolean = True
        Public Property ErrorMessage As String = ""

        Public Property Min() As Decimal

            Get
                ' Set values live in view state and survive postbacks; the field default applies
                ' only while unset.
                If ViewState("MinNum") Is Nothing Then Return _min
                Return CType(ViewState("MinNum"), Decimal)
            End Get
            Set(ByVal Value As Decimal)
                ViewState("MinNum") = Value
            End Set
        End Property


        Public Property Max() As Decimal
            Get
                If ViewState("MaxNum") Is Nothing Then Return _max
                Return CType(ViewState("MaxNum"), Decimal)
            End Get
            Set(ByVal Value As Decimal)
                ViewState("MaxNum") = Value
            End Set
        End Property

        ' Hide default validation setting from property box
        Public Overrides Property CausesValidation() As Boolean
            Get
                Return MyBase.CausesValidation
            End Get
            Set(ByVal Value As Boolean)
                ' Any assignment stores False, so the box never triggers page validation. Checks
                ' run only through ValidateNumberEntry and ValidateRange.
                MyBase.CausesValidation = False
            End Set
        End Property

        Public Property allowNull() As Boolean
            Get
                ' With no view-state entry, CBool of Nothing yields False, so empty input is
                ' rejected until allowNull is set to True.
                allowNull = CBool(ViewState("allowNull"))
            End Get
            Set(ByVal Value As Boolean)
                ViewState("allowNull") = Value
            End Set
        End Property

        ''' <summary>
        ''' Parses strTextValue with CDec, which follows the current culture's number format. Empty
        ''' text is valid only when allowNull is True. A failure throws the trimmed ErrorMessage, or
        ''' a default message when that is blank.
        ''' </summary>
        Public Sub ValidateNumberEntry(ByVal strName As String, ByVal strTextValue As String)
            Dim strErrMessage As String
            Dim msngTemp As Decimal

            ' Trim whitespaces
            strErrMessage = Trim(ErrorMessage)

            ' success is now the latest validation result
            Me.isValid() = True
            If strTextValue.Length > 0 Then
                Try
                    ' Already validated on keypress, but just in case...
                    msngTemp = CDec(strTextValue)
                Catch e As Exception
                    Me.isValid() = False
                End Try
            Else
                ' Validate based on new allowNull property
                Me.isValid() = Me.allowNull
            End If

            If Me.isValid() = False Then
                If strErrMessage.Length = 0 Then
                    ' E.g. strName "Quantity" with text "12a" throws "Quantity must be a valid
                    ' decimal number.".
                    strErrMessage = strName & " must be a valid decimal number."
                End If

                Throw New System.Exception(strErrMessage)    ' exits this sub
            End If
        End Sub

        ''' <summary>
        ''' Inclusive range check that expects text already accepted by ValidateNumberEntry. E.g.
        ''' with Min 1, text "0.5" throws "Quantity must be &gt;= 1", while "1" passes.
        ''' </summary>
        Public Sub ValidateRange(ByVal strName As String, ByVal strTextValue As String)
            ' range validation and error message  =======================================

            Dim strMinErrMessage As String
            Dim strMaxErrMessage As String
            Dim msngTemp As Decimal

            strMinErrMessage = strName & " must be >= " & Me.Min
            strMaxErrMessage = strName & " must be <= " & Me.Max

            ' Empty text leaves early only when nulls are allowed. With allowNull False, it
            ' reaches CDec, which throws a cast error instead of a range message.
            If strTextValue.Length = 0 AndAlso Me.allowNull Then Exit Sub

            ' already validated so don't need TryParse() here
            msngTemp = CDec(strTextValue)

            If msngTemp < Me.Min Then
                Throw New System.Exception(strMinErrMessage)
            End If

            If msngTemp > Me.Max Then
                Throw New System.Exception(strMaxErrMessage)
            End If
        End Sub

        Protected Overrides Sub CreateChildControls()
            MyBase.CreateChildControls()
        End Sub

    End Class
#End Region
End Namespace
