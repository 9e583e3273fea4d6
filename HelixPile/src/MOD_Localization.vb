' Localizes forms and Elegant.Ui controls from an XML language file, and can export a form's
' controls to XML so that their texts can be translated. SetCurrentLanguage loads the language
' file into the module-level dictionary keyed by form name. InitFormLocale,
' RecursiveInitFormLocale and the smaller Init helpers then walk a form's controls, tree nodes,
' tool strip buttons, grid columns and menu items. Each one is looked up by its Name, and its
' text, tips and tag are overwritten, so SetCurrentLanguage must run before any Init call or
' nothing changes. The export path runs the other way: RecurseControlXml and its item helpers
' append form and control elements with the same element names the loader reads back. The nested
' Lang class separately reads the catalogue of available languages and indexes it both by id and
' by index.
Imports System.Xml

''' <summary>
''' Module members are shared by the whole application, so the dictionary declared below is the
''' single store that every Init method reads and that SetCurrentLanguage replaces.
''' </summary>
Module MOD_Localization
    'LANGUAGE

    ''' <summary>
    ''' The localized labels of all forms, indexed by form name
    ''' </summary>
    ''' <remarks></remarks>
    Dim formLabelsLocalizationList As New Dictionary(Of String, FormLabelsLocalizationSet)


    ''' <summary>
    ''' Every lookup uses the form's Name as the dictionary key, so a form whose name has no form
    ''' element in the language file keeps all its designer texts, including its caption.
    ''' </summary>
    Public Sub InitFormLocale(ByRef form As Form)
        Dim formName As String = form.Name

        'Iterate through form
        If formLabelsLocalizationList.ContainsKey(formName) Then
            ' The caption comes from the title attribute of the matching form element, which the
            ' export writes from the form's Text.
            form.Text = formLabelsLocalizationList.Item(formName).FormTitle

            ' Only top-level TreeView and ToolStrip controls are special-cased here: they get
            ' their nodes or items localized, but not their own Text or child controls. Every
            ' other top-level control goes through RecursiveInitFormLocale, which handles nesting
            ' at any depth.
            For Each childControl As Control In form.Controls
                'Treeview?
                If TypeOf childControl Is TreeView Then

                    Dim treeView As TreeView = CType(childControl, TreeView)

                    'Loop child node
                    For Each item As TreeNode In treeView.Nodes
                        ' Each root node recurses into its own children, so nodes at any depth of
                        ' the tree are reached.
                        RecursiveInitTreeFormLocale(item, formName)
                    Next item

                ElseIf TypeOf childControl Is ToolStrip Then
                    Dim tsp As ToolStrip = CType(childControl, ToolStrip)

                    'Loop child node
                    For Each item As ToolStripItem In tsp.Items
                        ' Every item is passed in, but only ToolStripButton items are changed by
                        ' the helper.
                        InnerToolstripInitFormLocale(item, formName)
                    Next item


                Else
                    'Place the init inside this function for a control
                    RecursiveInitFormLocale(childControl, formName)

                End If

            Next childControl

        End If

    End Sub

    ''' <summary>
    ''' Only ToolStripButton items are localized, and the text goes to ToolTipText rather than Text.
    ''' This mirrors RecurseToolstripItemXml, which exports a button's ToolTipText as its text
    ''' element, so the two stay symmetric.
    ''' </summary>
    Public Sub InnerToolstripInitFormLocale(ByRef toolstripItem As ToolStripItem, formName As String)
        If formLabelsLocalizationList.ContainsKey(formName) AndAlso TypeOf toolstripItem Is ToolStripButton Then

            Dim labelName As String = toolstripItem.Name

            ' The key is the item's Name, the same value the export writes into the control's name
            ' element.
            Dim formlang As FormLabelsLocalization = formLabelsLocalizationList.Item(formName).GetFormLabelsLocalizationByName(labelName)

            If Not formlang Is Nothing Then
                'Init toolstrip button name
                toolstripItem.ToolTipText = formlang.ControlText
                ' An empty tag means the item keeps its current Tag. The loader defaults a missing
                ' tag element to an empty string, so leaving tag out of the file never clears a
                ' Tag set in the designer.
                If formlang.ControlTag <> "" Then
                    toolstripItem.Tag = formlang.ControlTag
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets a grid column's HeaderText from the entry named after the column's Name.
    ''' RecursiveInitFormLocale calls it for each column of every DataGridView it reaches, matching
    ''' AddGridColumnNodeXml, which exports HeaderText as text.
    ''' </summary>
    Public Sub InnerDataGridColumnInitFormLocale(ByRef dg As DataGridViewColumn, formName As String)
        If formLabelsLocalizationList.ContainsKey(formName) Then

            Dim labelName As String = dg.Name

            ' Columns are looked up in the same per-form set as ordinary controls, so a column and
            ' a control on one form must not share a name or they receive the same entry.
            Dim formlang As FormLabelsLocalization = formLabelsLocalizationList.Item(formName).GetFormLabelsLocalizationByName(labelName)

            If Not formlang Is Nothing Then
                'Init column header
                dg.HeaderText = formlang.ControlText
                If formlang.ControlTag <> "" Then
                    dg.Tag = formlang.ControlTag
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Localizes one tree node and then its children. A node without an entry keeps its text, but
    ''' its children are still visited, so a translated child under an untranslated parent still
    ''' changes.
    ''' </summary>
    Private Sub RecursiveInitTreeFormLocale(ByRef currentNode As TreeNode, formName As String)
        If formLabelsLocalizationList.ContainsKey(formName) Then

            Dim labelName As String = currentNode.Name

            Dim formlang As FormLabelsLocalization = formLabelsLocalizationList.Item(formName).GetFormLabelsLocalizationByName(labelName)

            If Not formlang Is Nothing Then
                'Init node text
                currentNode.Text = formlang.ControlText
                If formlang.ControlTag <> "" Then
                    currentNode.Tag = formlang.ControlTag
                End If

            End If

            ' Recursion follows TreeNode.Nodes, so depth is limited only by the tree itself.
            For Each node As TreeNode In currentNode.Nodes
                RecursiveInitTreeFormLocale(node, formName)
            Next node


        End If

    End Sub


    ''' <summary>
    ''' Init a control with localized string
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="formName"></param>
    ''' <remarks></remarks>
    Public Sub RecursiveInitFormLocale(ByRef currentControl As Control, formName As String)

        ' Dispatches by control type. A Ribbon only recurses into its TabPages, and a TreeView
        ' only localizes its nodes. Any other control gets its tool strip items and grid columns
        ' first, then its own entry, then every child control. Unlike the other Init methods, the
        ' walk continues even when the form has no entry; only the lookups are skipped.
        Dim controlName As String = currentControl.Name

        'Exceptions!

        If TypeOf currentControl Is Elegant.Ui.Ribbon Then
            ' Ribbon tab pages are reached through TabPages, and the Ribbon itself receives no
            ' text. Each page goes through the Else branch below, so it gets its own entry and its
            ' children are walked.
            Dim ribbon As Elegant.Ui.Ribbon = CType(currentControl, Elegant.Ui.Ribbon)

            For Each tp As Control In ribbon.TabPages

                RecursiveInitFormLocale(tp, formName)

                Dim rPage As Elegant.Ui.RibbonTabPage = CType(tp, Elegant.Ui.RibbonTabPage)

            Next tp

        ElseIf TypeOf currentControl Is TreeView Then
            ' The TreeView's own Text and child controls are left untouched here; only its node
            ' hierarchy is localized.
            Dim treeView As TreeView = CType(currentControl, TreeView)

            'Loop child node
            For Each item As TreeNode In treeView.Nodes
                RecursiveInitTreeFormLocale(item, formName)
            Next item

        Else
            'Inner toolstrip items
            If TypeOf currentControl Is ToolStrip Then
                ' A ToolStrip reached at nested depth also falls through to its own lookup and
                ' child walk below, unlike a top-level one in InitFormLocale.
                Dim tsp As ToolStrip = CType(currentControl, ToolStrip)
                For Each item As ToolStripItem In tsp.Items
                    InnerToolstripInitFormLocale(item, formName)
                Next item
            End If
            'Datagridview controls?
            If TypeOf currentControl Is DataGridView Then
                ' Each column is matched by its Name and gets its HeaderText. The grid control
                ' itself is still looked up by its own name further down.
                Dim tsp As DataGridView = CType(currentControl, DataGridView)
                For Each item As DataGridViewColumn In tsp.Columns
                    InnerDataGridColumnInitFormLocale(item, formName)
                Next item
            End If


            'Normal labels and stuffs
            If formLabelsLocalizationList.ContainsKey(formName) Then

                ' The lookup key is the control's designer Name, written by RecurseControlXml into
                ' the name element.
                Dim formlang As FormLabelsLocalization = formLabelsLocalizationList.Item(formName).GetFormLabelsLocalizationByName(controlName)

                'To avoid mistake like missing label in language file
                If Not formlang Is Nothing Then
                    ' Elegant.Ui.TextBox is handled apart from other controls. Its Text is
                    ' overwritten only when ReadOnly, so a box the user can edit keeps the value
                    ' it holds. The description goes to LabelText, and its Tag is never set from
                    ' the file.
                    Dim deepExulator As Elegant.Ui.TextBox = TryCast(currentControl, Elegant.Ui.TextBox)
                    If deepExulator IsNot Nothing Then

                        If deepExulator.ReadOnly Then deepExulator.Text = formlang.ControlText

                        If formlang.ControlTipDescription IsNot Nothing Then deepExulator.ScreenTip.Text = formlang.ControlTipDescription

                        If formlang.ControlDescription IsNot Nothing Then deepExulator.LabelText = formlang.ControlDescription
                    Else

                        ' Every control other than that TextBox takes ControlText as its Text
                        ' before the type-specific extras below.
                        currentControl.Text = formlang.ControlText

                        ' These TryCast tests are separate Ifs, not an ElseIf chain; a cast to a
                        ' type the control is not gives Nothing, so only the blocks for matching
                        ' types run. Button, ToggleButton and DropDown receive the tip caption,
                        ' tip text and DescriptionText.
                        Dim bt As Elegant.Ui.Button = TryCast(currentControl, Elegant.Ui.Button)
                        If bt IsNot Nothing Then
                            If formlang.ControlTipCaption IsNot Nothing Then bt.ScreenTip.Caption = formlang.ControlTipCaption

                            If formlang.ControlTipDescription IsNot Nothing Then bt.ScreenTip.Text = formlang.ControlTipDescription

                            If formlang.ControlDescription IsNot Nothing Then bt.DescriptionText = formlang.ControlDescription
                        End If

                        Dim bt2 As Elegant.Ui.ToggleButton = TryCast(currentControl, Elegant.Ui.ToggleButton)
                        If bt2 IsNot Nothing Then

                            If formlang.ControlTipCaption IsNot Nothing Then bt2.ScreenTip.Caption = formlang.ControlTipCaption

                            If formlang.ControlTipDescription IsNot Nothing Then bt2.ScreenTip.Text = formlang.ControlTipDescription

                            If formlang.ControlDescription IsNot Nothing Then bt2.DescriptionText = formlang.ControlDescription
                        End If

                        Dim bt4 As Elegant.Ui.DropDown = TryCast(currentControl, Elegant.Ui.DropDown)
                        If bt4 IsNot Nothing Then

                            If formlang.ControlTipCaption IsNot Nothing Then bt4.ScreenTip.Caption = formlang.ControlTipCaption

                            If formlang.ControlTipDescription IsNot Nothing Then bt4.ScreenTip.Text = formlang.ControlTipDescription

                            If formlang.ControlDescription IsNot Nothing Then bt4.DescriptionText = formlang.ControlDescription
                        End If

                        ' SplitButton and Label receive only the screen tip caption and text; no
                        ' DescriptionText is assigned for them.
                        Dim bt3 As Elegant.Ui.SplitButton = TryCast(currentControl, Elegant.Ui.SplitButton)
                        If bt3 IsNot Nothing Then

                            If formlang.ControlTipCaption IsNot Nothing Then bt3.ScreenTip.Caption = formlang.ControlTipCaption

                            If formlang.ControlTipDescription IsNot Nothing Then bt3.ScreenTip.Text = formlang.ControlTipDescription


                        End If
                        Dim lab As Elegant.Ui.Label = TryCast(currentControl, Elegant.Ui.Label)
                        If lab IsNot Nothing Then

                            If formlang.ControlTipCaption IsNot Nothing Then lab.ScreenTip.Caption = formlang.ControlTipCaption

                            If formlang.ControlTipDescription IsNot Nothing Then lab.ScreenTip.Text = formlang.ControlTipDescription

                        End If

                        ' The same empty-tag rule as the other helpers applies: a blank tag leaves
                        ' the designer Tag in place.
                        If formlang.ControlTag <> "" Then
                            currentControl.Tag = formlang.ControlTag
                        End If
                    End If
                End If

            End If
            ' Children are visited whether or not this control had an entry, so plain containers
            ' such as panels need no entry of their own.
            For Each child As Control In currentControl.Controls

                RecursiveInitFormLocale(child, formName)

            Next child
        End If

    End Sub

    ''' <summary>
    ''' Localizes a single ToolStripMenuItem's Text and Tag by its Name. Its DropDownItems are not
    ''' visited here, so each submenu item needs its own call.
    ''' </summary>
    Public Sub InitToolMenuItem(ByRef currentItem As ToolStripMenuItem, formName As String)
        If formLabelsLocalizationList.ContainsKey(formName) Then

            Dim labelName As String = currentItem.Name

            Dim formlang As FormLabelsLocalization = formLabelsLocalizationList.Item(formName).GetFormLabelsLocalizationByName(labelName)

            If Not formlang Is Nothing Then
                currentItem.Text = formlang.ControlText
                If formlang.ControlTag <> "" Then
                    currentItem.Tag = formlang.ControlTag
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Init a menu item with localized string
    ''' </summary>
    ''' <param name="currentItem"></param>
    ''' <param name="formName"></param>
    ''' <remarks></remarks>
    Public Sub InitMenuItem(ByRef currentItem As MenuItem, formName As String)
        ' Localizes a classic MenuItem and then recurses through its MenuItems, so one call on a
        ' top menu covers its whole submenu tree. Children are visited only when the form has an
        ' entry.
        If formLabelsLocalizationList.ContainsKey(formName) Then

            Dim labelName As String = currentItem.Name

            Dim formlang As FormLabelsLocalization = formLabelsLocalizationList.Item(formName).GetFormLabelsLocalizationByName(labelName)

            If Not formlang Is Nothing Then
                currentItem.Text = formlang.ControlText
                If formlang.ControlTag <> "" Then
                    currentItem.Tag = formlang.ControlTag
                End If

            End If

            For Each item As MenuItem In currentItem.MenuItems
                InitMenuItem(item, formName)
            Next

        End If

    End Sub


    ''' <summary>
    ''' Apply current language for the forms
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetCurrentLanguage(langNumber As Integer) As Boolean

        ' ParentDirectory must end with a path separator, because names are appended directly. For
        ' example, "D:\Pile\" and file "ita.xml" give "D:\Pile\Language\ita.xml".
        Dim languageFile As String = ParentDirectory & "Language\"
        'Check if language file is there
        languageFile &= CurrentLanguage.file

        ' When the selected language file is missing, a message is shown and the English file in
        ' ParentDirectory is used instead. That fallback goes through the same load below, so if
        ' it is also absent the result is the load-failure message and False.
        If Not IO.File.Exists(languageFile) Then
            MessageBox.Show("Language file not found. Using english language", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            languageFile = ParentDirectory & "language_eng.xml"

        End If

        'READING XML
        Dim xDoc As New XmlDocument
        ' Any load failure, from a missing file to malformed XML, returns False before the
        ' dictionary is cleared, so the labels already loaded stay in effect.
        Try
            xDoc.Load(languageFile)
        Catch ex As Exception
            MessageBox.Show("Language file not loaded due to an error", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try


        ' The whole set is replaced only after a successful parse. Controls keep the texts already
        ' assigned until InitFormLocale runs again on each open form.
        formLabelsLocalizationList.Clear()

        ' The root element is taken from DocumentElement, so a leading XML declaration or
        ' comment before it is skipped.
        Dim xRoot As XmlElement = xDoc.DocumentElement

        ' Each child of the root is expected to be a form element with a name and a title
        ' attribute, holding one child element per control.
        For Each xNode As XmlElement In xRoot.ChildNodes
            Dim currentForm As FormLabelsLocalizationSet = Nothing

            If TypeOf xNode Is XmlElement Then
                ' Both attributes are required. A missing one makes the attribute lookup give
                ' Nothing, so .Value raises NullReferenceException, which leaves this function
                ' after the dictionary has already been cleared.
                Dim formName As String = xNode.Attributes("name").Value
                Dim formTitle As String = xNode.Attributes("title").Value

                ' For duplicate form names, only the first element creates a set. For a later one
                ' currentForm stays Nothing, so its title and controls are skipped by the check
                ' before AddControl. For example, two form elements named Main give only the first
                ' one's controls.
                If Not formLabelsLocalizationList.ContainsKey(formName) Then
                    currentForm = New FormLabelsLocalizationSet(formName)
                    currentForm.FormTitle = formTitle

                    formLabelsLocalizationList.Add(formName, currentForm)

                End If

                'more readings
                For Each xNode2 As XmlElement In xNode.ChildNodes
                    If TypeOf xNode2 Is XmlElement Then

                        'Default values, if missing from language file
                        Dim controlText As String = ""
                        ' These empty strings are what reach AddControl for any element the
                        ' control entry leaves out.
                        Dim controlName As String = ""
                        Dim controlTag As String = ""
                        Dim controlDescription As String = ""
                        Dim controlType As String = ""
                        Dim controlTipCaption As String = ""
                        Dim controlTipDescription As String = ""


                        ' GetElementsByTagName searches all descendants of the control element,
                        ' not only direct children, and the first match in document order is
                        ' taken.
                        If (xNode2.GetElementsByTagName("name").Count > 0) Then controlName = xNode2.GetElementsByTagName("name")(0).InnerText
                        If (xNode2.GetElementsByTagName("type").Count > 0) Then controlType = xNode2.GetElementsByTagName("type")(0).InnerText
                        If (xNode2.GetElementsByTagName("text").Count > 0) Then controlText = xNode2.GetElementsByTagName("text")(0).InnerText
                        If (xNode2.GetElementsByTagName("description").Count > 0) Then controlDescription = xNode2.GetElementsByTagName("description")(0).InnerText
                        If (xNode2.GetElementsByTagName("tag").Count > 0) Then controlTag = xNode2.GetElementsByTagName("tag")(0).InnerText
                        If (xNode2.GetElementsByTagName("tipcaption").Count > 0) Then controlTipCaption = xNode2.GetElementsByTagName("tipcaption")(0).InnerText
                        If (xNode2.GetElementsByTagName("tipdescription").Count > 0) Then controlTipDescription = xNode2.GetElementsByTagName("tipdescription")(0).InnerText

                        ' This guard is what drops the controls of a duplicate form element, as
                        ' described above.
                        If Not currentForm Is Nothing Then
                            currentForm.AddControl(controlName, controlType, controlText, controlDescription, controlTag, controlTipCaption, controlTipDescription)
                        End If

                    End If

                Next xNode2


            End If

        Next

        ' True means the dictionary now holds the contents of whichever file was loaded, which may
        ' be the English fallback.
        Return True

    End Function


    ''' <summary>
    ''' This sub try to localize at best the forms, the aim is to do a localization checker!!!!!
    ''' </summary>
    ''' <param name="mainForm"></param>
    ''' <remarks></remarks>
    Public Sub ExportControlForLocalization(ByRef mainForm As FRM_Main)

        ' The root is named forms. SetCurrentLanguage reads DocumentElement without checking its
        ' name, so this name only has to be consistent for people editing the file.
        Dim xDoc As New XmlDocument
        Dim rootNode As XmlElement = xDoc.CreateElement("forms")
        xDoc.AppendChild(rootNode)

        'Creates all forms, each one adds its controls to the xml document

        Try
            ' Each form is constructed with the document and the root element, then disposed
            ' without being shown. Every construction has its own Try, so one failing form only
            ' prints its message to the console and the rest still export.
            Dim frm_other = New ESTform_DR_qC(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try

        Try
            Dim fr = New ESTForm_DR_qC_Baldi(xDoc, rootNode)
            fr.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try

        Try

            Dim frm_other = New ESTform_EloadomDR(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try

        Try


            Dim frm_other = New ESTform_EsoilfromQc(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try

        Try


            Dim frm_other = New ESTform_EU_OCR_PI(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        Try
            Dim frm_other = New ESTform_EvcNspt(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        Try

            Dim frm_other = New ESTform_FpeakFromDR_Bolton(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        Try
            Dim frm_other = New ESTform_FRcv_from_PI(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        Try

            Dim frm_other = New ESTform_FrPeakSchmertmann(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try

        Try
            Dim frm_other = New ESTform_N60(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        Try


            Dim frm_other = New ESTform_SuNkPI(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try


        Try


            Dim frm_other = New ESTform_Su_PI_OCR(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try
        Try

            Dim frm_other = New ESTform_TiebackBond(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

        End Try

        Try

            Dim frm_other = New LayerData(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            ' From this form on, the full exception text with its stack trace is printed instead
            ' of only the message.
            Console.WriteLine(ex.ToString)

        End Try

        Try

            Dim frm_other = New ProjectData(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)

        End Try

        Try

            Dim frm_other = New SoilData(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)

        End Try
        Try

            Dim frm_other = New FRM_Helical(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)

        End Try
        Try

            Dim frm_other = New FRM_CPT2(xDoc, rootNode)
            frm_other.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)

        End Try
        ' The message box appears before the save, and XmlDocument.Save overwrites any earlier
        ' translate.xml in ParentDirectory.
        MessageBox.Show("End of the process.")
        xDoc.Save(ParentDirectory & "translate.xml")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Works like AddControlFormToXml but for a UserControl. It writes a form element whose name
    ''' and title come from the control's Name and Text, then walks its controls. The new element is
    ''' returned so the caller can append further control elements under it.
    ''' </summary>
    Public Function AddUserControlToXml(ByRef currentForm As UserControl, ByRef xDoc As XmlDocument, ByRef rootNode As XmlElement) As XmlElement

        Dim formElement As XmlElement = xDoc.CreateElement("form")

        Dim elementAttribute As XmlAttribute = xDoc.CreateAttribute("name")
        elementAttribute.Value = currentForm.Name
        formElement.Attributes.Append(elementAttribute)

        elementAttribute = xDoc.CreateAttribute("title")
        elementAttribute.Value = currentForm.Text
        formElement.Attributes.Append(elementAttribute)

        'Add element
        rootNode.AppendChild(formElement)

        'Inside form
        For Each control As Control In currentForm.Controls
            RecurseControlXml(control, xDoc, formElement)
        Next

        Return formElement

    End Function

    ''' <summary>
    ''' Add the form and the internal controls to te xml document
    ''' </summary>
    ''' <param name="currentForm"></param>
    ''' <param name="xDoc"></param>
    ''' <param name="rootNode"></param>
    ''' <remarks></remarks>
    Public Function AddControlFormToXml(ByRef currentForm As Form, ByRef xDoc As XmlDocument, ByRef rootNode As XmlElement) As XmlElement

        ' One form element per form, with name and title attributes matching what
        ' SetCurrentLanguage reads back. It is appended to the root before the controls are added,
        ' so document order follows call order.
        Dim formElement As XmlElement = xDoc.CreateElement("form")

        Dim elementAttribute As XmlAttribute = xDoc.CreateAttribute("name")
        elementAttribute.Value = currentForm.Name
        formElement.Attributes.Append(elementAttribute)

        elementAttribute = xDoc.CreateAttribute("title")
        elementAttribute.Value = currentForm.Text
        formElement.Attributes.Append(elementAttribute)

        'Add element
        rootNode.AppendChild(formElement)

        'Inside form
        For Each control As Control In currentForm.Controls
            ' Only direct children are iterated here; RecurseControlXml descends further on its
            ' own.
            RecurseControlXml(control, xDoc, formElement)
        Next

        Return formElement

    End Function

    ''' <summary>
    ''' Add the control to the xml document
    ''' </summary>
    ''' <param name="currentControl"></param>
    ''' <param name="xDoc"></param>
    ''' <param name="formNode"></param>
    ''' <remarks></remarks>
    Public Sub RecurseControlXml(ByRef currentControl As Control, ByRef xDoc As XmlDocument, ByRef formNode As XmlElement)
        ' Maps the control to a type label, writes one control element when the type is recognized
        ' and the Name is not empty, then descends. Despite its name, skipKid only suppresses this
        ' control's own element: the Controls loop below always runs, so children of an
        ' unrecognized panel are still exported.
        Dim skipKid As Boolean = False
        Dim controlType As String = ""
        Dim controlDescription As String = ""
        Dim ControlTipCaption As String = ""
        Dim ControlTipDescription As String = ""

        Dim controlName As String
        Dim controlText As String
        Dim controlTag As String

        'Control type
        If TypeOf currentControl Is TabPage Or TypeOf currentControl Is Elegant.Ui.RibbonTabPage Then
            controlType = "tabpage"
        ElseIf TypeOf currentControl Is Label Or TypeOf currentControl Is Elegant.Ui.Label Then
            controlType = "label"
        ElseIf TypeOf currentControl Is Elegant.Ui.Ribbon Then
            controlType = "ribbon"
        ElseIf TypeOf currentControl Is TextBox Or TypeOf currentControl Is Elegant.Ui.TextBox Then
            controlType = "textbox"
            If TypeOf currentControl Is Elegant.Ui.TextBox Then
                Dim deepex As Elegant.Ui.TextBox = CType(currentControl, Elegant.Ui.TextBox)
                ' For the Elegant.Ui TextBox, LabelText and ScreenTip text are captured, which
                ' RecursiveInitFormLocale writes back to the same properties.
                controlDescription = deepex.LabelText
                ControlTipDescription = deepex.ScreenTip.Text
            End If
        ElseIf TypeOf currentControl Is Elegant.Ui.Button Then
            controlType = "button"
            Dim bt As Elegant.Ui.Button = CType(currentControl, Elegant.Ui.Button)
            ' DescriptionText and the screen tip fields are copied only when not Nothing, so
            ' missing values stay as empty strings in the output.
            If bt.DescriptionText IsNot Nothing Then controlDescription = bt.DescriptionText
            If bt.ScreenTip IsNot Nothing Then
                If bt.ScreenTip.Caption IsNot Nothing Then ControlTipCaption = bt.ScreenTip.Caption
                If bt.ScreenTip.Text IsNot Nothing Then ControlTipDescription = bt.ScreenTip.Text
            End If

        ElseIf TypeOf currentControl Is Elegant.Ui.ToggleButton Then
            controlType = "togglebutton"
            Dim bt As Elegant.Ui.ToggleButton = CType(currentControl, Elegant.Ui.ToggleButton)
            If bt.DescriptionText IsNot Nothing Then controlDescription = bt.DescriptionText
            If bt.ScreenTip IsNot Nothing Then
                If bt.ScreenTip.Caption IsNot Nothing Then ControlTipCaption = bt.ScreenTip.Caption
                If bt.ScreenTip.Text IsNot Nothing Then ControlTipDescription = bt.ScreenTip.Text
            End If

        ElseIf TypeOf currentControl Is Button Then
            controlType = "button"
        ElseIf TypeOf currentControl Is Elegant.Ui.RadioButton Or TypeOf currentControl Is RadioButton Then
            controlType = "radio"
        ElseIf TypeOf currentControl Is Elegant.Ui.CheckBox Or TypeOf currentControl Is CheckBox Then
            controlType = "checkbox"
        ElseIf TypeOf currentControl Is GroupBox Then
            controlType = "groupbox"
        ElseIf TypeOf currentControl Is Elegant.Ui.RibbonGroup Then
            controlType = "ribbongroup"
        ElseIf TypeOf currentControl Is TreeView Then
            controlType = "treeview"
            ' The tree itself gets no element, but its nodes are exported through
            ' RecurseTreeNodeXml in the special-collection pass below.
            skipKid = True
        ElseIf TypeOf currentControl Is ListView Then
            controlType = "listView"
            skipKid = True
        ElseIf TypeOf currentControl Is Elegant.Ui.DropDown Then
            controlType = "dropdown"
        ElseIf TypeOf currentControl Is Elegant.Ui.DropDown Then
            controlType = "combobox"
            skipKid = True
        ElseIf TypeOf currentControl Is ToolStrip Then
            controlType = "toolstrip"
            ' ToolStrip and DataGridView are also left out as elements themselves; their items and
            ' columns are written by the passes below.
            skipKid = True
        ElseIf TypeOf currentControl Is DataGridView Then
            controlType = "datagrid"
            skipKid = True
        ElseIf TypeOf currentControl Is Elegant.Ui.SplitButton Then
            controlType = "splitbutton"
        Else
            'Other kind of item, block the recursion
            skipKid = True
        End If

        ' Name, Text and Tag are read for every control, even for those not emitted. A Nothing Tag
        ' becomes an empty tag element, which the loader treats as keep existing.
        controlName = currentControl.Name
        controlText = currentControl.Text
        controlTag = ""
        If Not currentControl.Tag Is Nothing Then controlTag = currentControl.Tag.ToString

        'Control to add if in known collection
        If (Not skipKid) And controlName <> "" Then

            ' Any exception while building the element is caught and discarded, so that control is
            ' simply absent from the output.
            Try

                'Creating the node
                Dim controlElement As XmlElement = xDoc.CreateElement("control")

                'Type
                Dim xTypeElement As XmlElement = xDoc.CreateElement("type")
                ' The child element names, type, name, text, description, tipcaption,
                ' tipdescription and tag, are the ones SetCurrentLanguage looks up with
                ' GetElementsByTagName.
                xTypeElement.InnerText = controlType
                controlElement.AppendChild(xTypeElement)

                'Name
                Dim xNameElement As XmlElement = xDoc.CreateElement("name")
                xNameElement.InnerText = controlName
                controlElement.AppendChild(xNameElement)

                'Text
                Dim xTextElement As XmlElement = xDoc.CreateElement("text")
                xTextElement.InnerText = controlText
                controlElement.AppendChild(xTextElement)

                Dim xDescriptionElement As XmlElement = xDoc.CreateElement("description")
                xDescriptionElement.InnerText = controlDescription.Replace("&", "&amp;")
                controlElement.AppendChild(xDescriptionElement)

                Dim xTipCaptionElement As XmlElement = xDoc.CreateElement("tipcaption")
                xTipCaptionElement.InnerText = ControlTipCaption.Replace("&", "&amp;")
                controlElement.AppendChild(xTipCaptionElement)

                Dim xTipDescriptionElement As XmlElement = xDoc.CreateElement("tipdescription")
                xTipDescriptionElement.InnerText = ControlTipDescription.Replace("&", "&amp;")
                controlElement.AppendChild(xTipDescriptionElement)

                'Tag
                Dim xTagElement As XmlElement = xDoc.CreateElement("tag")
                xTagElement.InnerText = controlTag
                controlElement.AppendChild(xTagElement)

                'Adding to node
                formNode.AppendChild(controlElement)

            Catch ex As Exception

            End Try

        End If

        'Kids of this control
        For Each kidControl As Control In currentControl.Controls
            ' This runs for every control, emitted or not, so the whole control tree is walked.
            RecurseControlXml(kidControl, xDoc, formNode)
        Next kidControl

        'Processing special collection of children

        If controlType = "ribbon" Then
            ' Ribbon tab pages are walked through TabPages as well, mirroring
            ' RecursiveInitFormLocale.
            Dim ribbon As Elegant.Ui.Ribbon = CType(currentControl, Elegant.Ui.Ribbon)

            For Each tp As Control In ribbon.TabPages
                RecurseControlXml(tp, xDoc, formNode)

                Dim rPage As Elegant.Ui.RibbonTabPage = CType(tp, Elegant.Ui.RibbonTabPage)

            Next tp
        End If

        If controlType = "datagrid" Then

            Dim gridControl As DataGridView = CType(currentControl, DataGridView)

            'Loop child node
            For Each gridColumn As DataGridViewColumn In gridControl.Columns
                ' Each named column becomes a gridcolumn element holding its HeaderText.
                AddGridColumnNodeXml(gridColumn, xDoc, formNode)
            Next gridColumn

        End If


        If controlType = "treeview" Then

            Dim treeView As TreeView = CType(currentControl, TreeView)

            'Loop child node
            For Each item As TreeNode In treeView.Nodes
                ' Root nodes start the recursion; RecurseTreeNodeXml descends into their children.
                RecurseTreeNodeXml(item, xDoc, formNode)
            Next item

        End If

        If controlType = "combobox" Then

            Dim combo As Elegant.Ui.ComboBox = CType(currentControl, Elegant.Ui.ComboBox)

            'Loop child node
            For Each item As Control In combo.Items
                RecurseControlXml(item, xDoc, formNode)
            Next item

        End If

        If controlType = "toolstrip" Then

            Dim tStrip As ToolStrip = CType(currentControl, ToolStrip)

            'Loop child node
            For Each item As ToolStripItem In tStrip.Items
                ' Each item is passed in, but only named ToolStripButton items are written.
                RecurseToolstripItemXml(item, xDoc, formNode)
            Next item

        End If

    End Sub

    ''' <summary>
    ''' Writes a treenode element for each named node; unnamed nodes are skipped, but their children
    ''' are still visited. ToolTipText is exported as description, while RecursiveInitTreeFormLocale
    ''' reads back only text and tag.
    ''' </summary>
    Private Sub RecurseTreeNodeXml(ByRef currentNode As TreeNode, ByRef xDoc As XmlDocument, ByRef formNode As XmlElement)
        Dim controlType As String = "treenode"
        Dim controlName As String
        Dim controlText As String
        Dim controlTag As String

        controlName = currentNode.Name
        Dim controlDescription As String = currentNode.ToolTipText

        'Control to add if in known collection
        If controlName <> "" Then

            controlText = currentNode.Text
            controlTag = ""
            If Not currentNode.Tag Is Nothing Then controlTag = currentNode.Tag.ToString

            'Creating the node
            Dim controlElement As XmlElement = xDoc.CreateElement("control")

            'Type
            Dim xTypeElement As XmlElement = xDoc.CreateElement("type")
            xTypeElement.InnerText = controlType
            controlElement.AppendChild(xTypeElement)

            'Name
            Dim xNameElement As XmlElement = xDoc.CreateElement("name")
            xNameElement.InnerText = controlName
            controlElement.AppendChild(xNameElement)

            'Text
            Dim xTextElement As XmlElement = xDoc.CreateElement("text")
            xTextElement.InnerText = controlText.Replace("&", "&amp;")
            controlElement.AppendChild(xTextElement)

            Dim xDescriptionElement As XmlElement = xDoc.CreateElement("description")
            xDescriptionElement.InnerText = controlDescription.Replace("&", "&amp;")
            controlElement.AppendChild(xDescriptionElement)

            'Tag
            Dim xTagElement As XmlElement = xDoc.CreateElement("tag")
            xTagElement.InnerText = controlTag
            controlElement.AppendChild(xTagElement)

            'Adding to node
            formNode.AppendChild(controlElement)

        End If

        'Kids of this control
        For Each childNode As TreeNode In currentNode.Nodes
            RecurseTreeNodeXml(childNode, xDoc, formNode)
        Next
    End Sub

    ''' <summary>
    ''' Writes only named ToolStripButton items, with ToolTipText as the text element, which
    ''' InnerToolstripInitFormLocale writes back to ToolTipText. There is no recursion, so items
    ''' inside drop-downs are not reached from here.
    ''' </summary>
    Public Sub RecurseToolstripItemXml(ByRef currentItem As ToolStripItem, ByRef xDoc As XmlDocument, ByRef formNode As XmlElement)
        Dim controlType As String = "toolstripbutton"
        Dim controlName As String
        Dim controlText As String
        Dim controlTag As String

        controlName = currentItem.Name
        Dim controlDescription As String = currentItem.ToolTipText

        'Control to add if in known collection
        If controlName <> "" And TypeOf currentItem Is ToolStripButton Then

            controlText = currentItem.ToolTipText
            controlTag = ""
            If Not currentItem.Tag Is Nothing Then controlTag = currentItem.Tag.ToString

            'Creating the node
            Dim controlElement As XmlElement = xDoc.CreateElement("control")

            'Type
            Dim xTypeElement As XmlElement = xDoc.CreateElement("type")
            xTypeElement.InnerText = controlType
            controlElement.AppendChild(xTypeElement)

            'Name
            Dim xNameElement As XmlElement = xDoc.CreateElement("name")
            xNameElement.InnerText = controlName
            controlElement.AppendChild(xNameElement)

            'Text
            Dim xTextElement As XmlElement = xDoc.CreateElement("text")
            xTextElement.InnerText = controlText.Replace("&", "&amp;")
            controlElement.AppendChild(xTextElement)

            Dim xDescriptionElement As XmlElement = xDoc.CreateElement("description")
            xDescriptionElement.InnerText = controlDescription.Replace("&", "&amp;")
            controlElement.AppendChild(xDescriptionElement)

            'Tag
            Dim xTagElement As XmlElement = xDoc.CreateElement("tag")
            xTagElement.InnerText = controlTag
            controlElement.AppendChild(xTagElement)

            'Adding to node
            formNode.AppendChild(controlElement)


        End If

    End Sub

    ''' <summary>
    ''' Add this items to a list for translation... solving the menu situation, haeder or submenu
    ''' </summary>
    ''' <param name="currentItem"></param>
    ''' <param name="xDoc"></param>
    ''' <param name="formNode"></param>
    ''' <remarks></remarks>
    Public Sub RecurseToolMenuItemItemXml(ByRef currentItem As ToolStripMenuItem, ByRef xDoc As XmlDocument, ByRef formNode As XmlElement)
        ' Writes one toolstripmenu element for the item whatever its Name, so an unnamed item
        ' yields an empty name element. Submenu items are not visited. The tipcaption and
        ' tipdescription elements are omitted, and the loader defaults them to empty strings.
        Dim controlType As String = "toolstripmenu"
        Dim controlName As String
        Dim controlText As String
        Dim controlTag As String

        controlName = currentItem.Name
        controlText = currentItem.Text
        Dim controlDescription As String = ""
        If Not currentItem.ToolTipText Is Nothing Then controlDescription = currentItem.ToolTipText

        controlTag = ""
        If Not currentItem.Tag Is Nothing Then controlTag = currentItem.Tag.ToString

        'Creating the node
        Dim controlElement As XmlElement = xDoc.CreateElement("control")

        'Type
        Dim xTypeElement As XmlElement = xDoc.CreateElement("type")
        xTypeElement.InnerText = controlType
        controlElement.AppendChild(xTypeElement)

        'Name
        Dim xNameElement As XmlElement = xDoc.CreateElement("name")
        xNameElement.InnerText = controlName
        controlElement.AppendChild(xNameElement)

        'Text
        Dim xTextElement As XmlElement = xDoc.CreateElement("text")
        xTextElement.InnerText = controlText.Replace("&", "&amp;")
        controlElement.AppendChild(xTextElement)

        'Tooltip
        Dim xDescriptionElement As XmlElement = xDoc.CreateElement("description")
        xDescriptionElement.InnerText = controlDescription.Replace("&", "&amp;")
        controlElement.AppendChild(xDescriptionElement)

        'Tag
        Dim xTagElement As XmlElement = xDoc.CreateElement("tag")
        xTagElement.InnerText = controlTag
        controlElement.AppendChild(xTagElement)

        'Adding to node
        formNode.AppendChild(controlElement)


    End Sub

    Public Sub RecurseMenuItemItemXml(ByRef currentItem As MenuItem, ByRef xDoc As XmlDocument, ByRef formNode As XmlElement)
        ' Same layout as RecurseToolMenuItemItemXml but for a classic MenuItem, also labelled
        ' toolstripmenu. The description is always empty, and child MenuItems are not visited.
        Dim controlType As String = "toolstripmenu"
        Dim controlName As String
        Dim controlText As String
        Dim controlTag As String

        controlName = currentItem.Name
        Dim controlDescription As String = ""
        controlText = currentItem.Text

        controlTag = ""
        If Not currentItem.Tag Is Nothing Then controlTag = currentItem.Tag.ToString

        'Creating the node
        Dim controlElement As XmlElement = xDoc.CreateElement("control")

        'Type
        Dim xTypeElement As XmlElement = xDoc.CreateElement("type")
        xTypeElement.InnerText = controlType
        controlElement.AppendChild(xTypeElement)

        'Name
        Dim xNameElement As XmlElement = xDoc.CreateElement("name")
        xNameElement.InnerText = controlName
        controlElement.AppendChild(xNameElement)

        'Text
        Dim xTextElement As XmlElement = xDoc.CreateElement("text")
        xTextElement.InnerText = controlText.Replace("&", "&amp;")
        controlElement.AppendChild(xTextElement)


        Dim xDescriptionElement As XmlElement = xDoc.CreateElement("description")
        xDescriptionElement.InnerText = controlDescription.Replace("&", "&amp;")
        controlElement.AppendChild(xDescriptionElement)

        'Tag
        Dim xTagElement As XmlElement = xDoc.CreateElement("tag")
        xTagElement.InnerText = controlTag
        controlElement.AppendChild(xTagElement)

        'Adding to node
        formNode.AppendChild(controlElement)


    End Sub
    Private Sub AddGridColumnNodeXml(ByRef gridCol As DataGridViewColumn, ByRef xDoc As XmlDocument, ByRef formNode As XmlElement)
        ' Writes a gridcolumn element for a named column, with HeaderText as the text; the
        ' description is always empty.
        Dim controlType As String = "gridcolumn"
        Dim controlName As String
        Dim controlText As String
        Dim controlTag As String

        controlName = gridCol.Name
        Dim controlDescription As String = ""

        'Control to add if in known collection
        If controlName <> "" Then

            controlText = gridCol.HeaderText
            controlTag = ""
            If Not gridCol.Tag Is Nothing Then controlTag = gridCol.Tag.ToString

            'Creating the node
            Dim controlElement As XmlElement = xDoc.CreateElement("control")

            'Type
            Dim xTypeElement As XmlElement = xDoc.CreateElement("type")
            xTypeElement.InnerText = controlType
            controlElement.AppendChild(xTypeElement)

            'Name
            Dim xNameElement As XmlElement = xDoc.CreateElement("name")
            xNameElement.InnerText = controlName
            controlElement.AppendChild(xNameElement)

            'Text
            Dim xTextElement As XmlElement = xDoc.CreateElement("text")
            xTextElement.InnerText = controlText.Replace("&", "&amp;")
            controlElement.AppendChild(xTextElement)

            Dim xDescriptionElement As XmlElement = xDoc.CreateElement("description")
            xDescriptionElement.InnerText = controlDescription.Replace("&", "&amp;")
            controlElement.AppendChild(xDescriptionElement)

            'Tag
            Dim xTagElement As XmlElement = xDoc.CreateElement("tag")
            xTagElement.InnerText = controlTag
            controlElement.AppendChild(xTagElement)

            'Adding to node
            formNode.AppendChild(controlElement)


        End If

    End Sub

    ''' <summary>
    ''' Loads the available-language catalogue once, on demand, and serves it from two shared
    ''' dictionaries: one keyed by id and one keyed by index.
    ''' </summary>
    Public Class Lang
        ''' <summary>
        ''' This flag is set only after a complete read. A failed load leaves it False, so the next
        ''' initialize call tries again.
        ''' </summary>
        Private Shared initialized As Boolean = False
        ''' <summary>
        ''' All the available languages in the system indexed by their ids
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared langsById As New Dictionary(Of Integer, Language)
        ''' <summary>
        ''' All the available languages in the system indexed by their indexes
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared langsByIndex As New Dictionary(Of Integer, Language)

        ''' <summary>
        ''' ParDir, when given, replaces Application.StartupPath. Trailing backslashes are trimmed
        ''' because "\Language\" is appended, so "C:\App\" and "C:\App" both give
        ''' "C:\App\Language\Lang.xml".
        ''' </summary>
        Public Shared Sub initialize(Optional ParDir As String = "")
            Dim l As Language

            If Not initialized Then

                Dim baseDir As String = Application.StartupPath
                Dim verRel As Integer
                Try
                    verRel = ModMain.VersionRelease
                Catch ex As Exception
                End Try

                If Not ParDir = "" Then
                    baseDir = ParDir
                    If baseDir.EndsWith("\") Then baseDir = baseDir.TrimEnd("\"c)
                End If

                Dim ldoc As New XmlDocument
                Dim xmlPath As String = baseDir & "\Language\" & "Lang.xml"
                ' Load throws on a missing or malformed file, and the exception leaves initialize
                ' with the flag still False.
                ldoc.Load(xmlPath)

                ' The document must have a Languages root element. Each Language child needs id,
                ' index, name and file attributes. A missing attribute makes GetNamedItem return
                ' Nothing, and a non-numeric id or index makes Convert.ToInt32 throw.
                Dim langs As XmlNodeList = ldoc.SelectSingleNode("Languages").SelectNodes("Language")
                langsById.Clear()

                For Each n As XmlNode In langs
                    Dim langId As Integer = Convert.ToInt32(n.Attributes.GetNamedItem("id").Value)
                    Dim langIndex As Integer = Convert.ToInt32(n.Attributes.GetNamedItem("index").Value)
                    l = New Language
                    l.id = langId
                    l.index = langIndex
                    l.name = n.Attributes.GetNamedItem("name").Value
                    l.file = n.Attributes.GetNamedItem("file").Value
                    ' A repeated id or index replaces the earlier entry, so the last Language
                    ' element in the file wins. A language whose id is overwritten may still be
                    ' reachable by its index, and the reverse.
                    If Not langsById.ContainsKey(langId) Then
                        langsById.Add(langId, l)
                    Else
                        langsById.Item(langId) = l
                    End If
                    If Not langsByIndex.ContainsKey(langIndex) Then
                        langsByIndex.Add(langIndex, l)
                    Else
                        langsByIndex.Item(langIndex) = l
                    End If
                Next

                initialized = True
            End If

        End Sub

        ''' <summary>
        ''' Get the languages ordered by their ids
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetLangaugesOrderedById() As List(Of Language)
            ' The list follows the dictionary's enumeration of its keys; no sort is applied.
            Dim iter As Dictionary(Of Integer, Language).KeyCollection.Enumerator
            Dim languages As New List(Of Language)
            iter = langsById.Keys.GetEnumerator
            Do While iter.MoveNext
                languages.Add(langsById.Item(iter.Current))
            Loop
            Return languages
        End Function
        ''' <summary>
        ''' Get the languages ordered by their indexes
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetLanguagesOrderedByIndex() As List(Of Language)
            Dim iter As Dictionary(Of Integer, Language).KeyCollection.Enumerator
            Dim languages As New List(Of Language)
            ' The same enumeration approach as the id list, over the index-keyed dictionary.
            iter = langsByIndex.Keys.GetEnumerator
            Do While iter.MoveNext
                languages.Add(langsByIndex.Item(iter.Current))
            Loop
            Return languages
        End Function

        ''' <summary>
        ''' Get a specific language based on its index
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetLanguageByIndex(index As Integer) As Language
            ' Language is a Structure, so Nothing here yields its default value: id and index 0,
            ' with name and file Nothing.
            If langsByIndex.ContainsKey(index) Then
                Return langsByIndex.Item(index)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Get a specific langage based on its id
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetLanguageById(id As Integer) As Language
            ' As with GetLanguageByIndex, an unknown id returns the structure's default value
            ' rather than a null reference.
            If langsById.ContainsKey(id) Then
                Return langsById.Item(id)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Language is a value type, so each lookup returns a copy and changing a field on a result
        ''' leaves the stored entry unchanged.
        ''' </summary>
        Public Structure Language
            ''' <summary>
            ''' The language's identifier
            ''' </summary>
            ''' <remarks></remarks>
            Public id As Integer
            ''' <summary>
            ''' The language's index
            ''' </summary>
            ''' <remarks></remarks>
            Public index As Integer
            ''' <summary>
            ''' The language's name
            ''' </summary>
            ''' <remarks></remarks>
            Public name As String
            ''' <summary>
            ''' The file where the language resides
            ''' </summary>
            ''' <remarks></remarks>
            Public file As String

            ''' <summary>
            ''' Returning the name makes a list control that shows items through ToString display
            ''' the language name.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return name
            End Function
        End Structure

    End Class

End Module
