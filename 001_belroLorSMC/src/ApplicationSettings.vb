' Edits the application settings. The setting definitions come from ApplicationSettings.xml under
' Console.strBasePath, and their stored values come from the active rows of
' tbl_ApplicationSettings. SetupResultTable and ReadXML parse the same XML into two tables:
' objResultTable holds the values to save, and objDataTable holds how each setting is shown, which
' GenerateCustomControls turns into one tree node and one hidden group box per setting in Panel9.
' ReloadSettings overlays the database values through UpdateDataTable, which also fills the
' editors. Picking a tree node copies the visible editor back into objResultTable before
' switching, and Apply saves objResultTable row by row after offering to align connection settings
' listed in strDSNList with the connection held in Console's server, database, username and
' password fields.
Imports System.Data.Common
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ApplicationSettings
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' One row per setting element in the XML, with 13 columns in the order ReadXML adds them;
    ''' GenerateCustomControls reads them by index, so the column order is part of how the two
    ''' methods fit together.
    ''' </summary>
    Dim objDataTable As New Data.DataTable("AppSettings")
    ''' <summary>
    ''' Values to be written back: ID, Name, DataValue1 to DataValue4 and DataType. For connection
    ''' types 5 and 6 the four value columns hold server, database, username and password; other
    ''' types use DataValue1 only.
    ''' </summary>
    Dim objResultTable As New Data.DataTable("Results")

    ''' <summary>
    ''' Names of connection settings that differ from the Console connection, each followed by a
    ''' comma, e.g. two names give "NameA,NameB,". ReloadSettings rebuilds it, SetConnectionValue
    ''' adds and removes entries, and SetDSNToCurrent strips and restores the final comma.
    ''' </summary>
    Dim strDSNList As String = ""

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub ApplicationSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'If SMC is invoked by BelroLor, then Console.strConnectionString will be defined. If SMC is
            'invoked by ixvadorTools, then Console.strConnectionString will not be defined and hence 
            'we have to check here.
            If Console.strConnectionString <> "" Then
                'Load properties here from XML
                Call Me.SetupResultTable()
                ' GetReleaseDate reads the XML on its own and needs only Console.strBasePath, so
                ' its place between the two table loads does not affect them.
                GetReleaseDate()

                Call Me.ReadXML()
                ' Set only after all three loads succeed; when the connection string is empty
                ' nothing is loaded and the flag is left as it was.
                Console.blnSettingsLoaded = True
            End If
        Catch ex As Exception
            ' Any failure in the three loads, such as a missing XML file, a non-numeric datatype
            ' or an unparsable selectbelow value, is shown with its stack trace and then whichever
            ' form is active is closed.
            MsgBox("Source: " & ex.StackTrace & vbNewLine & _
                    "Message: " & ex.Message)
            System.Windows.Forms.Form.ActiveForm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the ReleaseDate and ReleaseNotes children of every ConfigurationData element into
    ''' lblReleaseNotes; the label is never cleared here, so each call adds to what is already
    ''' shown.
    ''' </summary>
    Public Sub GetReleaseDate()
        Dim xmlDocumentSettings As New XmlDocument
        ' Each loader opens the file itself, so a missing or malformed file throws out of the
        ' first one that runs.
        xmlDocumentSettings.Load(Console.strBasePath & "\ApplicationSettings.xml")
        Dim objNodeList As  _
                XmlNodeList = xmlDocumentSettings.GetElementsByTagName("ConfigurationData")
        For Each objNode As XmlNode In objNodeList
            Dim xmlFields As  _
                XmlNodeList = objNode.ChildNodes
            For Each xmlField As XmlNode In xmlFields
                If String.Compare(xmlField.Name, "ReleaseDate") = 0 Then
                    ' This appends, so each ConfigurationData element keeps its date and notes. CDate
                    ' throws on a date it cannot parse, and in the Load handler that closes the form.
                    lblReleaseNotes.Text = lblReleaseNotes.Text & "Release Date: " & FormatDateTime(CDate(xmlField.InnerText), DateFormat.LongDate)
                End If

                If String.Compare(xmlField.Name, "ReleaseNotes") = 0 Then
                    ' The notes go after the current text while the line break goes in front of
                    ' all of it; with the date child first, the label reads as a line break, the
                    ' date line, then the notes with no separator.
                    lblReleaseNotes.Text = vbNewLine & lblReleaseNotes.Text & xmlField.InnerText
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds objResultTable from scratch: schema first, then one row per setting element with
    ''' its id, name and datatype attributes and the data1 to data4 attributes of its first value
    ''' child. These XML values are the defaults that ReloadSettings later overwrites with database
    ''' values and ModifyApplicationSettings saves.
    ''' </summary>
    Public Sub SetupResultTable()
        'This subroutine needs to be done before we read the XML into the data table as
        'it replicates the format of the data table. 
        Dim newRow As Data.DataRow
        Dim xmlDocumentSettings As New XmlDocument
        xmlDocumentSettings.Load(Console.strBasePath & "\ApplicationSettings.xml")

        objResultTable.Columns.Clear()
        objResultTable.Columns.Add(New Data.DataColumn("ID", _
                                    GetType(System.String)))
        objResultTable.Columns.Add(New Data.DataColumn("Name", _
                                    GetType(System.String)))
        objResultTable.Columns.Add(New Data.DataColumn("DataValue1", _
                                    GetType(System.String)))
        objResultTable.Columns.Add(New Data.DataColumn("DataValue2", _
                                    GetType(System.String)))
        objResultTable.Columns.Add(New Data.DataColumn("DataValue3", _
                                    GetType(System.String)))
        objResultTable.Columns.Add(New Data.DataColumn("DataValue4", _
                                    GetType(System.String)))
        ' DataType is Int32, so a datatype attribute that is not a number throws when assigned,
        ' and a missing one leaves DBNull that the Integer casts in UpdateDataTable and
        ' ModifyApplicationSettings reject.
        objResultTable.Columns.Add(New Data.DataColumn("DataType", _
                            GetType(System.Int32)))

        objResultTable.Rows.Clear()

        Dim xmlFields As XmlNodeList
        Dim xmlField As XmlNode
        'Start reading the XML file and output to datatable
        Dim objNodeList As  _
                XmlNodeList = xmlDocumentSettings.GetElementsByTagName("ApplicationSettings")
        For Each objNode As XmlNode In objNodeList
            xmlFields = objNode.ChildNodes
            For Each xmlField In xmlFields
                Dim xmlDetails As XmlNodeList = xmlField.ChildNodes
                Dim xmlAttributes As Xml.XmlAttributeCollection = xmlField.Attributes
                ' Child names containing "#" are DOM nodes such as #text and #comment, so only
                ' element children become settings; ReadXML applies the same filter, giving both
                ' tables rows for the same settings in the same order.
                If InStr(xmlField.Name, "#", CompareMethod.Text) = 0 Then
                    newRow = objResultTable.NewRow
                    Dim objAttribute As Xml.XmlAttribute
                    ' Attribute names are matched case-sensitively here; columns 0, 1 and 6 are
                    ' ID, Name and DataType.
                    For Each objAttribute In xmlAttributes
                        If String.Compare(objAttribute.Name, "id") = 0 Then
                            newRow(0) = objAttribute.Value
                        End If
                        If String.Compare(objAttribute.Name, "name") = 0 Then
                            newRow(1) = objAttribute.Value
                        End If
                        If String.Compare(objAttribute.Name, "datatype") = 0 Then
                            newRow(6) = objAttribute.Value
                        End If
                    Next

                    Dim xmlDetail As XmlNode
                    For Each xmlDetail In xmlDetails
                        Dim xmlDetailAttributes As Xml.XmlAttributeCollection = xmlDetail.Attributes
                        If InStr(xmlDetail.Name, "#", CompareMethod.Text) = 0 Then
                            ' Only the first value child is read (Exit For below); further value
                            ' children, which ReadXML turns into list entries, do not change the
                            ' stored default.
                            If String.Compare(xmlDetail.Name, "value", True) = 0 Then
                                Dim xmlDetailAttribute As Xml.XmlAttribute
                                For Each xmlDetailAttribute In xmlDetailAttributes
                                    If String.Compare(xmlDetailAttribute.Name, "data1") = 0 Then
                                        newRow(2) = xmlDetailAttribute.Value
                                    End If
                                    If String.Compare(xmlDetailAttribute.Name, "data2") = 0 Then
                                        newRow(3) = xmlDetailAttribute.Value
                                    End If
                                    If String.Compare(xmlDetailAttribute.Name, "data3") = 0 Then
                                        newRow(4) = xmlDetailAttribute.Value
                                    End If
                                    If String.Compare(xmlDetailAttribute.Name, "data4") = 0 Then
                                        newRow(5) = xmlDetailAttribute.Value
                                    End If
                                Next
                                Exit For
                            End If
                        End If
                    Next
                    ' A setting with no value child still gets a row, with its four data columns
                    ' left DBNull, which ModifyApplicationSettings writes as empty strings.
                    objResultTable.Rows.Add(newRow)
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Rebuilds objDataTable from the setting elements and adds one tree node per name attribute,
    ''' then builds the editors. Multi-valued fields are packed into strings: list values and their
    ''' labels are joined by line feeds, and connection parts are joined by semicolons.
    ''' </summary>
    Public Sub ReadXML()
        Dim newRow As DataRow
        Dim xmlDocumentSettings As New XmlDocument
        xmlDocumentSettings.Load(Console.strBasePath & "\ApplicationSettings.xml")
        Dim n As TreeNode

        ' GenerateCustomControls reads these columns by index 0 to 12, so new columns belong at
        ' the end.
        objDataTable.Columns.Clear()
        objDataTable.Columns.Add(New Data.DataColumn("ID", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("Name", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("Property", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("DataValue", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("DisplayValue", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("DataType", _
                                    GetType(System.Int32)))
        objDataTable.Columns.Add(New Data.DataColumn("DisplayType", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("Notes", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("Readonly", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("SQLQuery", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("SelectBelow", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("SelectBelowValue", _
                                    GetType(System.String)))
        objDataTable.Columns.Add(New Data.DataColumn("SelectBelowText", _
                                    GetType(System.String)))

        objDataTable.Rows.Clear()

        Dim xmlFields As XmlNodeList
        Dim xmlField As XmlNode
        'Start reading the XML file and output to datatable
        Dim objNodeList As  _
                XmlNodeList = xmlDocumentSettings.GetElementsByTagName("ApplicationSettings")
        For Each objNode As XmlNode In objNodeList
            xmlFields = objNode.ChildNodes
            For Each xmlField In xmlFields
                Dim xmlDetails As XmlNodeList = xmlField.ChildNodes
                Dim xmlAttributes As Xml.XmlAttributeCollection = xmlField.Attributes

                If InStr(xmlField.Name, "#", CompareMethod.Text) = 0 Then

                    newRow = objDataTable.NewRow
                    Dim objAttribute As Xml.XmlAttribute
                    For Each objAttribute In xmlAttributes
                        'Capture the attributes
                        If String.Compare(objAttribute.Name, "id") = 0 Then
                            newRow(0) = objAttribute.Value
                        End If
                        If String.Compare(objAttribute.Name, "name") = 0 Then
                            ' Each name attribute adds a node with image 1 under
                            ' TreeView1.Nodes(0), which must already exist; the node text is what
                            ' TreeView1_AfterSelect and UpdateDataTable match against Name.
                            n = New TreeNode
                            n.ImageIndex = 1
                            n.SelectedImageIndex = 1
                            n.Text = objAttribute.Value
                            TreeView1.Nodes(0).Nodes.Add(n)
                            newRow(1) = objAttribute.Value
                        End If
                        If String.Compare(objAttribute.Name, "label") = 0 Then
                            newRow(2) = objAttribute.Value
                        End If
                        ' The value loop below casts this column to Integer, so datatype must be
                        ' present and numeric; attributes are read before the children, so it is
                        ' set in time.
                        If String.Compare(objAttribute.Name, "datatype") = 0 Then
                            newRow(5) = objAttribute.Value
                        End If
                        If String.Compare(objAttribute.Name, "displaytype") = 0 Then
                            newRow(6) = objAttribute.Value
                        End If
                        ' Stored as text and cast to Boolean later, so "True" or "False" is
                        ' expected; when the attribute is absent the row gets "False" further
                        ' down.
                        If String.Compare(objAttribute.Name, "readonly") = 0 Then
                            newRow(8) = objAttribute.Value
                        End If
                    Next

                    ' Accumulators reset for each setting element: strSelectBelowValue collects
                    ' the data values and strLabel collects the display labels.
                    Dim strSelectBelowValue As String = ""
                    Dim strValue As String = ""
                    Dim strLabel As String = ""
                    Dim strSQLQuery As String = ""
                    Dim strNotes As String = ""
                    ' Defaults for the optional sqlquery attributes: no placeholder entry,
                    ' placeholder value "0" and text "{Select Below}".
                    Dim bolSelectBelow As Boolean = False
                    Dim strSelectBelow As String = "0"
                    Dim strSelectBelowText As String = "{Select Below}"
                    Dim xmlDetail As XmlNode
                    For Each xmlDetail In xmlDetails
                        Dim xmlDetailAttributes As Xml.XmlAttributeCollection = xmlDetail.Attributes

                        If InStr(xmlDetail.Name, "#", CompareMethod.Text) = 0 Then
                            ' Child element names are matched case-insensitively (third argument
                            ' True), unlike the attribute names.
                            If String.Compare(xmlDetail.Name, "notes", True) = 0 Then
                                strNotes = xmlDetail.InnerText
                            End If
                            If String.Compare(xmlDetail.Name, "sqlquery", True) = 0 Then
                                strSQLQuery = xmlDetail.InnerText
                                'Added in 2.0.0.33052
                                Dim xmlDetailAttribute As Xml.XmlAttribute
                                For Each xmlDetailAttribute In xmlDetailAttributes
                                    If String.Compare(xmlDetailAttribute.Name, "selectbelow") = 0 AndAlso _
                                        xmlDetailAttribute.Value <> "" Then
                                        ' The attribute text is converted to Boolean, so "True" or
                                        ' "False" works and any other non-empty text throws and
                                        ' ends the load.
                                        bolSelectBelow = xmlDetailAttribute.Value
                                    End If
                                    If String.Compare(xmlDetailAttribute.Name, "selectbelowvalue") = 0 AndAlso _
                                        xmlDetailAttribute.Value <> "" Then
                                        strSelectBelow = xmlDetailAttribute.Value
                                    End If
                                    If String.Compare(xmlDetailAttribute.Name, "selectbelowtext") = 0 AndAlso _
                                        xmlDetailAttribute.Value <> "" Then
                                        strSelectBelowText = xmlDetailAttribute.Value
                                    End If
                                Next
                            End If
                            ' Every value child contributes, in document order, unlike
                            ' SetupResultTable, which stops at the first.
                            If String.Compare(xmlDetail.Name, "value", True) = 0 Then
                                Dim xmlDetailAttribute As Xml.XmlAttribute
                                For Each xmlDetailAttribute In xmlDetailAttributes
                                    ' newRow(5) holds the datatype from the attributes above.
                                    ' Types 5 and 6 join data1 to data4 with a semicolon after
                                    ' each, in attribute order; e.g. data1="srv" data2="db"
                                    ' data3="u" data4="p" gives "srv;db;u;p;", the form
                                    ' GenerateCustomControls splits for CustomConnection.
                                    If CType(newRow(5), Integer) = 5 Or CType(newRow(5), Integer) = 6 Then
                                        If String.Compare(xmlDetailAttribute.Name, "data1") = 0 Then
                                            strValue = xmlDetailAttribute.Value
                                            strSelectBelowValue = strSelectBelowValue & strValue & ";"
                                        End If
                                        If String.Compare(xmlDetailAttribute.Name, "data2") = 0 Then
                                            strValue = xmlDetailAttribute.Value
                                            strSelectBelowValue = strSelectBelowValue & strValue & ";"
                                        End If
                                        If String.Compare(xmlDetailAttribute.Name, "data3") = 0 Then
                                            strValue = xmlDetailAttribute.Value
                                            strSelectBelowValue = strSelectBelowValue & strValue & ";"
                                        End If
                                        If String.Compare(xmlDetailAttribute.Name, "data4") = 0 Then
                                            strValue = xmlDetailAttribute.Value
                                            strSelectBelowValue = strSelectBelowValue & strValue & ";"
                                        End If
                                    Else
                                        'Add the data values
                                        If String.Compare(xmlDetailAttribute.Name, "data1") = 0 Then
                                            ' Other types take data1 from each value child
                                            ' followed by a line feed, so children A and B give
                                            ' "A" & vbLf & "B" & vbLf; that trailing line feed is
                                            ' why the later splits yield one extra empty element.
                                            strValue = xmlDetailAttribute.Value
                                            strSelectBelowValue = strSelectBelowValue & strValue & vbLf
                                        End If

                                        'Add the data labels for the combo list. If no labels defined
                                        'then the underlying values will be used instead.
                                        If String.Compare(xmlDetailAttribute.Name, "label") = 0 Then
                                            ' A blank label falls back to strValue, the last data1
                                            ' read, so data1 must come before label in the element
                                            ' for the fallback to use this child's value. A value
                                            ' child with no label attribute adds nothing to
                                            ' strLabel, so values and labels stay line-for-line
                                            ' aligned only if every value child has a label
                                            ' attribute.
                                            If xmlDetailAttribute.Value = "" Then
                                                strLabel = strLabel & strValue & vbLf
                                            Else
                                                strLabel = strLabel & xmlDetailAttribute.Value & vbLf
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    newRow(3) = strSelectBelowValue
                    newRow(4) = strLabel
                    newRow(7) = strNotes
                    ' Defaulting to "False" keeps the Boolean cast in GenerateCustomControls from
                    ' meeting DBNull.
                    If IsDBNull(newRow(8)) Then
                        newRow(8) = "False"
                    End If
                    newRow(9) = strSQLQuery
                    'Added in 2.0.0.33052
                    newRow(10) = bolSelectBelow
                    ' Column 10 stores the Boolean as "True" or "False" text; columns 11 and 12
                    ' keep their defaults unless the sqlquery element gave non-empty attributes.
                    newRow(11) = strSelectBelow
                    newRow(12) = strSelectBelowText
                    objDataTable.Rows.Add(newRow)
                End If
            Next
        Next

        'Now that the data has been retrieved from datatable, generate controls on the GroupBox.
        Call Me.GenerateCustomControls()
    End Sub

    ''' <summary>
    ''' Builds one hidden group box per objDataTable row inside Panel9. Each box holds a
    ''' single-column TableLayoutPanel whose first control is the notes label and whose second is
    ''' the editor. ShowControl, UpdateDataTable and the Set methods find a box by the name
    ''' "GroupBox_" plus the setting name and reach its editor as Controls(0).Controls(1), so this
    ''' layout and naming must stay in step with them.
    ''' </summary>
    Public Sub GenerateCustomControls()
        Dim bolReadOnly As Boolean = False, bolSelectBelow As Boolean = False
        Dim j As Integer, intDataType As Integer, i As Integer, objControl As Object
        Dim objComboBox As System.Windows.Forms.ComboBox
        Dim objGroupBox As GroupBox
        Dim objLabel As Label
        Dim objTextBox As System.Windows.Forms.TextBox
        Dim strFieldValue As String, strFieldDisplay As String, strFieldName As String
        Dim strFieldLabel As String, strxmlValue As String, strxmlSqlQuery As String
        Dim strFieldNotes As String
        Dim strSelectBelow As String = "0", strSelectBelowText As String = "{Select Below}"
        For i = 0 To objDataTable.Rows.Count - 1
            ' These casts throw on DBNull, so every setting element needs a numeric id and
            ' datatype plus label and displaytype attributes; ReadXML always fills the value,
            ' display, notes, readonly and select-below columns.
            j = CType(objDataTable.Rows(i).Item(0), Integer)
            strFieldName = CType(objDataTable.Rows(i).Item(1), String)
            strFieldLabel = CType(objDataTable.Rows(i).Item(2), String)
            strFieldValue = CType(objDataTable.Rows(i).Item(3), String)
            strFieldDisplay = CType(objDataTable.Rows(i).Item(4), String)
            intDataType = CType(objDataTable.Rows(i).Item(5), Integer)
            strxmlValue = CType(objDataTable.Rows(i).Item(6), String)
            strFieldNotes = CType(objDataTable.Rows(i).Item(7), String)
            bolReadOnly = CType(objDataTable.Rows(i).Item(8), Boolean)
            strxmlSqlQuery = CType(objDataTable.Rows(i).Item(9), String)
            bolSelectBelow = CType(objDataTable.Rows(i).Item(10), Boolean)
            strSelectBelow = CType(objDataTable.Rows(i).Item(11), String)
            strSelectBelowText = CType(objDataTable.Rows(i).Item(12), String)
            objLabel = New Label
            objLabel.Dock = DockStyle.Top
            objLabel.Location = New Point(0, 0)
            objLabel.AutoSize = True
            'Trim the text in case there are spaces at the back.
            objLabel.Text = Trim(strFieldNotes.Normalize)

            'Check if it's a list. If a SQL query is defined,
            'then get the list of values from the database.
            If Trim(strxmlSqlQuery) <> "" Then
                'Its a list value. Populate the listbox object with the data
                'from the database.
                Dim strSelectTextList As String = "", strSelectValueList As String = ""
                ' A non-blank sqlquery takes precedence over datatype, so the editor is a list
                ' filled from the query whatever the type.
                Dim aryDisplayText() As String
                Dim aryDataText() As String
                Dim k As Integer
                objComboBox = New System.Windows.Forms.ComboBox
                objComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                objComboBox.Name = "Combo_" & strFieldName
                objComboBox.Dock = DockStyle.Top

                'Call the function that will read the drop-down list value from db.
                Call GetListFromDB(strxmlSqlQuery, strSelectValueList, strSelectTextList)

                'Fill them into the dropdown control.
                aryDisplayText = strSelectValueList.Split(ControlChars.Lf)
                ' GetListFromDB ends both strings with a line feed, so each split has a trailing
                ' empty element; aryDisplayText holds the KeyValue column and aryDataText holds
                ' the KeyText column.
                aryDataText = strSelectTextList.Split(ControlChars.Lf)

                'If SelectBelow is true, then insert the select below as the first option
                If bolSelectBelow Then
                    ' Inserted at index 0 and built from strSelectBelow and strSelectBelowText, so
                    ' the placeholder is what gets selected below.
                    objComboBox.Items.Insert(0, New DataValueType(strSelectBelow, strSelectBelowText))
                End If
                ' UBound - 1 skips the trailing empty element; e.g. values "1" & vbLf & "2" & vbLf
                ' split into three elements, UBound is 2, and k runs from 0 to 1.
                For k = 0 To UBound(aryDisplayText) - 1
                    'Add the value to the dropdown control. Make sure to use the attribute class so that
                    'the underlying value gets stored in returnvalue.
                    objComboBox.Items.Add(New DataValueType(aryDisplayText(k), aryDataText(k)))
                Next

                If bolReadOnly = True Then
                    objComboBox.Enabled = False
                End If
                ' Index 0 is the placeholder when there is one, otherwise the first query row;
                ' with no rows and no placeholder this assignment throws
                ' ArgumentOutOfRangeException.
                objComboBox.SelectedIndex = 0
                objControl = objComboBox
            Else
                'The element is not a list. 
                Select Case intDataType
                    Case 1
                        'data is a string. This is either a text box or a drop-down.

                        'If the split field value has more than 2 entries, a drop-down is displayed,
                        'otherwise a textbox is displayed.
                        If strFieldValue.Split(ControlChars.Lf).Length > 2 Then
                            ' More than two split parts means at least two line-terminated values:
                            ' "A" & vbLf & "B" & vbLf gives three parts and a list, while "A" &
                            ' vbLf gives two parts and a text box showing "A".
                            objComboBox = New System.Windows.Forms.ComboBox
                            objComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                            objComboBox.Name = "Combo_" & strFieldName
                            objComboBox.Dock = DockStyle.Top

                            Dim aryDisplayText() As String
                            Dim aryDataText() As String

                            aryDisplayText = strFieldValue.Split(ControlChars.Lf)
                            aryDataText = strFieldDisplay.Split(ControlChars.Lf)

                            Dim k As Integer
                            ' Stops before the last part, the empty one after the final line feed;
                            ' three parts give items 0 and 1.
                            For k = 0 To aryDisplayText.Length - 2
                                'Add the value to the dropdown control. Make sure to use the attribute class so that
                                'the underlying value gets stored in returnvalue.
                                objComboBox.Items.Add(New DataValueType(aryDisplayText(k), aryDataText(k)))
                            Next
                            If bolReadOnly = True Then
                                objComboBox.Enabled = False
                            End If
                            objComboBox.SelectedIndex = 0
                            objControl = objComboBox
                        Else
                            objTextBox = New System.Windows.Forms.TextBox
                            objTextBox.Dock = DockStyle.Top
                            ' Removing line feeds shows the single value without the terminator
                            ' ReadXML added.
                            objTextBox.Text = Replace(strFieldValue, vbLf, "")
                            objTextBox.Width = 100
                            If bolReadOnly = True Then
                                objTextBox.ReadOnly = True
                            End If
                            objControl = objTextBox
                        End If
                    ' Type 3 is always a list, even for a single value.
                    Case 3
                        objComboBox = New System.Windows.Forms.ComboBox
                        objComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                        objComboBox.Name = "Combo_" & strFieldName
                        objComboBox.Dock = DockStyle.Top
                        Dim aryDisplayText() As String
                        Dim aryDataText() As String

                        aryDisplayText = strFieldValue.Split(ControlChars.Lf)
                        aryDataText = strFieldDisplay.Split(ControlChars.Lf)

                        Dim k As Integer
                        'The loop stops at Length - 2 as there will be an extra row from the last line feed
                        'If the number of array is > 2, then it can be assumed as a dropdown list, otherwise
                        'the underlying value has to be located and shown as a label in ixvadorSMD.
                        'A line feed is always included in the datavalue and datadisplay, hence there is always 2 in the
                        'array .
                        If aryDisplayText.Length > 2 Then
                            For k = 0 To aryDisplayText.Length - 2
                                'Add the value to the dropdown control. Make sure to use the attribute class so that
                                'the underlying value gets stored in returnvalue.
                                objComboBox.Items.Add(New DataValueType(aryDisplayText(k), aryDataText(k)))
                            Next
                        Else
                            ' A single value has its terminators stripped and becomes the only
                            ' item, paired with its display text.
                            strFieldValue = Replace(strFieldValue, vbLf, "")
                            strFieldDisplay = Replace(strFieldDisplay, vbLf, "")
                            objComboBox.Items.Add(New DataValueType(strFieldValue, strFieldDisplay))
                        End If

                        If bolReadOnly = True Then
                            ' For this type read-only hides the list instead of disabling it; the
                            ' box still holds it, so ShowControl keeps reading its selection.
                            objComboBox.Visible = False
                        End If
                        objComboBox.SelectedIndex = 0
                        objControl = objComboBox

                    ' Multi-line text box; the line feeds ReadXML added are removed, so the values
                    ' of several value children would run together.
                    Case 2
                        objTextBox = New System.Windows.Forms.TextBox
                        objTextBox.Dock = DockStyle.Top
                        objTextBox.Multiline = True
                        objTextBox.Text = Replace(strFieldValue, vbLf, "")
                        objTextBox.Size = New Size(400, 100)
                        objTextBox.ScrollBars = ScrollBars.None
                        objTextBox.AutoSize = True
                        objTextBox.WordWrap = True
                        If bolReadOnly = True Then
                            objTextBox.ReadOnly = True
                        End If
                        objControl = objTextBox

                    Case 5, 6
                        'Datatype 5 and 6 are FCT and CRM connection strings. This is because they have a
                        'server name, database name, username and password which need to be defined.

                        Dim aryConnection() As String = _
                            Split(strFieldValue, ";")
                        ' Splitting ReadXML's "srv;db;u;p;" on ";" gives five parts with the last
                        ' one empty; a value with fewer than three semicolons leaves index 3 out
                        ' of range and throws.
                        Dim strServerName As String = aryConnection(0)
                        Dim strDatabase As String = aryConnection(1)
                        Dim strUsername As String = aryConnection(2)
                        Dim strPassword As String = aryConnection(3)

                        Dim objCRMConnection As New CustomConnection
                        objCRMConnection.Dock = DockStyle.Top
                        objCRMConnection.DockPadding.All = 3
                        objCRMConnection.ServerName = strServerName
                        objCRMConnection.Database = strDatabase
                        objCRMConnection.Username = strUsername
                        objCRMConnection.Password = strPassword
                        If bolReadOnly = True Then
                            objCRMConnection.Enabled = False
                        End If
                        objControl = objCRMConnection

                        'Provide code that allows for list populated from query.
                    Case 7
                        ' Builds its list the same way as the query branch above, passing
                        ' strxmlSqlQuery to GetListFromDB and putting the optional placeholder
                        ' first.
                        Dim aryDisplayText() As String
                        Dim aryDataText() As String
                        Dim strSelectTextList As String = ""
                        Dim strSelectValueList As String = ""
                        Dim k As Integer
                        objComboBox = New System.Windows.Forms.ComboBox
                        objComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                        objComboBox.Name = "Combo_" & strFieldName
                        objComboBox.Dock = DockStyle.Top

                        'Call the function that will read the drop-down list value from db.
                        Call GetListFromDB(strxmlSqlQuery, strSelectValueList, strSelectTextList)

                        'Fill them into the dropdown control.
                        aryDisplayText = strSelectValueList.Split(ControlChars.Lf)
                        aryDataText = strSelectTextList.Split(ControlChars.Lf)
                        'Add in 2.0.0.33052
                        'If SelectBelow is true, then insert the select below as the first option
                        If bolSelectBelow Then
                            objComboBox.Items.Insert(0, New DataValueType(strSelectBelow, strSelectBelowText))
                        End If
                        For k = 0 To UBound(aryDisplayText) - 1
                            'Add the value to the dropdown control. Make sure to use the attribute class so that
                            'the underlying value gets stored in returnvalue.
                            objComboBox.Items.Add(New DataValueType(aryDisplayText(k), aryDataText(k)))
                        Next

                        If bolReadOnly = True Then
                            objComboBox.Enabled = False
                        End If
                        objComboBox.SelectedIndex = 0
                        objControl = objComboBox
                End Select
            End If

            ' The notes label goes in row 0 and the editor in row 1; adding them in that order is
            ' what makes the editor Controls(1).
            Dim objGroupBoxTable As New TableLayoutPanel
            objGroupBoxTable.Name = "Table_" & strFieldName
            objGroupBoxTable.Dock = DockStyle.Fill
            objGroupBoxTable.Location = New Point(0, 0)
            objGroupBoxTable.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            objGroupBoxTable.AutoSize = True
            objGroupBoxTable.ColumnCount = 1
            objGroupBoxTable.RowCount = 2
            objGroupBoxTable.Padding = New Padding(10)
            objGroupBoxTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            objGroupBoxTable.Controls.Add(objLabel, 0, 0)

            objGroupBoxTable.Controls.Add(objControl, 0, 1)

            'Generate the group box and put all the individual controls into this groupbox.
            objGroupBox = New GroupBox
            objGroupBox.Name = "GroupBox_" & strFieldName
            objGroupBox.Dock = DockStyle.Fill
            objGroupBox.Text = strFieldLabel
            objGroupBox.Location = New Point(0, 0)
            objGroupBox.Controls.Add(objGroupBoxTable)
            ' All boxes start hidden; ShowControl makes one visible when its tree node is
            ' selected.
            objGroupBox.Visible = False
            ' Appended after whatever Panel9 already holds; ReloadSettings removes every control
            ' from index 1 onward and keeps the first.
            Panel9.Controls.Add(objGroupBox)
        Next
    End Sub

    ''' <summary>
    ''' Shows the box of the setting whose Name equals the node text exactly (case-sensitive), and
    ''' shows the "Application" box for the root node's text.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        'Show the relevant control according to which field is clicked.
        Dim i As Integer
        Dim strSelectedProperty As String
        strSelectedProperty = e.Node.Text
        For i = 0 To objDataTable.Rows.Count - 1
            If String.Compare(CType(objDataTable.Rows(i).Item(1), String), strSelectedProperty) = 0 Then
                Call Me.ShowControl(strSelectedProperty)
                Exit For
            End If
        Next
        'If it's the application settings node, show the application group box.
        If String.Compare(e.Node.Text, "Application Settings") = 0 Then
            Call Me.ShowControl("Application")
        End If
    End Sub

    ''' <summary>
    ''' Makes GroupBox_ plus ControlName the only visible box in Panel9. It first saves the value of
    ''' any visible box other than GroupBox_Application into objResultTable through UpdateDataTable
    ''' with blnFromDB False. Returns True only when the target was hidden before the call, and
    ''' False when it was already visible or not found.
    ''' </summary>
    Public Function ShowControl(ByVal ControlName As String) As Boolean
        Dim bolFound As Boolean = False
        Dim i As Integer
        For i = 0 To Panel9.Controls.Count - 1
            Dim controlReplaceName As String
            ' The setting name is the box name without its "GroupBox_" prefix, which is what
            ' UpdateDataTable matches against Name.
            controlReplaceName = Replace(Panel9.Controls(i).Name, "GroupBox_", "")
            'Update the datatable before the control is hidden.
            'Useful when user clicks on other groupbox after updating.
            If Panel9.Controls(i).Visible = True AndAlso _
                String.Compare(Panel9.Controls(i).Name, "GroupBox_Application") <> 0 Then
                Dim currTable As TableLayoutPanel
                currTable = CType(Panel9.Controls(i).Controls(0), TableLayoutPanel)
                ' The editor kind is identified by its full type name; a ComboBox gives the
                ' DataValue of its selected item, so every item must be a DataValueType.
                If String.Compare(currTable.Controls(1).GetType.ToString, "System.Windows.Forms.TextBox") = 0 Then
                    Dim curTextBox As System.Windows.Forms.TextBox
                    curTextBox = CType(currTable.Controls(1), TextBox)
                    Call Me.UpdateDataTable(controlReplaceName, curTextBox.Text, False)
                ElseIf String.Compare(currTable.Controls(1).GetType.ToString, "System.Windows.Forms.ComboBox") = 0 Then
                    Dim curComboBox As System.Windows.Forms.ComboBox
                    curComboBox = CType(currTable.Controls(1), ComboBox)
                    Dim curDataValue As DataValueType
                    curDataValue = CType(curComboBox.SelectedItem, DataValueType)
                    Call Me.UpdateDataTable(controlReplaceName, curDataValue.DataValue, False)
                ElseIf String.Compare(currTable.Controls(1).GetType.ToString, "belroLor_SMC.CustomConnection") = 0 Then
                    Dim curConnection As CustomConnection
                    Dim strConnection As String
                    curConnection = CType(currTable.Controls(1), CustomConnection)
                    ' Rebuilds the "server;database;username;password;" form that UpdateDataTable
                    ' splits; with chkWinNT checked, username and password become "SSPI", the same
                    ' marker ModifyApplicationSettings writes when both are empty.
                    strConnection = curConnection.txtServer.Text & ";" & curConnection.txtDatabase.Text & _
                            ";" & curConnection.txtUsername.Text & ";" & _
                            curConnection.txtPassword.Text & ";"

                    If curConnection.chkWinNT.Checked Then
                        strConnection = curConnection.txtServer.Text & ";" & curConnection.txtDatabase.Text & ";" & _
                                    "SSPI" & ";" & "SSPI" & ";"
                    End If

                    'Finally call the function to update the datatable.
                    Call Me.UpdateDataTable(controlReplaceName, strConnection, False)
                End If
            End If

            ' The save above runs before this test hides the box, so switching to another setting
            ' keeps the edits made in the one being left.
            If String.Compare(Panel9.Controls(i).Name, "GroupBox_" & ControlName) = 0 Then
                If Panel9.Controls(i).Visible = False Then
                    Panel9.Controls(i).Visible = True
                    bolFound = True
                End If
            Else
                Panel9.Controls(i).Visible = False
            End If
        Next

        Return bolFound
    End Function

#Region "Load tbl_ApplicationSettings"
    ''' <summary>
    ''' Rebuilds the whole editor from the XML and then overlays the active rows of
    ''' tbl_ApplicationSettings. InitialiseTreeNode first marks every node red, and each database
    ''' row found for a setting restores its node, so nodes still red after the load are settings
    ''' with no active row.
    ''' </summary>
    Public Sub ReloadSettings()
        Dim i As Integer

        TreeView1.Nodes(0).Nodes.Clear()
        ' RemoveAt(1) repeated Count - 1 times removes every control after the first; VB evaluates
        ' the loop bound once, so always removing at index 1 skips none.
        For i = 1 To Panel9.Controls.Count - 1
            Panel9.Controls.RemoveAt(1)
        Next

        'Reset the results datatable.
        Call Me.SetupResultTable()
        'Rebuilds the data table, reads the XML file
        Call Me.ReadXML()

        Try

            'Initialise the treeview
            Call InitialiseTreeNode()
            ' Rebuilt below from the database rows, then adjusted by SetConnectionValue through
            ' UpdateDataTable.
            strDSNList = ""

            Dim dsApp As DataSet = New DataSet
            Dim strCurrentName As String
            Dim intCurrentType As Integer

            Dim strSQLQuery As String
            strSQLQuery = "Select * From tbl_ApplicationSettings Where Status = 1"

            Dim sqlDB As SqlDatabase = New SqlDatabase(Console.strConnectionString)
            dsApp = sqlDB.ExecuteDataSet(CommandType.Text, strSQLQuery)

            Dim currentSettingValue As String
            Dim bolDSNMatch As Boolean = False
            For i = 0 To dsApp.Tables(0).Rows.Count - 1
                ' Reset for each row so a row adds its name to strDSNList at most once.
                bolDSNMatch = False
                currentSettingValue = ""
                strCurrentName = CType(dsApp.Tables(0).Rows(i).Item("Name"), String)
                intCurrentType = CType(dsApp.Tables(0).Rows(i).Item("TypeID"), Integer)

                ' Connection rows are packed as "Value1;Value2;Value3;Value4;": a NULL Value1 or
                ' Value2 leaves that part empty, and a NULL Value3 or Value4 becomes "SSPI". E.g.
                ' "srv", "db", NULL, NULL gives "srv;db;SSPI;SSPI;".
                If intCurrentType = 5 Or intCurrentType = 6 Then
                    If Not IsDBNull(dsApp.Tables(0).Rows(i).Item("Value1")) Then
                        currentSettingValue = CType(dsApp.Tables(0).Rows(i).Item("Value1"), String) & ";"
                        ' A name that occurs in the fixed DSN list is added to strDSNList as soon
                        ' as one non-NULL part differs, case-sensitively, from the matching
                        ' Console server, database, username or password.
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN", UCase(strCurrentName)) > 0 Then
                            'Only run for the first matching DSN. No need to set it for subsequent
                            'values because its the same DSN connection string. Also, only run when
                            'the value (server name) is different to the app value
                            If bolDSNMatch = False AndAlso _
                                String.Compare(CType(dsApp.Tables(0).Rows(i).Item("Value1"), String), _
                                                Console.strServerName) <> 0 _
                                Then
                                bolDSNMatch = True
                                'Append a comma in the end as there could be more than another
                                'DSN to be added to the list.
                                strDSNList = strDSNList & strCurrentName & ","
                            End If
                        End If
                    Else
                        currentSettingValue = ";"
                    End If
                    If Not IsDBNull(dsApp.Tables(0).Rows(i).Item("Value2")) Then
                        currentSettingValue = currentSettingValue & CType(dsApp.Tables(0).Rows(i).Item("Value2"), String) & ";"
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN", UCase(strCurrentName)) > 0 Then
                            If bolDSNMatch = False AndAlso _
                                String.Compare(CType(dsApp.Tables(0).Rows(i).Item("Value2"), String), _
                                            Console.strDatabase) <> 0 Then
                                bolDSNMatch = True
                                strDSNList = strDSNList & strCurrentName & ","
                            End If
                        End If
                    Else
                        currentSettingValue = currentSettingValue & ";"
                    End If
                    If Not IsDBNull(dsApp.Tables(0).Rows(i).Item("Value3")) Then
                        currentSettingValue = currentSettingValue & CType(dsApp.Tables(0).Rows(i).Item("Value3"), String) & ";"
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN", UCase(strCurrentName)) > 0 Then
                            If bolDSNMatch = False AndAlso _
                                String.Compare(CType(dsApp.Tables(0).Rows(i).Item("Value3"), String), _
                                            Console.strUsername) <> 0 Then
                                bolDSNMatch = True
                                strDSNList = strDSNList & strCurrentName & ","
                            End If
                        End If
                    Else
                        currentSettingValue = currentSettingValue & "SSPI" & ";"
                    End If
                    If Not IsDBNull(dsApp.Tables(0).Rows(i).Item("Value4")) Then
                        currentSettingValue = currentSettingValue & CType(dsApp.Tables(0).Rows(i).Item("Value4"), String) & ";"
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN", UCase(strCurrentName)) > 0 Then
                            If bolDSNMatch = False AndAlso _
                                String.Compare(CType(dsApp.Tables(0).Rows(i).Item("Value4"), String), _
                                            Console.strPassword) <> 0 Then
                                bolDSNMatch = True
                                strDSNList = strDSNList & strCurrentName & ","
                            End If
                        End If
                    Else
                        currentSettingValue = currentSettingValue & "SSPI" & ";"
                    End If
                Else
                    ' Other types keep Value1 alone, or an empty string when it is NULL.
                    If Not IsDBNull(dsApp.Tables(0).Rows(i).Item("Value1")) Then
                        currentSettingValue = CType(dsApp.Tables(0).Rows(i).Item("Value1"), String)
                    End If
                End If
                ' With blnFromDB True, the value also goes into the editor and the tree node is
                ' restored; for connection rows, SetConnectionValue may then remove the name from
                ' strDSNList or add it.
                Me.UpdateDataTable(strCurrentName, currentSettingValue, True)
            Next

            dsApp.Dispose()
            dsApp = Nothing
            sqlDB = Nothing

            ' Enabled only once the database rows have been applied; an exception above skips
            ' this.
            btnApply.Enabled = True

            TreeView1.Nodes(0).Expand()

        Catch ex As Exception
            ' Database errors are reported here and the method carries on; errors from the XML
            ' steps before the Try reach the caller.
            MsgBox("Source: " & ex.StackTrace & vbNewLine & _
                    "Message: " & ex.Message)
        End Try

        TreeView1.Nodes(0).Expand()
        TreeView1.Nodes(0).Checked = True
    End Sub

#Region "UpdateControlData"
    ''' <summary>
    ''' Errors that escape ReloadSettings, which come from rebuilding the tables and controls, are
    ''' reported as a lost connection; the tree is enabled only when the reload returns normally.
    ''' </summary>
    Private Sub btnLoadSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadSettings.Click
        Try
            Call ReloadSettings()
            TreeView1.Enabled = True
        Catch ex As Exception
            MsgBox("Settings cannot be retrieved! You are currently not connected to the belroLor database.")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Stores a setting's value in objResultTable, the row whose name matches in any case. Types 5
    ''' and 6 take "server;database;username;password". A value from the database (blnFromDB) is
    ''' also shown in the setting's editor and takes the red mark off its tree node.
    ''' </summary>
    Public Sub UpdateDataTable(ByVal strName As String, ByVal strValue As String, ByVal blnFromDB As Boolean)
        Dim i, j As Integer
        For i = 0 To objResultTable.Rows.Count - 1
            Dim strProperty As String = CType(objResultTable.Rows(i).Item(1), String)
            ' Only the first row with a matching name is updated (Exit For below).
            If UCase(strProperty) = UCase(strName) Then
                Dim intDataType As Integer = CType(objResultTable.Rows(i).Item(6), Integer)
                If intDataType = 5 Or intDataType = 6 Then
                    ' The appended ";;;" guarantees at least four parts: "srv" becomes "srv;;;"
                    ' and splits into "srv", "", "", "", while the full form "srv;db;u;p;" leaves
                    ' the extra empty parts unused.
                    Dim aryConnection() As String = Split(strValue & ";;;", ";")
                    For j = 0 To 3
                        objResultTable.Rows(i).Item(2 + j) = aryConnection(j)
                    Next
                    If blnFromDB Then
                        Call SetConnectionValue(strProperty, aryConnection(0), aryConnection(1), aryConnection(2), aryConnection(3))
                    End If
                Else
                    objResultTable.Rows(i).Item(2) = strValue
                    If blnFromDB Then
                        For j = 0 To Panel9.Controls.Count - 1
                            If String.Compare(Panel9.Controls(j).Name, "GroupBox_" & strProperty) = 0 Then
                                ' The editor is the second control of the box's TableLayoutPanel,
                                ' as GenerateCustomControls lays it out.
                                Dim objEditor As Control = Panel9.Controls(j).Controls(0).Controls(1)
                                If TypeOf objEditor Is TextBox Then
                                    Call SetTextBoxValue(strProperty, strValue)
                                ElseIf TypeOf objEditor Is ComboBox Then
                                    Dim k As Integer
                                    ' Selects the item whose DataValue equals the stored value
                                    ' exactly; if several match, the last one wins, and if none
                                    ' matches, the list keeps its current selection.
                                    For k = 0 To CType(objEditor, ComboBox).Items.Count - 1
                                        If CType(CType(objEditor, ComboBox).Items(k), DataValueType).DataValue = strValue Then
                                            Call SetComboValue(strProperty, CStr(k))
                                        End If
                                    Next
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Undoes InitialiseTreeNode's red marking on the node whose text matches the row's
                ' Name.
                If blnFromDB Then
                    For j = 0 To TreeView1.Nodes(0).Nodes.Count - 1
                        If String.Compare(TreeView1.Nodes(0).Nodes(j).Text, strProperty) = 0 Then
                            TreeView1.Nodes(0).Nodes(j).ForeColor = TreeView1.ForeColor
                            TreeView1.Nodes(0).Nodes(j).ImageIndex = 1
                            TreeView1.Nodes(0).Nodes(j).SelectedImageIndex = 1
                        End If
                    Next
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks every setting node red with image 0; ReloadSettings calls it after ReadXML has added
    ''' the nodes and before UpdateDataTable restores the ones found in the database.
    ''' </summary>
    Public Sub InitialiseTreeNode()
        Dim i As Integer
        For i = 0 To TreeView1.Nodes(0).Nodes.Count - 1
            TreeView1.Nodes(0).Nodes(i).ForeColor = Color.Red
            TreeView1.Nodes(0).Nodes(i).ImageIndex = 0
            TreeView1.Nodes(0).Nodes(i).SelectedImageIndex = 0
        Next
    End Sub

    ''' <summary>
    ''' Selects by index in the named setting's list; the index arrives as text and is converted
    ''' with CInt, and nothing happens when no box has that name.
    ''' </summary>
    Public Sub SetComboValue(ByVal strProperty As String, ByVal selIndex As String)
        Dim i As Integer
        For i = 0 To Panel9.Controls.Count - 1
            If String.Compare(Panel9.Controls(i).Name, "GroupBox_" & strProperty) = 0 Then
                Dim currCombo As Combobox
                currCombo = CType(Panel9.Controls(i).Controls(0).Controls(1), ComboBox)
                currCombo.SelectedIndex = CInt(selIndex)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes strValue into the named setting's editor; the cast throws if that editor is not a
    ''' TextBox.
    ''' </summary>
    Public Sub SetTextBoxValue(ByVal strProperty As String, ByVal strValue As String)
        Dim i As Integer
        For i = 0 To Panel9.Controls.Count - 1
            If String.Compare(Panel9.Controls(i).Name, "GroupBox_" & strProperty) = 0 Then
                Dim currText As System.Windows.Forms.TextBox
                currText = CType(Panel9.Controls(i).Controls(0).Controls(1), TextBox)
                currText.Text = strValue
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the CustomConnection editor for strProperty and, for names in the fixed DSN list,
    ''' keeps strDSNList in step by comparing the setting with the Console connection, both written
    ''' as "server;database;username;password" without a trailing semicolon.
    ''' </summary>
    Public Sub SetConnectionValue(ByVal strProperty As String, ByVal strServer As String, _
                        ByVal strDatabase As String, ByVal strUsername As String, _
                        ByVal strPassword As String)

        Dim i As Integer
        Dim strConnection As String = ""
        Dim strConsoleConnection As String = ""
        ' Windows authentication on the Console side is written with "SSPI" as username and
        ' password, the same marker used in stored values.
        If My.Forms.Console.radWinNT.Checked Then
            strConsoleConnection = Console.strServerName & ";" & Console.strDatabase & ";" & _
                                                "SSPI" & ";" & "SSPI"
        Else
            strConsoleConnection = Console.strServerName & ";" & Console.strDatabase & ";" & _
                                Console.strUsername & ";" & Console.strPassword
        End If
        For i = 0 To Panel9.Controls.Count - 1
            If String.Compare(Panel9.Controls(i).Name, "GroupBox_" & strProperty) = 0 Then
                Dim currCombo As CustomConnection
                currCombo = CType(Panel9.Controls(i).Controls(0).Controls(1), CustomConnection)
                currCombo.ServerName = strServer
                currCombo.Database = strDatabase
                currCombo.Username = strUsername
                currCombo.Password = strPassword
                If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN", UCase(strProperty)) > 0 Then
                    ' Both credentials must be non-empty to count as a SQL login; otherwise the
                    ' setting compares as SSPI. E.g. server "srv", database "db", username "",
                    ' password "x" gives "srv;db;SSPI;SSPI".
                    If strUsername <> "" And strPassword <> "" Then
                        strConnection = strServer & ";" & strDatabase & ";" & _
                                        strUsername & ";" & strPassword
                    Else
                        strConnection = strServer & ";" & strDatabase & ";" & _
                                        "SSPI" & ";" & "SSPI"
                    End If
                    ' Equal strings remove "name," from the list; different strings add it unless
                    ' the name already occurs anywhere in the list text.
                    If (String.Compare(strConsoleConnection, strConnection) = 0) Then
                        'Remove strProperty from strDSNList if they are now the same as the belroLor global
                        strDSNList = Replace(strDSNList, strProperty & ",", "")
                    Else
                        'Append it if it's not there.
                        If InStr(strDSNList, strProperty) = 0 Then
                            strDSNList = strDSNList & strProperty & ","
                        End If
                    End If
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes each objResultTable row to tbl_ApplicationSettings. Every active row with the same
    ''' name (case-insensitive) is updated by its database ID; when none exists, a row is inserted
    ''' with the XML id, name and type and Status 1. The active rows are queried again for each
    ''' result row. Returns True whenever it finishes, and database errors reach the caller as
    ''' exceptions.
    ''' </summary>
    Public Function ModifyApplicationSettings() As Boolean
        Dim bolFound As Boolean = False
        Dim i, j, intRowsAffected, intFieldType As Integer
        Dim objSQLDB As SqlDatabase = New SqlDatabase(Console.strConnectionString)
        For i = 0 To Me.objResultTable.Rows.Count - 1
            bolFound = False
            Dim intFieldID As Integer
            Dim strFieldName As String, strData1 As String, strData2 As String
            Dim strData3 As String, strData4 As String
            Dim objCommand As DbCommand
            intFieldID = CType(objResultTable.Rows(i).Item(0), Integer)
            strFieldName = CType(objResultTable.Rows(i).Item(1), String)
            ' DBNull data columns, e.g. from a setting with no value child, are written as empty
            ' strings.
            If Not IsDBNull(objResultTable.Rows(i).Item(2)) Then
                strData1 = CType(objResultTable.Rows(i).Item(2), String)
            Else
                strData1 = ""
            End If
            If Not IsDBNull(objResultTable.Rows(i).Item(3)) Then
                strData2 = CType(objResultTable.Rows(i).Item(3), String)
            Else
                strData2 = ""
            End If
            If Not IsDBNull(objResultTable.Rows(i).Item(4)) Then
                strData3 = CType(objResultTable.Rows(i).Item(4), String)
            Else
                strData3 = ""
            End If
            If Not IsDBNull(objResultTable.Rows(i).Item(5)) Then
                strData4 = CType(objResultTable.Rows(i).Item(5), String)
            Else
                strData4 = ""
            End If
            intFieldType = CType(objResultTable.Rows(i).Item(6), Integer)

            Dim dsSettings As DataSet = New DataSet
            Dim strCurrentName As String
            Dim strSQLQuery As String
            strSQLQuery = "Select * From tbl_ApplicationSettings Where Status = 1"
            dsSettings = objSQLDB.ExecuteDataSet(CommandType.Text, strSQLQuery)
            For j = 0 To dsSettings.Tables(0).Rows.Count - 1
                Dim intCurrentID As Integer

                intCurrentID = CType(dsSettings.Tables(0).Rows(j).Item("ID"), Integer)
                strCurrentName = CType(dsSettings.Tables(0).Rows(j).Item("Name"), String)
                If UCase(strFieldName) = UCase(strCurrentName) Then
                    bolFound = True
                    If intFieldType = 5 Or intFieldType = 6 Then
                        'Swing a database update here and update everything into the table.
                        If strData3 = "" And strData4 = "" Then
                            strData3 = "SSPI"
                            strData4 = "SSPI"
                        End If
                        strSQLQuery = "Update tbl_ApplicationSettings SET Value1 = @Value1, " & _
                                        "Value2 = @Value2, Value3 = @Value3, Value4 = @Value4 Where ID = @ID"
                        objCommand = objSQLDB.GetSqlStringCommand(strSQLQuery)
                        objSQLDB.AddInParameter(objCommand, "@Value1", DbType.String, strData1)
                        objSQLDB.AddInParameter(objCommand, "@Value2", DbType.String, strData2)
                        objSQLDB.AddInParameter(objCommand, "@Value3", DbType.String, strData3)
                        objSQLDB.AddInParameter(objCommand, "@Value4", DbType.String, strData4)
                    Else
                        ' Line feeds are removed so a value still carrying ReadXML's terminator is
                        ' stored plain; the branches below leave strData1 as it is.
                        strData1 = Replace(strData1, vbLf, "")
                        If Not IsNumeric(strData1) Then
                            If (strData1 <> "") Then
                                strData1 = strData1
                            Else
                                strData1 = ""
                            End If
                        Else
                            strData1 = strData1
                        End If
                        strSQLQuery = "Update tbl_ApplicationSettings SET Value1 = @Value1 Where ID = @ID"
                        objCommand = objSQLDB.GetSqlStringCommand(strSQLQuery)
                        objSQLDB.AddInParameter(objCommand, "@Value1", DbType.String, strData1)
                    End If
                    ' This is the existing database row's ID, not the id from the XML.
                    objSQLDB.AddInParameter(objCommand, "@ID", DbType.Int32, intCurrentID)

                    intRowsAffected = objSQLDB.ExecuteNonQuery(objCommand)
                End If
            Next
            'If a new setting is being added, then insert the new data.
            If bolFound = False Then
                Dim strColumns As String = "", strValues As String = ""
                Dim arrData() As String
                If intFieldType = 5 Or intFieldType = 6 Then
                    'Swing a database insert here and insert everything into the table.
                    strColumns = "(ID, Name, TypeID, Value1, Value2, Value3, Value4, Status)"
                    strValues = "(@ID, @Name, @TypeID, @Value1, @Value2, @Value3, @Value4, 1)"
                    strSQLQuery = "Insert INTO tbl_ApplicationSettings " & strColumns & " Values " & strValues
                    objCommand = objSQLDB.GetSqlStringCommand(strSQLQuery)
                    objSQLDB.AddInParameter(objCommand, "@Value1", DbType.String, strData1)
                    objSQLDB.AddInParameter(objCommand, "@Value2", DbType.String, strData2)
                    objSQLDB.AddInParameter(objCommand, "@Value3", DbType.String, strData3)
                    objSQLDB.AddInParameter(objCommand, "@Value4", DbType.String, strData4)
                Else
                    ' Only the first line of DataValue1 is inserted; e.g. "A" & vbLf & "B" inserts
                    ' "A".
                    arrData = strData1.Split(ControlChars.Lf)
                    strColumns = "(ID, Name, TypeID, Value1, Status)"
                    strValues = "(@ID, @Name, @TypeID, @Value1, 1)"
                    strSQLQuery = "Insert INTO tbl_ApplicationSettings " & strColumns & " Values " & strValues
                    objCommand = objSQLDB.GetSqlStringCommand(strSQLQuery)
                    objSQLDB.AddInParameter(objCommand, "@Value1", DbType.String, arrData(0))
                End If
                ' New rows take their id from the XML, so it must not clash with an existing ID,
                ' including rows whose Status is not 1, which the query above does not return.
                objSQLDB.AddInParameter(objCommand, "@ID", DbType.Int32, intFieldID)
                objSQLDB.AddInParameter(objCommand, "@Name", DbType.String, strFieldName)
                objSQLDB.AddInParameter(objCommand, "@TypeID", DbType.Int32, intFieldType)
                intRowsAffected = objSQLDB.ExecuteNonQuery(objCommand)
            End If
        Next

        objSQLDB = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Returns MAX(ID) + 1 from tbl_ApplicationSettings, e.g. 41 when the highest ID is 40. On an
    ''' empty table MAX is NULL and the Integer cast throws; if no row were read, the function would
    ''' return 0.
    ''' </summary>
    Public Function GetNextApplicationID() As Integer
        Dim objSQLDB As SqlDatabase = New SqlDatabase(Console.strConnectionString)
        Dim dayLog As SqlClient.SqlDataReader
        Dim strSQLQuery As String
        strSQLQuery = "Select MAX(ID) As MaxID From tbl_ApplicationSettings"
        dayLog = CType(objSQLDB.ExecuteReader(CommandType.Text, strSQLQuery), SqlClient.SqlDataReader)
        If dayLog.Read Then
            GetNextApplicationID = CType(dayLog.Item("MaxID"), Integer) + 1
        End If
        dayLog.Close()
        dayLog = Nothing
        objSQLDB = Nothing
    End Function

#End Region

    Private Sub SetDSNToCurrent()
        'If DSN is changed, find out what application properties matches prev DSN and
        'prompt for question to set the same.
        Dim strDSN() As String = Split(strDSNList, ",")
        Dim msgResult As MsgBoxResult
        If strDSNList <> "" Then
            ' The trailing comma is dropped for the message text and put back at the end, so
            ' SetConnectionValue's "name," removal still matches afterwards.
            strDSNList = Mid(strDSNList, 1, strDSNList.Length - 1)
        End If
        ' The prompt appears only when the list contains one of these names, matched
        ' case-sensitively; otherwise msgResult keeps its default value, which is not Yes, and
        ' nothing is changed.
        If InStr(1, strDSNList, "CRMDSN") > 0 Or _
            InStr(1, strDSNList, "FCTDSN") > 0 Or _
            InStr(1, strDSNList, "BelroLorDSN") > 0 Or _
            InStr(1, strDSNList, "IxvadorAssetsDSN") > 0 Then
            ' UBound above 1 means at least two names, counting the empty last element: "A,B,"
            ' gives UBound 2 and the plural wording, while "A," gives 1 and the singular.
            If UBound(strDSN) > 1 Then
                msgResult = MsgBox("The following connection strings; " & _
                                Replace(strDSNList, ",", ", ") & " are different to the belroLor " & _
                                "connection string. Do you want to set them to be the same as the " & _
                                    "belroLor connection string?", _
                                MsgBoxStyle.YesNo, "Connection String Confirmation")
            Else
                msgResult = MsgBox("The connection string; " & _
                                Replace(strDSNList, ",", ", ") & " is different to the belroLor " & _
                                "connection string. Do you want to set it to be the same as the " & _
                                    "belroLor connection string?", _
                                MsgBoxStyle.YesNo, "Connection String Confirmation")
            End If
        End If
        If msgResult = MsgBoxResult.Yes Then
            Dim i As Integer
            Dim strServer As String = ""
            ' The Console connection in the four-part form UpdateDataTable splits, with "SSPI"
            ' credentials when Windows authentication is chosen.
            If My.Forms.Console.radWinNT.Checked Then
                strServer = Console.strServerName & ";" & Console.strDatabase & ";" & _
                                    "SSPI" & ";" & "SSPI"
            Else
                strServer = Console.strServerName & ";" & Console.strDatabase & ";" & _
                            Console.strUsername & ";" & Console.strPassword
            End If
            i = 0
            For i = 0 To strDSN.Length - 1
                If strDSN(i) <> "" Then
                    ' blnFromDB False changes objResultTable only; the editors and strDSNList stay
                    ' as they are until ReloadSettings rebuilds them after a successful save.
                    Call UpdateDataTable(Trim(strDSN(i)), strServer, False)
                End If
            Next
        End If
        If strDSNList <> "" Then
            strDSNList = strDSNList & ","
        End If
    End Sub

    ''' <summary>
    ''' The order of steps matters: ShowControl("Application") first copies the visible editor into
    ''' objResultTable, SetDSNToCurrent may then overwrite connection rows, and only after that does
    ''' ModifyApplicationSettings write the table. ReloadSettings then shows what the database now
    ''' holds.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim msgResult As MsgBoxResult
        msgResult = MsgBox("Are you sure you want to apply changes to the 'tbl_ApplicationSettings' table?", _
                    MsgBoxStyle.YesNo, "Application Settings")
        If msgResult = MsgBoxResult.Yes Then

            'Run this again to get the latest value in the active control.
            Call Me.ShowControl("Application")
            'If belroLor Global DSN is changed, find out if any property contains the same
            'value and if so, prompt to set them to be the same.
            'if they choose to change, update the data table too.
            Call SetDSNtoCurrent()

            If Me.ModifyApplicationSettings Then
                MsgBox("Application settings updated successfully .")
                ReloadSettings()
            End If
        End If
    End Sub

    'Get all the values that goes into the name list into an array .
    Public Sub GetListFromDB(ByVal strSQLQuery As String, ByRef strSelectValue As String, _
                    ByRef strSelectText As String)
        ' The query must return KeyValue and KeyText columns. Each row appends its value and text,
        ' each followed by a line feed, to the ByRef strings, so they grow onto whatever the
        ' caller passes; rows (1, "One") and (2, "Two") give "1" & vbLf & "2" & vbLf and "One" &
        ' vbLf & "Two" & vbLf. A NULL in either column throws on the String cast.
        Dim sqlDB As SqlDatabase = New SqlDatabase(Console.strConnectionString)
        Dim tblData As SqlClient.SqlDataReader
        tblData = CType(sqlDB.ExecuteReader(CommandType.Text, strSQLQuery), SqlClient.SqlDataReader)
        Dim strName As String
        Dim strValue As String
        Try
            While tblData.Read
                strValue = CType(tblData.Item("KeyValue"), String)
                strName = CType(tblData.Item("KeyText"), String)
                strSelectValue = strSelectValue & strValue & vbLf
                strSelectText = strSelectText & strName & vbLf
            End While
        Finally
            ' Closing in Finally releases the reader even when a cast inside the loop throws.
            tblData.Close()
        End Try
        tblData = Nothing
        sqlDB = Nothing
    End Sub
End Class
