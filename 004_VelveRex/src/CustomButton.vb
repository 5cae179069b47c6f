''' <summary>
''' Holds the settings of one button on the custom button bar: its label, an image with mouse-over
''' text, a URL with a target window and window features, and a script command. Each property is a
''' plain get and set over its own backing field with no checks, so any string that is never set
''' stays Nothing.
''' </summary>
Public Class CustomButton
    Private _intButtonID As Integer
    Private _strButtonText As String
    Private _strImageURL As String
    Private _strImageMouseOver As String
    Private _strButtonURL As String
    Private _strButtonTarget As String
    Private _strButtonFeatures As String
    Private _strButtonCommand As String

    Public Property ButtonID() As Integer
        Set(ByVal Value As Integer)
            _intButtonID = Value
        End Set
        Get
            Return _intButtonID
        End Get
    End Property

    Public Property ButtonText() As String
        Set(ByVal Value As String)
            _strButtonText = Value
        End Set
        Get
            Return _strButtonText
        End Get
    End Property

    Public Property ImageURL() As String
        Set(ByVal Value As String)
            _strImageURL = Value
        End Set
        Get
            Return _strImageURL
        End Get
    End Property

    Public Property ImageMouseOver() As String
        Set(ByVal Value As String)
            _strImageMouseOver = Value
        End Set
        Get
            Return _strImageMouseOver
        End Get
    End Property

    Public Property ButtonURL() As String
        Set(ByVal Value As String)
            _strButtonURL = Value
        End Set
        Get
            Return _strButtonURL
        End Get
    End Property

    ''' <summary>
    ''' On the bar page, the target is added to the window.open call only when it is non-empty.
    ''' </summary>
    Public Property ButtonTarget() As String
        Set(ByVal Value As String)
            _strButtonTarget = Value
        End Set
        Get
            Return _strButtonTarget
        End Get
    End Property

    ''' <summary>
    ''' On the bar page, the features are added to the window.open call only when they are
    ''' non-empty.
    ''' </summary>
    Public Property ButtonFeatures() As String
        Set(ByVal Value As String)
            _strButtonFeatures = Value
        End Set
        Get
            Return _strButtonFeatures
        End Get
    End Property

    ''' <summary>
    ''' When non-empty, the bar page uses this command as is and ignores ButtonURL, ButtonTarget and
    ''' ButtonFeatures.
    ''' </summary>
    Public Property ButtonCommand() As String
        Set(ByVal Value As String)
            _strButtonCommand = Value
        End Set
        Get
            Return _strButtonCommand
        End Get
    End Property

End Class
