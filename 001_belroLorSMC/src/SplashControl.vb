' Fills the splash panel with the product name and version from ProjectInfo, then adds release
' details read from ApplicationSettings.xml in Console.strBasePath. The Load handler writes the
' intro text first and then calls GetReleaseNotes. GetReleaseNotes builds one label for each
' ConfigurationData element and places it inside lblIntro as a child control, docked at the
' bottom.
Option Explicit On
Option Strict On

Imports System.Xml

Public Class SplashControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub SplashControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ProjectInfo As New ProjectInfo

        Me.lblIntro.Text = _
            ProjectInfo.Product.ToString & ControlChars.NewLine & _
            "version: " & ProjectInfo.Version.ToString & ControlChars.NewLine & _
            ControlChars.NewLine & _
            "Management tool to help setup and configure belroLor HelpDesk."

        Call GetReleaseNotes()
    End Sub

    ''' <summary>
    ''' Each label's text is built in child-node order: the release date sets the text, and the
    ''' notes are then appended to it.
    ''' </summary>
    Public Sub GetReleaseNotes()
        Dim aXmlDocument As XmlDocument
        Dim aXmlNodeList, aXmlNodeReleaseInfo As XmlNodeList
        Dim aXmlNode, aXmlNodeListItem As XmlNode
        Dim aLabel As Label

        aXmlDocument = New XmlDocument
        ' Load throws if the settings file is missing or malformed. Nothing here catches that, so
        ' the error reaches the form's Load handler.
        aXmlDocument.Load(Console.strBasePath & "\ApplicationSettings.xml")

        aXmlNodeList = aXmlDocument.GetElementsByTagName("ConfigurationData")
        For Each aXmlNodeListItem In aXmlNodeList
            aLabel = New Label
            aXmlNodeReleaseInfo = aXmlNodeListItem.ChildNodes

            For Each aXmlNode In aXmlNodeReleaseInfo
                If String.Compare(aXmlNode.Name, "ReleaseDate") = 0 Then
                    aLabel.Location = New Point(0, 0)
                    aLabel.AutoSize = True
                    aLabel.Dock = DockStyle.Bottom
                    ' CDate parses the text with the current culture. A date it cannot read raises
                    ' an InvalidCastException.
                    aLabel.Text = "Release Date: " & FormatDateTime(CDate(aXmlNode.InnerText), DateFormat.LongDate)
                End If

                If String.Compare(aXmlNode.Name, "ReleaseNotes") = 0 Then
                    ' The notes are appended directly after the date with no separator, and only
                    ' follow it when ReleaseDate comes earlier in the XML.
                    aLabel.Text &= aXmlNode.InnerText
                End If

                If String.Compare(aXmlNode.Name, "ExtendedNotes") = 0 Then
                    ' An empty ExtendedNotes element adds no heading and no blank lines.
                    If aXmlNode.InnerText <> "" Then
                        aLabel.Text &= ControlChars.NewLine & ControlChars.NewLine & "Release Notes: " & aXmlNode.InnerText
                    End If
                End If
                Me.lblIntro.Controls.Add(aLabel)
            Next
        Next
    End Sub
End Class
