''' <summary>
''' Dialog that shows and edits a server, database, username and password, each held in a private
''' field behind a property. The caller sets the properties, and Load copies them into the text
''' boxes. A username and password of "SSPI"/"SSPI", or both empty, switch the dialog to Windows
''' authentication. The check box and link keep the credential boxes in step, with the link copying
''' the console form's current connection settings.
''' </summary>
Public Class CustomConnection

    Dim _strServername As String
    Dim _strDatabase As String
    Dim _strUsername As String
    Dim _strPassword As String

    ''' <summary>
    ''' The value stays only in the backing field until Load copies it to the form; Shadows hides
    ''' any base member with the same name.
    ''' </summary>
    Public Shadows Property ServerName() As String
        Get
            Return _strServername
        End Get
        Set(ByVal value As String)
            _strServername = value
        End Set
    End Property
    Public Shadows Property Database() As String
        Get
            Return _strDatabase
        End Get
        Set(ByVal value As String)
            _strDatabase = value
        End Set
    End Property
    Public Shadows Property Username() As String
        Get
            Return _strUsername
        End Get
        Set(ByVal value As String)
            _strUsername = value
        End Set
    End Property
    Public Shadows Property Password() As String
        Get
            Return _strPassword
        End Get
        Set(ByVal value As String)
            _strPassword = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The fields are copied to the text boxes only here, so properties set after the form has
    ''' loaded are not shown.
    ''' </summary>
    Private Sub CustomConnection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtServer.Text = _strServername
        txtDatabase.Text = _strDatabase
        txtUsername.Text = _strUsername
        txtPassword.Text = _strPassword

        ' A username and password of "SSPI" mark integrated security, so the boxes are cleared and
        ' locked rather than showing the marker.
        If _strUsername = "SSPI" And _strPassword = "SSPI" Then
            txtUsername.Text = String.Empty
            txtPassword.Text = String.Empty
            txtUsername.Enabled = False
            txtPassword.Enabled = False
            ' Setting Checked also raises CheckedChanged when the value changes, and that handler
            ' clears and disables the same boxes.
            chkWinNT.Checked = True
        End If

        ' In VB a Nothing string compares equal to String.Empty, so properties that were never set
        ' also select Windows authentication.
        If CBool(_strUsername = String.Empty) And CBool(_strPassword = String.Empty) Then
            txtUsername.Enabled = False
            txtPassword.Enabled = False
            chkWinNT.Checked = True
        End If

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWinNT.CheckedChanged
        ' Unchecking re-enables the boxes but does not bring back values cleared when the box was
        ' checked.
        If chkWinNT.Checked = True Then
            txtUsername.Text = ""
            txtPassword.Text = ""
            txtUsername.Enabled = False
            txtPassword.Enabled = False
        Else
            txtUsername.Enabled = True
            txtPassword.Enabled = True
        End If
    End Sub

    Private Sub lnkConnection_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConnection.LinkClicked

        ' Parentheses are stripped from the console's server name, so "(local)" becomes "local".
        txtServer.Text = Replace(Replace(Console.strServerName, "(", ""), ")", "")
        txtDatabase.Text = Console.strDatabase
        ' Only the exact value "WinNT" selects integrated security; any other value copies the
        ' console's username and password.
        If Console.strAuthenticationType = "WinNT" Then
            chkWinNT.Checked = True
            txtUsername.Enabled = False
            txtPassword.Enabled = False
        Else
            chkWinNT.Checked = False
            txtUsername.Text = Console.strUsername
            txtPassword.Text = Console.strPassword
            txtUsername.Enabled = True
            txtPassword.Enabled = True
        End If
    End Sub
End Class
