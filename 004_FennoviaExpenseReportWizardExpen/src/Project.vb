Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Reflection

Module Project
    ''' <summary>
    ''' The employee read by LoadSystemSettings. It is replaced with a new instance each time the
    ''' settings file parses, and it stays Nothing until that first happens.
    ''' </summary>
    Public MyMasterEmployee As EmployeeInfo
    ''' <summary>
    ''' LoadConfigFile sets the user name and password, SaveConfigFile writes them back, and every
    ''' web-service call sends them. The user name also forms the per-user expense data file name.
    ''' The pair "DEMO" with an empty password makes GetSettings and IsInternetConnected work
    ''' without the network.
    ''' </summary>
    Public MyUserName As String = ""
    Public MyPassword As String = ""
    ''' <summary>
    ''' Starts at 1. LoadConfigFile overwrites it, and so does the employee's currency in
    ''' LoadSystemSettings, so whichever of the two runs last decides the value.
    ''' </summary>
    Public MyDefaultCurrencyTypeID As Integer = 1
    Public MyDefaultPaymentMethodID As Integer = 0
    Public MyMasterCompany As CompanyInfo
    ''' <summary>
    ''' LoadSystemSettings fills these lookup lists, one Info type per list. GetExpenseCategory and
    ''' its sister lookups cast every element of MyMasterExpenseCategories to ExpenseCategoryInfo,
    ''' so any other type in that list throws during the search.
    ''' </summary>
    Public MyMasterExpenseCategories As ArrayList = New ArrayList
    Public MyMasterProjects As ArrayList = New ArrayList
    Public MyMasterClients As ArrayList = New ArrayList
    Public MyMasterAttendees As ArrayList = New ArrayList
    Public MyMasterLocations As ArrayList = New ArrayList
    Public MyMasterCurrencyTypes As ArrayList = New ArrayList
    Public MyMasterPaymentMethods As ArrayList = New ArrayList
    ''' <summary>
    ''' The working set of expense items. LoadExpenseItemsFile replaces it with a fresh list and
    ''' SaveExpenseItemsFile writes it out whole, so edits persist only after a save.
    ''' </summary>
    Public MyMasterExpenseItems As ArrayList = New ArrayList
    ''' <summary>
    ''' These defaults remain until CheckLicense reads the registry or LoadConfigFile finds
    ''' LicensedTo or LicenseKey entries.
    ''' </summary>
    Public MyLicenseRegisteredTo As String = "[NOT REGISTERED]"
    Public MyLicenseKey As String = "0000-0000-0000-0000"

    ''' <summary>
    ''' Serves as the settings file name beside the executable and, in demo mode, as the name of the
    ''' embedded resource that GetSettings reads.
    ''' </summary>
    Public Const MySystemSettingsFileName As String = "ExpenseReportWizardSettings.xml"
    ''' <summary>
    ''' LoadConfigFile compares this with the Version entry, and SaveConfigFile writes it as that
    ''' entry, so a file saved by this code passes the version check on the next load.
    ''' </summary>
    Public MasterConfigVersion As String = "1.0"

    Public Declare Sub SignalStarted Lib "Coredll.dll" (ByVal dw As Integer)

    ''' <summary>
    ''' Native process creation. The wrapper of the same name further down passes zeros for most
    ''' arguments and a ProcessInfo for the system to populate.
    ''' </summary>
    Public Declare Function CreateProcess Lib "CoreDll.dll" ( _
      ByVal imageName As String, _
      ByVal cmdLine As String, _
      ByVal lpProcessAttributes As IntPtr, _
      ByVal lpThreadAttributes As IntPtr, _
      ByVal boolInheritHandles As Int32, _
      ByVal dwCreationFlags As Int32, _
      ByVal lpEnvironment As IntPtr, _
      ByVal lpszCurrentDir As IntPtr, _
      ByVal si() As [Byte], _
      ByVal pi As ProcessInfo) As Int32

    ''' <summary>
    ''' Returns 0 (WAIT_OBJECT_0) when the handle becomes signalled. The wrapper below passes -1 so
    ''' the wait has no time limit.
    ''' </summary>
    Public Declare Function WaitForSingleObject Lib "CoreDll.dll" (ByVal Handle As IntPtr, ByVal Wait As Int32) As Int32

    Public Declare Function GetLastError Lib "CoreDll.dll" () As Int32

    ''' <summary>
    ''' Each handle returned by the native CreateProcess must be closed once. The wrapper does this
    ''' according to who supplied the ProcessInfo.
    ''' </summary>
    Public Declare Function CloseHandle Lib "CoreDll.dll" (ByVal Handle As IntPtr) As Int32

    ''' <summary>
    ''' Runs the message loop on a new Main form and returns only when that form closes.
    ''' </summary>
    Sub Main()
        System.Windows.Forms.Application.Run(New Main)
    End Sub

    ''' <summary>
    ''' Draws child text directly onto a container's paint surface; call it from the container's
    ''' Paint handler with that event's arguments. Only Panel, Form and PictureBox containers are
    ''' accepted, and anything else throws. Child Location values are relative to the container,
    ''' which matches the surface that e.Graphics draws on.
    ''' </summary>
    Public Sub PaintLabels(ByVal MyForm As Object, ByVal e As System.Windows.Forms.PaintEventArgs, ByVal BackgroundImage As System.Drawing.Bitmap)
        Dim MyControls As Windows.Forms.Control.ControlCollection
        Dim myLabel As Windows.Forms.Control

        If TypeOf MyForm Is Panel Then
            MyControls = CType(MyForm, Panel).Controls
        ElseIf TypeOf MyForm Is Form Then
            MyControls = CType(MyForm, Form).Controls
        ElseIf TypeOf MyForm Is PictureBox Then
            MyControls = CType(MyForm, PictureBox).Controls
        Else
            Throw New Exception("INTERNAL ERROR: Invalid Control Type")
        End If

        ' Labels go through the word-wrapping painter, while check boxes and radio buttons share
        ' the single-line painter. Other child controls are left to paint themselves.
        For Each myLabel In MyControls
            If TypeOf myLabel Is Label Then
                PaintLabel(myLabel, e)
            End If

            If TypeOf myLabel Is CheckBox Then
                PaintCheckBoxLabel(myLabel, e)
            End If
            If TypeOf myLabel Is RadioButton Then
                PaintCheckBoxLabel(myLabel, e)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wraps a label's text word by word to the label's width and draws each line on the
    ''' container's graphics. It then hides the label so only the drawn text shows, and hooks
    ''' TextChanged so later text edits repaint that area of the parent.
    ''' </summary>
    Public Sub PaintLabel(ByVal MyControl As Windows.Forms.Control, ByVal PaintArgs As Windows.Forms.PaintEventArgs)
        ' If the label is visible inside the ClipRectangle (a small part of the form that is being repainted) should we actually bother to paint it
        If New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Right >= PaintArgs.ClipRectangle.Left And _
           New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Top >= PaintArgs.ClipRectangle.Top Or _
           New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Left <= PaintArgs.ClipRectangle.Right And _
           New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Bottom <= PaintArgs.ClipRectangle.Bottom Then

            Dim MyFont As Font = MyControl.Font
            Dim MyBrush As New System.Drawing.SolidBrush(MyControl.ForeColor)
            Dim MyGraphics As Graphics = PaintArgs.Graphics
            Dim MyPen As New Pen(System.Drawing.Color.Black)


            Try

                ' NOTE: While the VB compile will not add a backslash to CRLF, the runtime will once it actually gets the string
                ' This code is to replace CRLF with a space and strip off the CRLF that comes all by it self on label one line (a string on one line)
                Dim OriginalString As String = MyControl.Text
                ' Holds the word after the current break point, including its trailing space, so
                ' SizeCheck can test whether MyText plus that word still fits.
                Dim WordPartTwo As String = Nothing

                Dim MyText As String = Nothing
                Dim MySpacePos As Integer
                Dim MyCRLFPos As Integer
                Dim LineCount As Integer = 0
                ' Each pass of this loop draws one line, and VB treats an empty string as equal to
                ' Nothing, so empty text draws nothing. Example with "Total due" on a wide label:
                ' NextWord takes "Total " and leaves "due", which has no space, so WordPartTwo is
                ' "". The fit test passes, so NextWord appends "due" and empties the source. The
                ' test then fails on the empty source, and the single line "Total due" is drawn.
                Do Until OriginalString = Nothing
                    ' The first jump measures an empty MyText, which fits, so NextWord always
                    ' supplies the first word of a line.
                    GoTo SizeCheck
NextWord:  'Takes The Next Word Off The Original String
                    ' InStr is 1-based and returns 0 when nothing is found, so 0 means no further
                    ' break of that kind.
                    MyCRLFPos = InStr(OriginalString, vbCrLf)
                    MySpacePos = InStr(OriginalString, " ")
                    If Not MySpacePos = 0 Or Not MyCRLFPos = 0 Then
                        ' A CRLF before the next space forces a line break. The text before the
                        ' CRLF is appended, and Right with Len - pos - 1 keeps only what follows
                        ' both CRLF characters; for "ab" CRLF "cd", pos is 3 and the remaining
                        ' length is 6 - 3 - 1 = 2. Control then jumps straight to drawing with no
                        ' fit check.
                        If Not MyCRLFPos = 0 And (MySpacePos = 0 Or MyCRLFPos < MySpacePos) Then
                            MyText &= Left(OriginalString, MyCRLFPos - 1)
                            OriginalString = Right(OriginalString, Len(OriginalString) - MyCRLFPos - 1)
                            WordPartTwo = Left(OriginalString, InStr(OriginalString, " "))
                            GoTo SkipPart2
                        Else
                            ' Takes the word together with its trailing space. Left(x, 0) returns
                            ' "" when the rest holds no space, so WordPartTwo is then empty.
                            MyText &= Left(OriginalString, MySpacePos)
                            OriginalString = Right(OriginalString, Len(OriginalString) - MySpacePos)
                            WordPartTwo = Left(OriginalString, InStr(OriginalString, " "))
                        End If
                    Else
                        ' With neither a space nor a CRLF left, the remainder is a single word and
                        ' finishes the current text.
                        MyText &= OriginalString
                        OriginalString = Nothing
                        WordPartTwo = Nothing
                    End If
SizeCheck:  'Creates a Loop To Make Sure Word Can Fit On Line Before Attempting To Write It
                    ' Measures the current line plus the next word. While that fits and source
                    ' text remains, another word is appended. Once it does not fit, MyText is
                    ' drawn and the next pass starts a new line, because that word is still at the
                    ' front of OriginalString.
                    Dim SizeCharecterSize As System.Drawing.SizeF = MyGraphics.MeasureString(MyText & WordPartTwo, MyFont)

                    Dim myControlWidth As Int32 = MyControl.Width
                    If SizeCharecterSize.Width <= myControlWidth And Not OriginalString = Nothing Then
                        GoTo NextWord
                    End If
SkipPart2: 'Writes Line If Word Will Not Fit
                    ' This effectivly centers the label
                    Dim SizeCharecter As System.Drawing.SizeF = MyGraphics.MeasureString(MyText, MyFont)
                    ' The cast assumes a Label, and PaintLabels sends only Labels here. Only the
                    ' three Top alignments are drawn; any other TextAlign value leaves the line
                    ' undrawn. Each line's y is Top plus LineCount times that line's measured
                    ' height.
                    Select Case CType(MyControl, Label).TextAlign
                        Case Drawing.ContentAlignment.TopCenter
                            ' Centres by splitting the spare width: Left 10, Width 100 and text 40
                            ' wide give x = 10 + (100 - 40) / 2 = 40.
                            MyGraphics.DrawString(MyText, _
                                                    MyFont, _
                                                    MyBrush, _
                                                    (MyControl.Left + (MyControl.Width - SizeCharecter.Width) / 2), _
                                                    (MyControl.Top + (LineCount * SizeCharecter.Height)))

                        Case Drawing.ContentAlignment.TopLeft
                            'Aligns text to the left.
                            MyGraphics.DrawString(MyText, _
                                                    MyFont, _
                                                    MyBrush, _
                                                    (MyControl.Left), _
                                                    (MyControl.Top + (LineCount * SizeCharecter.Height)))

                        ' Right alignment subtracts the measured width and 2 more pixels from the
                        ' right edge: Left 10, Width 100 and text 40 wide give x = 110 - 40 - 2 =
                        ' 68.
                        Case Drawing.ContentAlignment.TopRight
                            'Aligns text to the right (rather tricky)
                            MyGraphics.DrawString(MyText, _
                                                    MyFont, _
                                                    MyBrush, _
                                                    (MyControl.Left + MyControl.Width) - SizeCharecter.Width - 2, _
                                                    (MyControl.Top + (LineCount * SizeCharecter.Height)))
                    End Select

                    ' Clearing both strings starts the next line empty, and LineCount moves it
                    ' down by one line height.
                    MyText = Nothing 'Resets Variables
                    WordPartTwo = Nothing
                    LineCount += 1
                Loop

                ' Removing the handler before adding it keeps exactly one TextChanged
                ' subscription, however often the label is repainted. RemoveHandler does nothing
                ' when no handler is attached.
                RemoveHandler MyControl.TextChanged, AddressOf InvalidateLabelArea
                AddHandler MyControl.TextChanged, AddressOf InvalidateLabelArea
                ' Hiding the label stops it painting its own text over what was just drawn on the
                ' parent. The text still appears because the parent's Paint handler calls back
                ' here.
                MyControl.Hide()
            Catch x As Exception
                ' Any drawing failure, including a non-Label control reaching the cast, is
                ' reported in a message box instead of being thrown out of the paint event.
                MsgBox(x.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            Finally
                ' The font belongs to the control and the graphics to the paint event, so neither is disposed here
                MyBrush.Dispose()
                MyPen.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws a check box's or radio button's caption on the parent's surface on a single line with
    ''' no wrapping. The text starts 18 pixels right of the control's left edge and 2 pixels below
    ''' its top.
    ''' </summary>
    Public Sub PaintCheckBoxLabel(ByVal MyControl As Windows.Forms.Control, ByVal PaintArgs As Windows.Forms.PaintEventArgs)
        ' If the label is visible inside the ClipRectangle
        If New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Right >= PaintArgs.ClipRectangle.Left And _
           New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Top >= PaintArgs.ClipRectangle.Top Or _
           New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Left <= PaintArgs.ClipRectangle.Right And _
           New RectangleF(MyControl.Location.X, MyControl.Location.Y, MyControl.Size.Width, MyControl.Size.Height).Bottom <= PaintArgs.ClipRectangle.Bottom Then

            Dim MyFont As Font = MyControl.Font
            Dim MyBrush As New System.Drawing.SolidBrush(MyControl.ForeColor)
            Dim MyGraphics As Graphics = PaintArgs.Graphics
            Dim MyPen As New Pen(System.Drawing.Color.Black)


            Try
                Dim MyText As String = MyControl.Text
                Dim SizeCharecterSize As System.Drawing.SizeF = MyGraphics.MeasureString(MyText, MyFont)
                MyGraphics.DrawString(MyText, _
                                        MyFont, _
                                        MyBrush, _
                                        (MyControl.Left + 18), _
                                        (MyControl.Top + 2))

                RemoveHandler MyControl.TextChanged, AddressOf InvalidateLabelArea
                AddHandler MyControl.TextChanged, AddressOf InvalidateLabelArea
                ' Narrowing the control to 15 pixels leaves only its box visible, so its own
                ' caption cannot cover the drawn text. InvalidateLabelArea widens the repaint
                ' rectangle to make up for this.
                MyControl.Width = 15
            Catch x As Exception
                MsgBox(x.Message, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            Finally
                ' The font belongs to the control and the graphics to the paint event, so neither is disposed here
                MyBrush.Dispose()
                MyPen.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' TextChanged handler that asks the parent to repaint the rectangle where the control's text
    ''' is drawn, so the parent's Paint handler redraws it through PaintLabels. The parent must be a
    ''' Form, Panel or PictureBox, the same containers PaintLabels accepts.
    ''' </summary>
    Public Sub InvalidateLabelArea(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myControl As Windows.Forms.Control
        Dim myParent As Object

        myControl = CType(sender, Windows.Forms.Control)
        Dim TextBounds As New Rectangle(myControl.Location.X, myControl.Location.Y, myControl.Size.Width, myControl.Height)

        myParent = myControl.Parent

        ' Check box and radio button text is drawn on the parent to the right of the narrowed control
        If TypeOf myControl Is CheckBox Or TypeOf myControl Is RadioButton Then
            ' The width runs to the parent's right edge, where the caption may extend. A check box
            ' at X 5 in a parent 176 wide gets a repaint width of 171.
            TextBounds.Width = myControl.Parent.ClientSize.Width - myControl.Location.X
        End If

        If TypeOf myParent Is System.Windows.Forms.Form Then
            CType(myParent, Windows.Forms.Form).Invalidate(TextBounds)
        ElseIf TypeOf myParent Is System.Windows.Forms.Panel Then
            CType(myParent, Windows.Forms.Panel).Invalidate(TextBounds)
        ElseIf TypeOf myParent Is System.Windows.Forms.PictureBox Then
            CType(myParent, Windows.Forms.PictureBox).Invalidate(TextBounds)
        Else
            Throw New Exception("INTERNAL ERROR: Invalid Label Control Type")
        End If
    End Sub

    ''' <summary>
    ''' Builds the config path beside the executable from its directory, the assembly name and
    ''' ".config". An assembly named Foo in \Apps gives \Apps\Foo.config.
    ''' </summary>
    Private Function GetConfigFileName() As String
        Dim configFilePath As String

        ' // Get the logical path to the config file
        configFilePath = System.IO.Path.GetDirectoryName(GetConfigFileLocation()) & "\" & _
                   [Assembly].GetExecutingAssembly().GetName().Name & ".config"

        Return configFilePath
    End Function

    ''' <summary>
    ''' Sets the Value attribute of the first appSettings "add" entry whose Key matches, then
    ''' rewrites the file. Element and attribute names must match exactly. The file is saved even
    ''' when no key matched, and the result is then False. A missing file or missing element throws
    ''' to the caller.
    ''' </summary>
    Public Function UpdateConfigFile(ByVal Key As String, ByVal Value As String) As Boolean
        Dim ConfigFileName As String = GetConfigFileName()
        Dim ReturnValue As Boolean

        Dim xmlDoc As New System.Xml.XmlDocument()
        ' With no resolver, loading fetches no external DTDs or entities referenced by the file.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(ConfigFileName)

        Dim xNode As System.Xml.XmlNode

        For Each xNode In xmlDoc("Configuration")("appSettings")
            ' // If it's an "add" node 
            If xNode.Name = "add" Then
                ' // And if the key's what we're looking for 
                If xNode.Attributes.GetNamedItem("Key").Value = Key Then
                    ' // Set it
                    xNode.Attributes.GetNamedItem("Value").Value = Value
                    ReturnValue = True
                    Exit For
                End If
            End If
        Next

        xmlDoc.Save(ConfigFileName)

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Converts the executing assembly's CodeBase URI to a local file path. GetConfigFileName then
    ''' keeps only its directory.
    ''' </summary>
    Private Function GetConfigFileLocation() As String
        ' // Get the assembly that started the application
        Dim assem As [Assembly]
        assem = [Assembly].GetExecutingAssembly()

        ' // Here's the current folder of the app startup
        Dim configFilePath As String
        configFilePath = New Uri(assem.GetName().CodeBase).LocalPath

        Return configFilePath
    End Function

    ''' <summary>
    ''' Reads the config file, or the embedded app.config resource when no file exists, and copies
    ''' recognised keys into the module fields. Unknown keys are ignored. A non-numeric currency or
    ''' payment ID makes Integer.Parse throw out of the function.
    ''' </summary>
    Public Function LoadConfigFile() As Boolean
        Dim Result As Boolean = True
        Dim NeedReplacement As Boolean = True
        Dim FileVersion As String = "0.0"
        Dim NeedSave As Boolean = True
        Dim ConfigFile As XmlDocument = New XmlDocument
        Dim node As XmlNode
        Dim ConfigKey As String

        ConfigFile.XmlResolver = Nothing
        If Not System.IO.File.Exists(GetConfigFileName) Then
            Dim strm As System.IO.Stream = LoadResourceStream("app.config")
            ConfigFile.Load(strm)
            strm.Close()
        Else
            ConfigFile.Load(GetConfigFileName)
        End If

        ' Every entry is copied before the version is checked, so the module fields already hold
        ' the file's values even when the check below rejects the file.
        For Each node In ConfigFile("Configuration")("appSettings")
            If node.Name = "add" Then
                ConfigKey = node.Attributes.GetNamedItem("Key").Value

                If ConfigKey = "Version" Then
                    FileVersion = node.Attributes.GetNamedItem("Value").Value
                Else
                    If ConfigKey = "LicensedTo" Then
                        MyLicenseRegisteredTo = node.Attributes.GetNamedItem("Value").Value
                    Else
                        If ConfigKey = "LicenseKey" Then
                            MyLicenseKey = node.Attributes.GetNamedItem("Value").Value
                        Else
                            If ConfigKey = "UserName" Then
                                MyUserName = node.Attributes.GetNamedItem("Value").Value
                            Else
                                If ConfigKey = "Password" Then
                                    MyPassword = node.Attributes.GetNamedItem("Value").Value
                                Else
                                    If ConfigKey = "DefaultCurrencyTypeID" Then
                                        MyDefaultCurrencyTypeID = Integer.Parse(node.Attributes.GetNamedItem("Value").Value)
                                    Else
                                        If ConfigKey = "DefaultPaymentMethodID" Then
                                            MyDefaultPaymentMethodID = Integer.Parse(node.Attributes.GetNamedItem("Value").Value)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' A missing Version entry leaves FileVersion at "0.0". In that case the embedded default
        ' is loaded into the local document, but the fields set above are not read again. A
        ' Version that differs from MasterConfigVersion rejects the file with a message and
        ' returns False.
        If FileVersion = "0.0" Then
            If NeedReplacement Then
                Dim strm As System.IO.Stream = LoadResourceStream("app.config")
                ConfigFile.Load(strm)
                strm.Close()
                NeedSave = False
            End If
        Else
            If Not FileVersion = MasterConfigVersion Then
                MsgBox("ERROR: Cannot load configuration. Configuration file does not appear to be valid.", MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
                Return False
            End If
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Rewrites the config file from the module fields, replacing its contents. Only Version,
    ''' UserName, Password, DefaultPaymentMethodID and DefaultCurrencyTypeID are written, so a later
    ''' LoadConfigFile leaves the license fields unchanged.
    ''' </summary>
    Public Function SaveConfigFile() As Boolean
        ' A Nothing encoding makes XmlTextWriter write UTF-8 and omit the encoding attribute.
        Dim tw As New XmlTextWriter(GetConfigFileName, Nothing)
        With tw
            .Indentation = 4
            .IndentChar = " "
            .Formatting = System.Xml.Formatting.Indented
            .WriteStartDocument()

            .WriteComment("SmartPhone ExpenseReportWizard Bill")
            ' These element and attribute names are what LoadConfigFile and UpdateConfigFile look
            ' up, so they must keep this exact spelling.
            .WriteStartElement("Configuration")
            .WriteStartElement("appSettings")

            .WriteStartElement("add")
            .WriteAttributeString("Key", "Version")
            .WriteAttributeString("Value", MasterConfigVersion)
            .WriteEndElement()

            .WriteStartElement("add")
            .WriteAttributeString("Key", "UserName")
            .WriteAttributeString("Value", MyUserName)
            .WriteEndElement()

            .WriteStartElement("add")
            .WriteAttributeString("Key", "Password")
            .WriteAttributeString("Value", MyPassword)
            .WriteEndElement()

            .WriteStartElement("add")
            .WriteAttributeString("Key", "DefaultPaymentMethodID")
            .WriteAttributeString("Value", MyDefaultPaymentMethodID.ToString)
            .WriteEndElement()

            .WriteStartElement("add")
            .WriteAttributeString("Key", "DefaultCurrencyTypeID")
            .WriteAttributeString("Value", MyDefaultCurrencyTypeID.ToString)
            .WriteEndElement()

            .WriteEndElement()

        End With


        tw.Flush()
        tw.Close()

        Return True
    End Function

    ''' <summary>
    ''' Builds a Bitmap from an embedded resource named by a fixed namespace prefix plus imageName.
    ''' If the resource is missing or unreadable, a message is shown and the function ends without a
    ''' Return, so it yields Nothing.
    ''' </summary>
    Public Function LoadImage(ByVal imageName As String) As System.Drawing.Bitmap
        Try
            Dim img As New System.Drawing.Bitmap( _
            System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream( _
            "Fennovia.ExpenseReportWizard.ExpenseRecorder.SmartPhone." & imageName))

            Return img
        Catch ex As Exception
            MsgBox("Error Loading Resource: " & ex.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        End Try
    End Function

    ''' <summary>
    ''' Looks up the embedded resource named by the assembly name, a dot and the given name;
    ''' assembly Foo and "app.config" give "Foo.app.config". GetManifestResourceStream returns
    ''' Nothing when no such resource exists, and the function also yields Nothing after reporting
    ''' an exception. The caller must close the stream.
    ''' </summary>
    Public Function LoadResourceStream(ByVal EmbededResourceName As String) As System.IO.Stream
        Dim MyResource As System.IO.Stream
        Try
            Dim MyBaseName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
            MyResource = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(MyBaseName & "." & EmbededResourceName)

            Return MyResource
        Catch ex As Exception
            MsgBox("INTERNAL ERROR: There was a problem loading the resource: " & ex.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        End Try
    End Function

    ''' <summary>
    ''' Linear search that returns the first matching category's name, or "[UNKNOWN]" when no ID
    ''' matches or the list is empty.
    ''' </summary>
    Public Function GetExpenseCategoryNameByID(ByVal Id As Integer) As String
        Dim ExpenseCat As ExpenseCategoryInfo
        Dim ReturnValue As String = "[UNKNOWN]"
        For Each ExpenseCat In MyMasterExpenseCategories
            If ExpenseCat.ExpenseCategoryID = Id Then
                ReturnValue = ExpenseCat.ExpenseCategoryName
                Exit For
            End If
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same search, but it returns the category object itself, or Nothing when the ID is absent.
    ''' </summary>
    Public Function GetExpenseCategory(ByVal Id As Integer) As ExpenseCategoryInfo
        Dim ExpenseCat As ExpenseCategoryInfo
        Dim ReturnValue As ExpenseCategoryInfo = Nothing
        For Each ExpenseCat In MyMasterExpenseCategories
            If ExpenseCat.ExpenseCategoryID = Id Then
                ReturnValue = ExpenseCat
                Exit For
            End If
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns the ID of the first category whose name equals Name. With no match, the Integer
    ''' default 0 comes back, which looks the same as a real ID of 0.
    ''' </summary>
    Public Function GetExpenseCategoryIDByName(ByVal Name As String) As Integer
        Dim tempExpenseCategoryInfo As ExpenseCategoryInfo
        Dim ReturnValue As Integer
        For Each tempExpenseCategoryInfo In MyMasterExpenseCategories
            If tempExpenseCategoryInfo.ExpenseCategoryName = Name Then

                ReturnValue = tempExpenseCategoryInfo.ExpenseCategoryID
                Exit For
            End If
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Reads the Owner string under HKEY_CURRENT_USER\ControlPanel through CERegistry and drops
    ''' trailing null characters. It substitutes "SmartPhone User" when nothing is left.
    ''' </summary>
    Public Function GetOwnerName() As String
        Dim key As Integer
        Dim MyRegistry As New CERegistry
        key = CERegistry.OpenKey(CERegistry.RootKey.HKEY_CURRENT_USER, "ControlPanel")

        Dim ReturnValue As String = CERegistry.QueryValueString(key, "Owner").TrimEnd(ChrW(0))
        CERegistry.CloseKey(key)
        If Not ReturnValue = "" Then
            Return ReturnValue
        Else
            Return "SmartPhone User"
        End If
    End Function

    ''' <summary>
    ''' With no argument, the license is read from the registry key opened with CreateKey under
    ''' HKEY_LOCAL_MACHINE, and the registered name and key are copied into the module fields. An
    ''' empty RegisteredTo value makes the result False. A key passed in skips the registry. Either
    ''' way, the key must equal the fixed literal compared below for the result to stay True.
    ''' </summary>
    Public Function CheckLicense(Optional ByVal KeyToCheck As String = Nothing) As Boolean
        Dim KeyValue As Boolean
        KeyValue = True

        If KeyToCheck = Nothing Then
            ' load the key from the registry
            Dim MyRegistry As CERegistry
            MyRegistry = New CERegistry

            Dim MyDisposition As CERegistry.KeyDisposition
            MyDisposition = Nothing

            Dim key As Integer = CERegistry.CreateKey(CERegistry.RootKey.HKEY_LOCAL_MACHINE, "Software\Fennovia\ExpenseReportWizard\ExpenseRecorder", Nothing, MyDisposition)
            Dim MyRegisteredTo As String = CERegistry.QueryValueString(key, "RegisteredTo")
            If MyRegisteredTo = "" Then
                KeyValue = False
            Else
                ' Load the license information and do some basic validation
                KeyToCheck = CERegistry.QueryValueString(key, "LicenseKey")
                MyLicenseRegisteredTo = CERegistry.QueryValueString(key, "RegisteredTo")
                MyLicenseKey = KeyToCheck
            End If
            CERegistry.CloseKey(key)
        End If


        If KeyToCheck = Nothing And Not Len(KeyToCheck) = 19 Then
            KeyValue = False
        End If
        If Not KeyToCheck = "1234-1234-1234-1234" Then
            KeyValue = False
        End If
        Return KeyValue
    End Function

    ''' <summary>
    ''' Mirrors the native PROCESS_INFORMATION layout field by field, and sequential layout keeps
    ''' that order. Being a class, it is passed as a reference, so CreateProcess can fill it in.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class ProcessInfo
        Public hProcess As IntPtr
        Public hThread As IntPtr
        Public ProcessId As Int32
        Public ThreadId As Int32
    End Class

    ''' <summary>
    ''' Wrapper over the native CreateProcess that returns False when the native call returns 0.
    ''' With WaitFor it blocks until the process ends, closes both handles, and returns True only
    ''' for WAIT_OBJECT_0. Without WaitFor, handles are closed here only when the caller passed
    ''' Nothing. A caller that supplies its own ProcessInfo gets open handles back and must close
    ''' them.
    ''' </summary>
    Public Function CreateProcess(ByVal ExeName As String, ByVal CmdLine As String, ByVal pi As ProcessInfo, Optional ByVal WaitFor As Boolean = False) As Boolean
        ' -1 means INFINITE, so a WaitFor call blocks the calling thread until the child process
        ' exits.
        Dim wait As Integer = -1
        Dim createProcessResult As Integer

        Dim WAIT_OBJECT_0 As Integer = &H0
        Dim OwnsHandles As Boolean = pi Is Nothing
        If pi Is Nothing Then pi = New ProcessInfo

        ' We don't support the other parameters to create process
        ' We make sure that all values passed to the other parameter are Zero
        Dim si2(128) As [Byte]

        createProcessResult = CreateProcess(ExeName, CmdLine, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, si2, pi)
        If (0 = createProcessResult) Then
            Return False
        End If

        If WaitFor Then
            createProcessResult = WaitForSingleObject(pi.hProcess, wait)
            CloseHandle(pi.hThread)
            CloseHandle(pi.hProcess)
            If (WAIT_OBJECT_0 <> createProcessResult) Then
                ' The process handle was invalid or the wait did not end with the process being signalled
                Return False
            End If
        ElseIf OwnsHandles Then
            CloseHandle(pi.hThread)
            CloseHandle(pi.hProcess)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Pads only on the left. "Total" (5 characters) in width 12 gives (12 - 5) / 2 = 3.5, which VB
    ''' rounds to even on assignment, so 4 spaces; width 10 gives 2.5, so 2 spaces. A string at
    ''' least Width long comes back unchanged, and a Nothing string throws on .Length.
    ''' </summary>
    Public Function CenterString(ByVal StringToCenter As String, ByVal Width As Integer) As String
        Dim NumSpaces As Integer
        If Width <= StringToCenter.Length Then
            Return StringToCenter
        Else
            NumSpaces = ((Width - StringToCenter.Length) / 2)
            Return Space(NumSpaces) & StringToCenter
        End If
    End Function

    ''' <summary>
    ''' Sends the per-user expense data file as XML text to the web service's SubmitData with the
    ''' stored credentials, and returns the service's integer reply. The path is built from
    ''' GetAppPath and MyUserName, the same file SaveExpenseItemsFile writes.
    ''' </summary>
    Public Function SubmitData(ByVal LocalFilename As String) As Integer
        Try
            Dim MyReply As Integer
            Dim ws As New com.expensereportwizard.www.ExpenseRecorder
            Dim MyXMLDoc As New XmlDocument
            Dim ExpenseFileName As String
            ExpenseFileName = Project.GetAppPath & "\ExpenseReportWizard_" & Project.MyUserName & ".data"
            MyXMLDoc.XmlResolver = Nothing
            MyXMLDoc.Load(ExpenseFileName)

            MyReply = ws.SubmitData(MyUserName, MyPassword, MyXMLDoc.OuterXml)

            ws = Nothing

            Return MyReply
        Catch ex As Exception
            ' Most likely a connection error during upload
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            ' Any failure, including a missing or malformed data file, shows the exception and
            ' returns -1.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The directory containing the executing assembly; every data and settings file in this module
    ''' is placed there.
    ''' </summary>
    Public Function GetAppPath() As String
        Return System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath)
    End Function

    ' This call checks to see if we are connected to the internet
    Public Function IsInternetConnected() As Boolean
        ' The DEMO account with an empty password reports a connection without touching the
        ' network.
        If MyUserName.ToUpper = "DEMO" And MyPassword = "" Then
            Return True
        End If

        ' Perform a simple check to see if we're connected to the network
        Try
            Dim HttpWReq As HttpWebRequest = WebRequest.Create("http://www.sample-host.example")
            ' GetResponse throws a WebException for connection failures and error statuses, which
            ' is caught below. A response whose status is not OK falls out of the Try, and the
            ' function returns the Boolean default, False.
            Dim HttpWResp As HttpWebResponse = HttpWReq.GetResponse()
            HttpWReq.Timeout = 5

            ' // Clean up 
            HttpWReq.Abort()

            ' // If OK, we have network connectivity 
            If HttpWResp.StatusCode = HttpStatusCode.OK Then
                Return True
            End If
        Catch wex As WebException
            ' // Likely no connectivity 
            Return False
        Catch ex As Exception
            ' // Unknown error 
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the settings file beside the executable into the employee, the company and the lookup
    ''' lists. A missing or unparsable file returns False before anything is reset, so the previous
    ''' data stays. After that point every master list except the expense items is replaced, so a
    ''' later failure leaves them partly filled.
    ''' </summary>
    Public Function LoadSystemSettings() As Boolean
        Dim FileVersion As String = "0.0"
        Dim NeedReplacement As Boolean = True
        Dim NeedSave As Boolean = True
        Dim Result As Boolean = True

        Try
            Dim MySystemSettingsFilePath As String = Project.GetAppPath & "\" & Project.MySystemSettingsFileName
            Dim ConfigFile As XmlDocument = New XmlDocument
            Dim node As XmlNode

            If Not System.IO.File.Exists(MySystemSettingsFilePath) Then
                Return False
            End If

            ConfigFile.XmlResolver = Nothing
            Try
                ConfigFile.Load(MySystemSettingsFilePath)
            Catch ex As Exception
                Return False
            End Try

            MyMasterCompany = New CompanyInfo
            MyMasterEmployee = New EmployeeInfo
            MyMasterExpenseCategories = New ArrayList
            MyMasterProjects = New ArrayList
            MyMasterClients = New ArrayList
            MyMasterAttendees = New ArrayList
            MyMasterLocations = New ArrayList
            MyMasterCurrencyTypes = New ArrayList
            MyMasterPaymentMethods = New ArrayList

            If FileVersion = "0.0" Then
                If NeedReplacement Then
                    NeedSave = False
                End If
            Else
                If Not FileVersion = MasterConfigVersion Then
                    MsgBox("ERROR: Cannot load configuration. Configuration file does not appear to be valid.", MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
                    Return False
                End If
            End If

            ' Employee and Company are optional, and a missing element leaves the freshly created
            ' empty object. Inside a present element every child is required: a missing child
            ' makes node(...) return Nothing, and the InnerText access throws, ending the load
            ' with False.
            node = ConfigFile("ExpenseReportWizardSettings")("Employee")
            If Not node Is Nothing Then
                With MyMasterEmployee
                    .EmployeeID = CType(node("EmployeeID").InnerText, Integer)
                    .FirstName = node("FirstName").InnerText
                    .MiddleInitial = node("MiddleInitial").InnerText
                    .LastName = node("LastName").InnerText
                    .UserName = node("UserName").InnerText
                    .PhoneNumber = node("PhoneNumber").InnerText
                    .CurrencyTypeID = CType(node("CurrencyTypeID").InnerText, Integer)
                    ' The employee's currency becomes the default, overriding the value
                    ' LoadConfigFile read.
                    MyDefaultCurrencyTypeID = .CurrencyTypeID
                End With
            End If

            node = ConfigFile("ExpenseReportWizardSettings")("Company")
            If Not node Is Nothing Then
                With MyMasterCompany
                    .CompanyID = CType(node("CompanyID").InnerText, Integer)
                    .CompanyName = node("CompanyName").InnerText
                    .Street = node("Street").InnerText
                    .Unit = node("Unit").InnerText
                    .City = node("City").InnerText
                    .Region = node("Region").InnerText
                    .PostalCode = node("PostalCode").InnerText
                    .Country = node("Country").InnerText
                    .Telephone = node("Telephone").InnerText
                End With
            End If

            Dim ExpenseCat As ExpenseCategoryInfo
            ' Each list section is required: a missing element makes the indexer return Nothing,
            ' and For Each throws into the Catch below. Children with other names are skipped.
            ' CType applies VB conversions, so numeric text and "True"/"False" convert while other
            ' text throws.
            For Each node In ConfigFile("ExpenseReportWizardSettings")("ExpenseCategories")
                If node.Name = "ExpenseCategory" Then
                    ExpenseCat = New ExpenseCategoryInfo
                    ExpenseCat.ExpenseCategoryID = CType(node("ExpenseCategoryID").InnerText, Integer)
                    ExpenseCat.ExpenseCategoryName = node("ExpenseCategoryName").InnerText
                    ExpenseCat.OrderID = CType(node("OrderID").InnerText, Integer)
                    ExpenseCat.Calculated = CType(node("Calculated").InnerText, Boolean)
                    ExpenseCat.Rate = CType(node("Rate").InnerText, Decimal)

                    MyMasterExpenseCategories.Add(ExpenseCat)
                End If
            Next

            Dim ProjectItem As ProjectInfo
            For Each node In ConfigFile("ExpenseReportWizardSettings")("Projects")
                If node.Name = "Project" Then
                    ProjectItem = New ProjectInfo
                    ProjectItem.ProjectID = CType(node("ProjectID").InnerText, Integer)
                    ProjectItem.ProjectName = node("ProjectName").InnerText
                    ProjectItem.CostCenterID = CType(node("CostCenterID").InnerText, Integer)
                    MyMasterProjects.Add(ProjectItem)
                End If
            Next

            Dim ClientItem As ClientsInfo
            For Each node In ConfigFile("ExpenseReportWizardSettings")("Clients")
                If node.Name = "Client" Then
                    ClientItem = New ClientsInfo
                    ClientItem.ClientID = CType(node("ClientID").InnerText, Integer)
                    ClientItem.ClientName = node("ClientName").InnerText
                    ClientItem.Street = node("Street").InnerText
                    ClientItem.City = node("City").InnerText
                    ClientItem.Region = node("Region").InnerText
                    ClientItem.PostalCode = node("PostalCode").InnerText
                    ClientItem.Country = node("Country").InnerText
                    ClientItem.Unit = node("Unit").InnerText
                    ClientItem.Telephone = node("Telephone").InnerText
                    ClientItem.ClientContact = node("ClientContact").InnerText
                    MyMasterClients.Add(ClientItem)
                End If
            Next

            Dim AttendeesItem As AttendeesInfo
            ' Attendees and locations carry only their IDs from this file.
            For Each node In ConfigFile("ExpenseReportWizardSettings")("Attendees")
                If node.Name = "Attendee" Then
                    AttendeesItem = New AttendeesInfo
                    AttendeesItem.AttendeeID = CType(node("AttendeeID").InnerText, Integer)
                    MyMasterAttendees.Add(AttendeesItem)
                End If
            Next

            Dim LocationsItem As LocationInfo
            For Each node In ConfigFile("ExpenseReportWizardSettings")("Locations")
                If node.Name = "Location" Then
                    LocationsItem = New LocationInfo
                    LocationsItem.LocationID = CType(node("LocationID").InnerText, Integer)
                    MyMasterLocations.Add(LocationsItem)
                End If
            Next

            Dim CurrencyTypesItem As CurrencyTypesInfo
            For Each node In ConfigFile("ExpenseReportWizardSettings")("CurrencyTypes")
                If node.Name = "CurrencyType" Then
                    CurrencyTypesItem = New CurrencyTypesInfo
                    CurrencyTypesItem.CurrencyTypeID = CType(node("CurrencyTypeID").InnerText, Integer)
                    CurrencyTypesItem.Abbreviation = node("Abbreviation").InnerText
                    CurrencyTypesItem.Denomination = node("Denomination").InnerText
                    MyMasterCurrencyTypes.Add(CurrencyTypesItem)
                End If
            Next

            Dim PaymentMethodItem As ExpenseItemPaymentMethodsInfo
            For Each node In ConfigFile("ExpenseReportWizardSettings")("PaymentMethods")
                If node.Name = "PaymentMethod" Then
                    PaymentMethodItem = New ExpenseItemPaymentMethodsInfo
                    PaymentMethodItem.PaymentMethodID = CType(node("PaymentMethodID").InnerText, Integer)
                    PaymentMethodItem.Name = node("Name").InnerText
                    PaymentMethodItem.OrderID = CType(node("OrderID").InnerText, Integer)
                    PaymentMethodItem.Description = node("Description").InnerText
                    MyMasterPaymentMethods.Add(PaymentMethodItem)
                End If
            Next

        Catch ex As Exception
            ' Errors go only to the debug output. The caller sees False, and the lists keep
            ' whatever was added before the failure.
            Debug.WriteLine(ex.ToString)
            Result = False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Fetches settings XML, parses it to make sure it is well formed, and saves it to localFile.
    ''' In demo mode the embedded settings resource is used instead of the web service. Any
    ''' exception returns False without a message.
    ''' </summary>
    Public Function GetSettings(ByVal localFile As String, ByVal MySection As Integer) As Boolean
        Try
            Dim ws As New com.expensereportwizard.www.ExpenseRecorder
            Dim ReturnXML As String = ""

            If MyUserName.ToUpper = "DEMO" And MyPassword = "" Then
                Dim MyResource As System.IO.Stream
                Dim MyStreamReader As System.IO.StreamReader
                MyResource = LoadResourceStream(MySystemSettingsFileName)
                If Not MyResource Is Nothing Then
                    MyStreamReader = New System.IO.StreamReader(MyResource)
                    ReturnXML = MyStreamReader.ReadToEnd
                    MyStreamReader.Close()
                End If
            Else
                ReturnXML = ws.GetSettings(MyUserName, MyPassword, MySection)
            End If

            ' The service reports failures as text starting with "ERROR:", which is shown to the
            ' user unchanged.
            If ReturnXML.StartsWith("ERROR:") Then
                MsgBox(ReturnXML)
                Return False
            End If

            Dim newDoc As New XmlDocument
            newDoc.XmlResolver = Nothing
            ' If the demo resource is missing, ReturnXML stays "" and LoadXml throws, so the
            ' function returns False.
            newDoc.LoadXml(ReturnXML)
            ' Save replaces any existing file at localFile.
            newDoc.Save(localFile)

            Return True
        Catch ex As Exception
            ' Most likely a connection error during download
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the per-user expense data file into MyMasterExpenseItems. The list is replaced before
    ''' the existence check, so a missing file leaves it empty and returns False. A malformed file,
    ''' or a required field that fails to parse, shows a message and returns False, keeping the
    ''' items read so far.
    ''' </summary>
    Public Function LoadExpenseItemsFile() As Boolean
        Dim Result As Boolean = True

        Dim FileVersion As String = "0.0"
        Dim NeedReplacement As Boolean = True

        Dim ExpenseFileName As String
        ExpenseFileName = Project.GetAppPath & "\ExpenseReportWizard_" & Project.MyUserName & ".data"

        Dim ConfigFile As XmlDocument = New XmlDocument

        Try

            ' A data file without a user suffix is moved to this user's file name, but only when
            ' the user has no file yet; otherwise it is left alone.
            If System.IO.File.Exists(Project.GetAppPath & "\ExpenseReportWizard.data") AndAlso Not System.IO.File.Exists(ExpenseFileName) Then
                System.IO.File.Copy(Project.GetAppPath & "\ExpenseReportWizard.data", ExpenseFileName)
                System.IO.File.Delete(Project.GetAppPath & "\ExpenseReportWizard.data")
            End If

            If NeedReplacement Then
                MyMasterExpenseItems = New ArrayList
            End If

            If Not System.IO.File.Exists(ExpenseFileName) Then
                Return False
            End If


            Dim node As XmlNode
            Dim ExpenseInfo As ExpenseItemsInfo
            Dim myFI As New FileInfo(ExpenseFileName)


            ConfigFile.XmlResolver = Nothing
            ConfigFile.Load(myFI.FullName)

            For Each node In ConfigFile("ExpenseReportWizardExpenseItems")("ExpenseItems")
                If node.Name = "ExpenseItem" Then
                    ExpenseInfo = New ExpenseItemsInfo
                    With ExpenseInfo
                        ' These fields are required, and Parse and CType throw on missing or
                        ' malformed values. Dates and amounts are parsed with the current culture,
                        ' matching how SaveExpenseItemsFile formats them, so a file written under
                        ' a different culture may fail to load.
                        .ExpenseReportID = CType(node("ExpenseReportID").InnerText, Integer)
                        .ExpenseReportItemID = CType(node("ExpenseReportItemID").InnerText, Integer)
                        .ExpenseCategoryID = CType(node("ExpenseCategoryID").InnerText, Integer)
                        .CreateDate = Date.Parse(node("CreateDate").InnerText)
                        .Amount = Decimal.Parse(node("Amount").InnerText)
                        .Description = node("Description").InnerText
                        .ReceiptProvidedInd = Boolean.Parse(node("ReceiptProvidedInd").InnerText)
                        .RecieptSerialNumber = node("RecieptSerialNumber").InnerText
                        .ExpenseItemSourceID = CType(node("ExpenseItemSourceID").InnerText, Integer)
                        .ClientID = CType(node("ClientID").InnerText, Integer)
                        .ProjectID = CType(node("ProjectID").InnerText, Integer)
                        .LastModifiedDate = Date.Parse(node("LastModifiedDate").InnerText)
                        .LastModifiedByID = CType(node("LastModifiedByID").InnerText, Integer)
                        .TransactionDate = Date.Parse(node("TransactionDate").InnerText)
                        .CurrencyTypeID = CType(node("CurrencyTypeID").InnerText, Integer)
                        .PaymentMethodID = CType(node("PaymentMethodID").InnerText, Integer)
                        .BusinessReason = node("BusinessReason").InnerText
                        .ApprovalDate = Date.Parse(node("ApprovalDate").InnerText)
                        .ApprovalStatusID = CType(node("ApprovalStatusID").InnerText, Integer)
                        .ApprovedByID = CType(node("ApprovedByID").InnerText, Integer)
                        ' Optional fields are read in order, and the first missing or unparsable
                        ' one stops the rest, which keep their defaults. For example, with no
                        ' VendorName element, VendorName, Location, Attendees, Billable and
                        ' LocationID stay unset, while ReviewFlag and the Calc values are kept.
                        ' Val returns 0 for non-numeric text instead of throwing.
                        Try
                            .ReviewFlag = CType(node("ReviewFlag").InnerText, Boolean)
                            .CalcRate = Val(node("CalcRate").InnerText)
                            .CalcUnits = Val(node("CalcUnits").InnerText)
                            .CalcStart = Val(node("CalcStart").InnerText)
                            .CalcEnd = Val(node("CalcEnd").InnerText)
                            .VendorName = node("VendorName").InnerText
                            .Location = node("Location").InnerText
                            .Attendees = node("Attendees").InnerText
                            .Billable = node("Billable").InnerText
                            .LocationID = CType(node("LocationID").InnerText, Integer)
                        Catch ex As Exception
                            ' We expect anything from nodes not being there to version item mismatches
                        End Try

                    End With
                    ' The item is added even when the optional block stopped early.
                    MyMasterExpenseItems.Add(ExpenseInfo)
                End If
            Next

        Catch ex As Exception
            MsgBox("ERROR: Expense Items Data File does not appear to be valid.", MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            Return False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Overwrites the per-user data file with every item in MyMasterExpenseItems. The loader finds
    ''' children by name, so the element order here need not match its order. On failure a message
    ''' is shown and False is returned.
    ''' </summary>
    Public Function SaveExpenseItemsFile() As Boolean
        Dim ReturnValue As Boolean
        Try

            Dim assem As [Assembly]
            assem = [Assembly].GetExecutingAssembly()


            Dim SaveToFile As String
            SaveToFile = Project.GetAppPath & "\ExpenseReportWizard_" & Project.MyUserName & ".data"

            Dim myFI As New FileInfo(SaveToFile)
            Dim writer As New XmlTextWriter(myFI.FullName, Nothing)


            Dim item As ExpenseItemsInfo
            With writer

                .Formatting = System.Xml.Formatting.Indented
                .Indentation = 4
                .IndentChar = " "

                ' Write the Header
                .WriteStartDocument()


                .WriteStartElement("ExpenseReportWizardExpenseItems")
                .WriteAttributeString("VersionMajor", "1")
                .WriteAttributeString("VersionMinor", "0")
                ' Declares the default namespace on the root. LoadExpenseItemsFile still finds
                ' these elements by their unprefixed names.
                .WriteAttributeString("xmlns", "http://tempuri.org/ExpenseReportWizardExpenseItems.xsd")
                .WriteStartElement("ExpenseItems")
                ' Records the current culture name, which the dates and amounts below are
                ' formatted with. The loader does not read this attribute back.
                .WriteAttributeString("Region", "", System.Globalization.CultureInfo.CurrentCulture.Name)

                ' A Nothing list still produces a valid file with an empty ExpenseItems element.
                If Not MyMasterExpenseItems Is Nothing Then
                    For Each item In MyMasterExpenseItems
                        .WriteStartElement("ExpenseItem")
                        .WriteElementString("ExpenseReportItemID", item.ExpenseReportItemID.ToString)
                        .WriteElementString("ExpenseReportID", item.ExpenseReportID.ToString)
                        .WriteElementString("ExpenseCategoryID", item.ExpenseCategoryID.ToString)
                        .WriteElementString("ReceiptProvidedInd", item.ReceiptProvidedInd.ToString)
                        ' Amounts and dates use current-culture ToString, so the file has to be
                        ' read back under the same culture for Parse to accept them.
                        .WriteElementString("Amount", item.Amount.ToString)
                        .WriteElementString("Description", item.Description)
                        .WriteElementString("CreateDate", item.CreateDate.ToString())
                        .WriteElementString("ApprovalStatusID", item.ApprovalStatusID.ToString)
                        .WriteElementString("ApprovedByID", item.ApprovedByID.ToString)
                        .WriteElementString("LastModifiedDate", item.LastModifiedDate.ToString)
                        .WriteElementString("LastModifiedByID", item.LastModifiedByID.ToString)
                        .WriteElementString("ExpenseItemSourceID", item.ExpenseItemSourceID.ToString)
                        .WriteElementString("RecieptSerialNumber", item.RecieptSerialNumber)
                        .WriteElementString("TransactionDate", item.TransactionDate.ToString)
                        .WriteElementString("ApprovalDate", item.ApprovalDate.ToString)
                        .WriteElementString("Billable", item.Billable.ToString)
                        .WriteElementString("CurrencyTypeID", item.CurrencyTypeID.ToString)
                        .WriteElementString("PaymentMethodID", item.PaymentMethodID.ToString)
                        .WriteElementString("BusinessReason", item.BusinessReason)
                        .WriteElementString("LocationID", item.LocationID.ToString)
                        .WriteElementString("ClientID", item.ClientID.ToString)
                        .WriteElementString("ProjectID", item.ProjectID.ToString)
                        .WriteElementString("ReviewFlag", item.ReviewFlag.ToString)
                        .WriteElementString("CalcRate", item.CalcRate.ToString)
                        .WriteElementString("CalcUnits", item.CalcUnits.ToString)
                        .WriteElementString("CalcStart", item.CalcStart.ToString)
                        .WriteElementString("CalcEnd", item.CalcEnd.ToString)
                        .WriteElementString("VendorName", item.VendorName)
                        .WriteElementString("Location", item.Location)
                        .WriteElementString("Attendees", item.Attendees)
                        .WriteEndElement() '</ExpenseItem>
                    Next
                End If
                .WriteEndElement() '</ExpenseItems>

                .WriteEndElement() '</ExpenseReportWizardExpenseItems>

            End With

            writer.Flush()
            writer.Close()

            ' Reached only after Close succeeds, so True means the whole file was written.
            ReturnValue = True

        Catch ex As Exception
            MsgBox("ERROR: There was a problem saving the data file. " & ex.ToString, MsgBoxStyle.OkOnly, "SmartPhone Expense Recorder")
            Return False
        End Try
        Return ReturnValue
    End Function
End Module
