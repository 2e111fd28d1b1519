Imports JalvaNex

''' <summary>The utility library's jobs, through its own classes as a caller uses them.</summary>
Public Class JalvaNexTests
    ''' <summary>
    ''' Fixture directory under StartupPath. Every test path built with InDir lands here, so the
    ''' constructor's wipe covers all files these tests write.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(StartupPath, "jalvanex")

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test. Deleting and recreating the
    ''' directory here means no test sees files left by an earlier one.
    ''' </summary>
    Public Sub New()
        If Directory.Exists(_Dir) Then Directory.Delete(_Dir, True)
        Directory.CreateDirectory(_Dir)
    End Sub

    Private Function InDir(ByVal pName As String) As String
        Return Path.Combine(_Dir, pName)
    End Function

    ''' <summary>
    ''' Writing the same key twice must leave the last value. A second XmlIni on the same path must
    ''' read it back, so WrtXml has to reach the file. A section never written reads back as an
    ''' empty string rather than failing.
    ''' </summary>
    <Fact> Public Sub XmlIniWritesAndReadsSettings()
        Dim lIni As New Xml.XmlIni With {.XmlPath = InDir("App.Conf")}
        lIni.WrtXml("App", "conf", "Volume", "50")
        lIni.WrtXml("App", "conf", "Volume", "60")
        Dim lAgain As New Xml.XmlIni With {.XmlPath = InDir("App.Conf")}
        Assert.Equal("60", lAgain.ReadXml("conf", "Volume"))
        Assert.Equal("", lAgain.ReadXml("other", "Volume"))
    End Sub

    ''' <summary>
    ''' AddOrEdit with an RID that already exists edits that record instead of adding a third one.
    ''' UpdateRecord is called once at the end, and a fresh XmlDao on the same file must still see
    ''' all three edits.
    ''' </summary>
    <Fact> Public Sub XmlDaoAddsFindsAndUpdatesRecords()
        Dim lDao As New Xml.XmlDao
        lDao.XmlPath = InDir("Store.xml")
        lDao.RootName = "doc"
        lDao.TableName = "Item"
        lDao.AddOrEdit("1") : lDao.Fields("Name") = "apple"
        lDao.AddOrEdit("2") : lDao.Fields("Name") = "pear"
        lDao.AddOrEdit("1") : lDao.Fields("Name") = "plum"
        lDao.UpdateRecord()
        Dim lRead As New Xml.XmlDao
        lRead.XmlPath = InDir("Store.xml")
        lRead.RootName = "doc"
        lRead.TableName = "Item"
        ' FindRecord both reports whether the RID exists and leaves Fields pointing at the match.
        ' That is why Fields("Name") reads "plum" straight after it.
        Assert.True(lRead.FindRecord("1"))
        Assert.Equal("plum", lRead.Fields("Name"))
        Assert.False(lRead.FindRecord("3"))
        ' OpenTable rewinds before the MoveNext loop. The expected order {"2pear", "1plum"} shows
        ' that editing record 1 placed it after record 2 rather than keeping its first position.
        ' After the last record MoveNext returns False and EOF is True.
        lRead.OpenTable()
        Dim lNames As New List(Of String)
        Do While lRead.MoveNext
            lNames.Add(lRead.Record_Attributes("RID") & lRead.Fields("Name"))
        Loop
        Assert.Equal({"2pear", "1plum"}, lNames)
        Assert.True(lRead.EOF)
        ' A field picked by its attribute is set even when it is not the record's last one.
        lDao.AddOrEdit("3")
        ' The three-argument Fields selects the Tag element whose lang attribute equals the given
        ' value. The third write therefore replaces "hello" in the en element, which comes first,
        ' and GetFieldsArray returns {"hi", "konnichiwa"} in document order.
        lDao.Fields("Tag", "lang", "en") = "hello"
        lDao.Fields("Tag", "lang", "ja") = "konnichiwa"
        lDao.Fields("Tag", "lang", "en") = "hi"
        Assert.Equal({"hi", "konnichiwa"}, CType(lDao.GetFieldsArray("Tag"), Object()))
        ' A field name the record lacks yields Nothing, not an empty array.
        Assert.Null(lDao.GetFieldsArray("Missing"))
    End Sub

    ''' <summary>
    ''' A DataTable is written to XML, then read back as a DataView. Row order survives, so index 1
    ''' is "pear". Price is compared through ToString, so the check holds whether the column returns
    ''' typed or as text.
    ''' </summary>
    <Fact> Public Sub DataTableGoesToXmlAndBackToADataView()
        Dim lTable As New DataTable("Fruit")
        lTable.Columns.Add("Name") : lTable.Columns.Add("Price", GetType(Integer))
        lTable.Rows.Add("apple", 120) : lTable.Rows.Add("pear", 90)
        Call New Xml.XmlFromDataTable().WrtXml(lTable, InDir("fruit.xml"))
        Dim lView As DataView = New Dao.DataViewFromXml(InDir("fruit.xml")).GetDataView
        Assert.Equal(2, lView.Count)
        Assert.Equal("pear", lView(1)("Name"))
        Assert.Equal("90", lView(1)("Price").ToString)
    End Sub

    ''' <summary>
    ''' The header line holds a space, parentheses and a name starting with a digit, and
    ''' GetDataTable does not count it as a row. ExportTabText writes the header plus only the rows
    ''' that match a DataTable filter expression. The brackets in "[2nd]" are needed because the
    ''' column name starts with a digit.
    ''' </summary>
    <Fact> Public Sub TabTextRoundTripsWithColumnRenames()
        Dim lTab As New Dao.DataTableForTabText
        File.WriteAllText(InDir("in.txt"), "Name (JP)" & vbTab & "2nd" & vbCrLf & "apple" & vbTab & "1" & vbCrLf & "pear" & vbTab & "2" & vbCrLf)
        lTab.GetDataTable("Fruit", InDir("in.txt"))
        Assert.Equal(2, lTab.DataTable.Rows.Count)
        lTab.ExportTabText(InDir("out.txt"), "[2nd] = '2'")
        Assert.Equal("Name (JP)" & vbTab & "2nd" & vbCrLf & "pear" & vbTab & "2" & vbCrLf, File.ReadAllText(InDir("out.txt")))
        ' ImportTabText matches file headers to columns whose names replace each space and
        ' parenthesis with "_" and prefix a leading digit with "_". So "Name (JP)" maps to
        ' "Name__JP_" and "2nd" to "_2nd". The typed column turns the text "2" into the Integer 2,
        ' and the call returns the number of rows read.
        Dim lRenamed As New Dao.DataTableForTabText With {.DataTable = New DataTable("Fruit")}
        lRenamed.DataTable.Columns.Add("Name__JP_") : lRenamed.DataTable.Columns.Add("_2nd", GetType(Integer))
        Assert.Equal(2, lRenamed.ImportTabText(InDir("in.txt")))
        Assert.Equal(2, lRenamed.DataTable.Rows(1)("_2nd"))
    End Sub

    ''' <summary>
    ''' Plain class with public fields. It is used by the serializer, template and SortCus tests,
    ''' which all reach Name and Count by name.
    ''' </summary>
    Public Class Sample
        Public Name As String
        Public Count As Integer
    End Class

    ''' <summary>
    ''' Four round trips: an XML file, an XML string, a binary file and a byte array. The ArrayList
    ''' mixes a string and a boxed Integer, and both come back at their indexes. IsError must still
    ''' be False after all of them.
    ''' </summary>
    <Fact> Public Sub SerializeRoundTripsAsXmlStringAndBytes()
        Dim s As New Serial.Serialize
        Dim lSample As New Sample With {.Name = "a", .Count = 3}
        s.Serialize(lSample, InDir("sample.xml"))
        Assert.Equal(3, s.DeSerialize(Of Sample)(InDir("sample.xml")).Count)
        Assert.Equal("a", s.DeSerializeString(Of Sample)(s.SerializeString(lSample)).Name)
        Dim lList As New ArrayList From {"x", 2}
        s.SerializeBinary(lList, InDir("list.bin"))
        Assert.Equal(2, s.DeSerializeBinary(Of ArrayList)(InDir("list.bin"))(1))
        Assert.Equal("x", s.DeSerializeByte(Of ArrayList)(s.SerializeByte(lList))(0))
        Assert.False(s.IsError)
    End Sub

    <Fact> Public Sub MyExceptionShowsItsDialogOrWritesTheTextFile()
        ' With no config file present, constructing MyException shows its dialog. The text
        ' Answering collects from it must contain the message.
        Dim lSeen As String = Answering(Sub(f) f.Close(), Sub() Call New ExceptionCus.MyException("Disk full").ToString())
        Assert.Contains("Disk full", lSeen)
        Dim lCurrent As String = Environment.CurrentDirectory
        Try
            ' The config and the error text file are looked up in the current directory. The
            ' Finally block puts it back so later tests keep their own directory.
            Environment.CurrentDirectory = _Dir
            File.WriteAllText(InDir("HisK2Lib.Config"), "<r><MyExceptionUI><ShowDialog>False</ShowDialog><WriteErrorMsgText>True</WriteErrorMsgText></MyExceptionUI></r>")
            ' With ShowDialog False and WriteErrorMsgText True, the inner exception's message is
            ' written to the text file and no dialog needs answering. The first argument is left
            ' out, so only the inner exception carries text.
            Dim e2 As New ExceptionCus.MyException(, New InvalidOperationException("bad state"))
            Assert.Contains("bad state", File.ReadAllText(InDir("HisK2Lib.MyExceptionUI.txt")))
            ' A malformed config keeps the defaults (dialog shown) and its error reaches the debug file.
            File.WriteAllText(InDir("HisK2Lib.Config"), "<r><MyExceptionUI><ShowDialog>maybe</ShowDialog></MyExceptionUI></r>")
            ' The debug file is deleted first, so the check that follows sees only this run's
            ' error. "maybe" cannot be read as a Boolean, and the quoted value must appear in that
            ' file.
            File.Delete(Path.Combine(Path.GetTempPath, "HisK2Lib.MyExceptionUI.debug.txt"))
            Assert.Contains("Disk full", Answering(Sub(f) f.Close(), Sub() Call New ExceptionCus.MyException("Disk full").ToString()))
            Assert.Contains("""maybe""", File.ReadAllText(Path.Combine(Path.GetTempPath, "HisK2Lib.MyExceptionUI.debug.txt")))
        Finally
            Environment.CurrentDirectory = lCurrent
        End Try
        ' The dialog's table may hold typed columns.
        Dim lTable As New DataTable
        ' A typed Date column with a default value. Giving the table to fErrorMsg must leave the
        ' row's value unchanged.
        lTable.Columns.Add("When", GetType(Date)).DefaultValue = #1/2/2026#
        lTable.Rows.Add(lTable.NewRow)
        Using lForm As New fErrorMsg With {.DataTable = lTable}
            Assert.Equal(#1/2/2026#, lTable.Rows(0)(0))
        End Using
    End Sub

    <Fact> Public Sub DataSetActReportsAServerItCannotReach()
        Dim lAct As Dao.DataSetAct = Nothing
        ' Port 1 on the loopback address with a three-second timeout makes the connection fail
        ' quickly. The constructor then both sets IsError and shows a dialog whose text begins
        ' with "ErrorMessage|".
        Dim lSeen As String = Answering(Sub(f) f.Close(), Sub() lAct = New Dao.DataSetAct("Data Source=127.0.0.1,1;Connect Timeout=3;User ID=u;Password=p", "Songs"))
        Assert.True(lAct.IsError)
        Assert.StartsWith("ErrorMessage|", lSeen)
    End Sub

    <Fact> Public Sub FileHelpersWriteReadAndList()
        Dim f As New FileDirectry.File
        ' WriteFile appends by default: "a,b" followed by ",c" gives "a,b,c". Trim drops any line
        ' ending before the comparison.
        f.WriteFile("a,b", InDir("x.csv"))
        f.WriteFile(",c", InDir("x.csv"))
        Assert.Equal("a,b,c", f.ReadFile(InDir("x.csv")).Trim)
        Assert.Equal({"a", "b", "c"}, f.SetCsvArray(f.ReadFile(InDir("x.csv")).Trim).Cast(Of String))
        File.WriteAllText(InDir("keep.txt"), "keep")
        ' Given SeekOrigin.Current on an existing file, WriteFile must leave the file's text as it
        ' was.
        Quietly(Sub() f.WriteFile("x", InDir("keep.txt"), IO.SeekOrigin.Current))
        Assert.Equal("keep", File.ReadAllText(InDir("keep.txt")))
        Dim lFiles As New ArrayList
        ' Only x.csv matches the pattern, since the other files are .txt. The count is therefore
        ' exactly 1.
        f.GetAllFiles(_Dir, "*.csv", lFiles)
        Assert.Equal(1, lFiles.Count)
        f.CreateCleanDirectory(InDir("sub"))
        Assert.Empty(Directory.GetFiles(InDir("sub")))
    End Sub

    ''' <summary>
    ''' Writing the same section and key twice overwrites the line instead of adding one: only one
    ''' line starts with "Name=". A missing key reads as "--Error--", not as an empty string.
    ''' </summary>
    <Fact> Public Sub IniFileWritesAndReadsKeys()
        Dim lIni As New FileDirectry.IniFile
        lIni.IniWrt("Main", "Name", "Pocket", InDir("app.ini"))
        lIni.IniWrt("Main", "Name", "Recorder", InDir("app.ini"))
        Assert.Equal("Recorder", lIni.IniRed("Main", "Name", InDir("app.ini")))
        Assert.Equal("--Error--", lIni.IniRed("Main", "Missing", InDir("app.ini")))
        Assert.Equal(1, File.ReadAllLines(InDir("app.ini")).Count(Function(l) l.StartsWith("Name=")))
    End Sub

    ''' <summary>
    ''' A second WrtStorage to the same name replaces the first value. After DeleteStorage, reading
    ''' that name throws instead of returning an empty value.
    ''' </summary>
    <Fact> Public Sub StorageKeepsAValuePerUser()
        Dim lStorage As New FileDirectry.Storage
        lStorage.WrtStorage("test.txt", "Moon River,108,G")
        lStorage.WrtStorage("test.txt", "Sakura,72,C")
        Assert.Equal("Sakura,72,C", lStorage.ReadStorage("test.txt"))
        lStorage.DeleteStorage("test.txt")
        Assert.ThrowsAny(Of Exception)(Function() lStorage.ReadStorage("test.txt"))
    End Sub

    <Fact> Public Sub EncrptRoundTrips()
        ' Non-ASCII text must survive the round trip with the same key, and the encrypted form
        ' must differ from the input.
        Dim lSecret As String = Encrpt.EncryptString("歌を録る", "a long key 2024")
        Assert.NotEqual("歌を録る", lSecret)
        Assert.Equal("歌を録る", Encrpt.DecryptString(lSecret, "a long key 2024"))
    End Sub

    <Fact> Public Sub StringTemplateFillsValuesLoopsAndConditions()
        ' The group file declares a template "page" with three attributes between "<<" and ">>".
        ' The expected output shows that the loop-tag lines disappear and each row keeps its line
        ' ending. The $if$ line, being last, adds no line break. Because show is "off", the else
        ' branch gives "hidden".
        File.WriteAllText(InDir("t.stg"), "page(title, items, show)<<" & vbCrLf & "<h1>$title$</h1>" & vbCrLf & "<$items>" & vbCrLf & "<li>$items.Name$</li>" & vbCrLf & "</$items>" & vbCrLf & "$if($show$ = on)$shown$else$hidden$endif$" & vbCrLf & ">>" & vbCrLf)
        Dim lGroup As New StringTemplate.StringTemplateGroup(InDir("t.stg"), System.Text.Encoding.UTF8)
        Dim lPage As StringTemplate.StringTemplate = lGroup.GetInstanceOf("page")
        lPage.SetAttribute("title", "Fruit")
        Dim lItems As New Dao.ListCus(Of Sample) From {New Sample With {.Name = "apple"}, New Sample With {.Name = "pear"}}
        lPage.SetAttribute("items", lItems)
        lPage.SetAttribute("show", "off")
        Assert.Equal("<h1>Fruit</h1>" & vbCrLf & "<li>apple</li>" & vbCrLf & "<li>pear</li>" & vbCrLf & "hidden", lPage.ToString)
        Assert.False(lPage.IsError)
    End Sub

    ''' <summary>
    ''' A row type with a side effect. The loop test checks Calls stays at zero, proving that
    ''' filling $r.Name$ reads that property without invoking other members such as Touch.
    ''' </summary>
    Public Class Row
        ''' <summary>
        ''' Shared, so it is reset to zero before the loop test counts calls.
        ''' </summary>
        Public Shared Calls As Integer
        Public Property Name As String
        Public Function Touch() As String
            Calls += 1
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Has a default indexer next to Name and Count. "n 3" shows $o.Name$ and $o.Count$ resolve to
    ''' the named property and field, not to Item.
    ''' </summary>
    Public Class Indexed
        Default Public ReadOnly Property Item(ByVal pIndex As Integer) As String
            Get
                Return ""
            End Get
        End Property
        Public Property Name As String = "n"
        Public Count As Integer = 3
    End Class

    ''' <summary>A template of one object name, filled with pValues in turn; the text, with "!" before it on IsError.</summary>
    Private Shared Function Render(ByVal pLines As String, ByVal pName As String, ParamArray pValues As Object()) As String
        ' The comma-separated names become TemlObjName, and the i-th value is set on the i-th
        ' name. For "x,y" with "0", "2", x gets "0" and y gets "2".
        Dim lTemplate As New StringTemplate.StringTemplate With {.TemplateLines = pLines, .TemlObjName = pName.Split(","c)}
        For i As Integer = 0 To pValues.Length - 1
            lTemplate.SetAttribute(pName.Split(","c)(i), pValues(i))
        Next
        Dim lText As String = Nothing
        ' A template that loops for ever fails here instead of hanging the run.
        Assert.True(Task.Run(Sub() lText = lTemplate.ToString).Wait(5000))
        Return If(lTemplate.IsError, "!", "") & lText
    End Function

    <Fact> Public Sub StringTemplateLoopsFillEveryKindOfRow()
        ' Each ArrayList row renders its line with its CRLF, giving "a;", CRLF, "b;", CRLF.
        Assert.Equal("a;" & vbCrLf & "b;" & vbCrLf, Render("<$r>" & vbCrLf & "$r$;" & vbCrLf & "</$r>", "r", New ArrayList From {"a", "b"}))
        ' CObj passes the empty String() as one value instead of spreading it over the ParamArray.
        ' With no rows the loop and its lines vanish, leaving "end".
        Assert.Equal("end", Render("<$r>" & vbCrLf & "$r$;" & vbCrLf & "</$r>" & vbCrLf & "end", "r", CObj(New String() {})))
        Dim lEmpty As New DataTable : lEmpty.Columns.Add("x")
        ' A DataTable with columns but no rows behaves like the empty array.
        Assert.Equal("end", Render("<$r>" & vbCrLf & "$r.x$;" & vbCrLf & "</$r>" & vbCrLf & "end", "r", lEmpty))
        ' A ":csv" loop joins its rows on one line with commas and ends with CRLF. The $if$ is
        ' evaluated per row, so only "a" becomes "A".
        Assert.Equal("A,b,c" & vbCrLf, Render("<$r:csv>$if($r$ = a)$A$else$$r$$endif$</$r:csv>", "r", New ArrayList From {"a", "b", "c"}))
        Row.Calls = 0
        ' A Queue is accepted like any enumerable. The rows render in dequeue order, "p" then "q".
        Assert.Equal("p" & vbCrLf & "q" & vbCrLf, Render("<$r>" & vbCrLf & "$r.Name$" & vbCrLf & "</$r>" & vbCrLf, "r", New Queue(New Row() {New Row With {.Name = "p"}, New Row With {.Name = "q"}})))
        Assert.Equal(0, Row.Calls)
    End Sub

    <Fact> Public Sub StringTemplateResolvesNestedIfsAndObjectsWithIndexers()
        ' With x = 0 the outer $if$ is false, so everything up to its own $endif$ is skipped,
        ' including the inner $if$, and only "D" remains. With both true the result is "ABCD", so
        ' the inner $endif$ pairs with the inner $if$.
        Assert.Equal("D", Render("$if($x$ = 1)$A$if($y$ = 2)$B$endif$C$endif$D", "x,y", "0", "2"))
        Assert.Equal("ABCD", Render("$if($x$ = 1)$A$if($y$ = 2)$B$endif$C$endif$D", "x,y", "1", "2"))
        Assert.Equal("n 3", Render("$o.Name$ $o.Count$", "o", New Indexed))
    End Sub

    <Fact> Public Sub StringTemplateFlagsMalformedTemplates()
        ' Each template here is malformed: a condition with two "=", text after the loop's opening
        ' tag on its line, and a ":csv" loop split across lines. Each sets IsError and renders
        ' nothing, so Render returns just "!".
        Quietly(Sub()
                    Assert.Equal("!", Render("<$r>" & vbCrLf & "$if($r$ = 1 = 2)$x$endif$" & vbCrLf & "</$r>" & vbCrLf, "r", New ArrayList From {"a", "b"}))
                    Assert.Equal("!", Render("<$r> rows" & vbCrLf & "$r$" & vbCrLf & "</$r>" & vbCrLf, "r", New ArrayList From {"a"}))
                    Assert.Equal("!", Render("<$r:csv>$r$" & vbCrLf & "</$r:csv>", "r", New ArrayList From {"a"}))
                End Sub)
    End Sub

    <Fact> Public Sub SortCusOrdersByAFieldBothWays()
        ' The list starts as b(2), a(1), c(2). Ascending gives a, b, c and descending gives b, c,
        ' a. In both directions the tied b and c keep their original order.
        Dim lList As New Dao.ListCus(Of Sample) From {New Sample With {.Count = 2, .Name = "b"}, New Sample With {.Count = 1, .Name = "a"}, New Sample With {.Count = 2, .Name = "c"}}
        lList.SortCus("Count", Dao.eSortType.ASC)
        Assert.Equal("abc", String.Concat(lList.Select(Function(s) s.Name)))
        lList.SortCus("Count", Dao.eSortType.DESC)
        Assert.Equal("bca", String.Concat(lList.Select(Function(s) s.Name)))
    End Sub

    <Fact> Public Sub ClassMemberInfoDescribesAnAssemblyThatDllRunFromXmlRuns()
        Dim lCurrent As String = Environment.CurrentDirectory
        Try
            ' ClassMemberInfo writes "<assembly>_ClassInfo.xml" into the current directory, and
            ' DllRunFromXML reads it from there. So the directory is set to StartupPath and
            ' restored in Finally.
            Environment.CurrentDirectory = StartupPath
            Dim lInfo As New Info.ClassMemberInfo With {.AssemblyName = "HummingMidi.dll"}
            lInfo.WrtXML()
            Assert.Contains("<Member Name=""MidiIndex"" MemberType=""Method"">", File.ReadAllText("HummingMidi.dll_ClassInfo.xml"))
            ' Records run in order: DllClass picks the assembly and class, then GoMethod calls
            ' MidiIndex with "A4". The result, 69, appears between pipes in the dialog that Reply
            ' answers with OK.
            File.WriteAllText(InDir("run.xml"), "<doc><RunClass>" &
                "<Record RecType=""DllClass""><DllName>HummingMidi.dll</DllName><ClassName>HummingMidi.MusicalVoice.KeyInterval</ClassName></Record>" &
                "<Record RecType=""GoMethod""><Name>MidiIndex</Name><Param>A4</Param></Record></RunClass></doc>")
            Dim lRun As New DynamicRun.DllRunFromXML With {.XmlPath = InDir("run.xml")}
            Assert.Contains("|69|", Answering(Reply(DialogResult.OK), Sub() lRun.Run()))
            ' A String property is set as a String (the class info as ClassMemberInfo writes it).
            File.WriteAllText("JalvaNex.dll_ClassInfo.xml", "<JalvaNex.dll><JalvaNex_Xml_XmlIni>" &
                "<Member Name=""XmlPath"" MemberType=""Property""><ReturnType>System.String</ReturnType></Member>" &
                "<Member Name=""ReadXml"" MemberType=""Method""><ReturnType>System.String</ReturnType><Param Name=""pSection"">System.String</Param><Param Name=""pKey"">System.String</Param></Member>" &
                "</JalvaNex_Xml_XmlIni></JalvaNex.dll>")
            ' Stores Volume=60 first, so the ReadXml run by the records has a value to return.
            Call New Xml.XmlIni With {.XmlPath = InDir("App.Conf")}.WrtXml("App", "conf", "Volume", "60")
            ' A SetProperty record sets XmlPath before the GoMethod record calls ReadXml with two
            ' Param values.
            File.WriteAllText(InDir("run.xml"), "<doc><RunClass>" &
                "<Record RecType=""DllClass""><DllName>JalvaNex.dll</DllName><ClassName>JalvaNex.Xml.XmlIni</ClassName></Record>" &
                "<Record RecType=""SetProperty""><Name>XmlPath</Name><Value>" & InDir("App.Conf") & "</Value></Record>" &
                "<Record RecType=""GoMethod""><Name>ReadXml</Name><Param>conf</Param><Param>Volume</Param></Record></RunClass></doc>")
            Assert.Contains("|60|", Answering(Reply(DialogResult.OK), Sub() lRun.Run()))
        Finally
            Environment.CurrentDirectory = lCurrent
        End Try
    End Sub

    <Fact> Public Sub EnumMemberInfoReadsNamesAndValues()
        Dim e As New Info.EnumMemberInfo
        ' GetEnumValue parses a member name. GetEnumFieldNameString turns the value 1 into the
        ' fully qualified name, and GetEnumFieldNameStrings lists the names in declaration order.
        Assert.Equal(Dao.eSortType.DESC, e.GetEnumValue(Of Dao.eSortType)("DESC"))
        Assert.Equal("JalvaNex.Dao.eSortType.DESC", e.GetEnumFieldNameString(Of Dao.eSortType)(1))
        Assert.Equal({"ASC", "DESC"}, e.GetEnumFieldNameStrings(Of Dao.eSortType)().Cast(Of String))
    End Sub

    <Fact> Public Sub SystemInfoNamesThisMachine()
        Dim lInfo As New Info.SystemInfo
        ' Each value is checked against the framework's own source. StartUpAsmDirPath is the
        ' folder of the library's assembly, here found through Encrpt.
        Assert.Equal(Net.Dns.GetHostName, lInfo.GetComputerName)
        Assert.Equal(Environment.UserName, lInfo.GetLogonUserName)
        Assert.Equal(Path.GetDirectoryName(GetType(Encrpt).Assembly.Location), lInfo.StartUpAsmDirPath)
    End Sub

    <Fact> Public Sub FormAppAndMdiFormFindChildForms()
        Dim lParent As New Form With {.IsMdiContainer = True}
        Dim lChild As New Form With {.Name = "fChild", .MdiParent = lParent}
        Dim lOther As New Form With {.Name = "fOther2", .MdiParent = lParent}
        ' lChild is activated last, so it is the active MDI child.
        lParent.Show() : lChild.Show() : lOther.Show() : lChild.Activate()
        Try
            Dim lMdi As New FormCus.MdiForm
            Assert.Same(lChild, lMdi.GetActiveChildForm(lParent))
            Assert.True(lMdi.ExistForm(lParent, "fChild"))
            ' ExistForm compares whole names: "fOther" is not found even though "fOther2" exists.
            Assert.False(lMdi.ExistForm(lParent, "fOther"))
            Dim lApp As New FormCus.FormApp
            lApp.SetClicpBord("copied")
            Assert.Equal("copied", lApp.GetClipBoard)
            Assert.Equal(Screen.PrimaryScreen.Bounds.Width, lApp.ScreenWith(lParent))
        Finally
            ' Closing an MDI parent also closes its child forms.
            lParent.Close()
        End Try
    End Sub

    <Fact> Public Sub WaveReadWriteRoundTripsSamples()
        Dim lWave As New Sound.WaveReadWrite
        Dim lSamples As Short() = {0, 1000, -1000, 32767}
        ' Written samples read back unchanged, and the header written by default reports 44100
        ' samples per second.
        lWave.WriteWave(InDir("s.wav"), lSamples)
        Dim lRead As Short() = Nothing
        Assert.True(lWave.ReadWave(InDir("s.wav"), lRead))
        Assert.Equal(lSamples, lRead)
        Assert.Equal(44100, lWave.WaveHeaderInfo.SamplesPerSec)
        MakeWav(InDir("8.wav"), 8000, 8, 1, 440, 0.1)
        Assert.True(lWave.ReadWave(InDir("8.wav"), lRead))
        ' For an 8-bit file, each data byte after the 44-byte header comes back as a Short with
        ' the same value. The samples are widened, not re-centred.
        Assert.Equal(File.ReadAllBytes(InDir("8.wav")).Skip(44).Select(Function(b) CShort(b)), lRead)
        lWave.WriteWave(InDir("x.wav"), lSamples)
        ' The reader must find the data chunk even when other chunks come before it.
        Assert.True(lWave.ReadWave(WithExtraChunks(InDir("x.wav")), lRead))
        Assert.Equal(lSamples, lRead)
    End Sub

    <Fact> Public Sub InterlockedCounterCountsAcrossThreads()
        ' The counter is shared by all instances. Reading it first means counts from other tests
        ' do not matter: 100 parallel calls must raise it by exactly 100.
        Dim lStart As Long = Interlocked.InterlockedCounter.Counter
        Parallel.For(0, 100, Sub(i) Call New Interlocked.InterlockedCounter().GetCounter())
        Assert.Equal(lStart + 100, Interlocked.InterlockedCounter.Counter)
    End Sub

    <Fact> Public Sub StringCusFindsWordsBetweenTags()
        Dim s As New StringCus
        ' With True the tags are kept, and the first match from the left is " [x1.2]". RigthFind
        ' with False drops the tags and takes the last match, "0.5". A missing closing tag yields
        ' "".
        Assert.Equal(" [x1.2]", s.GetWord_LeftFind("Rec [x1.2] [x0.5]", " [x", "]", True))
        Assert.Equal("0.5", s.GetWord_RigthFind("Rec [x1.2] [x0.5]", " [x", "]", False))
        Assert.Equal("", s.GetWord_LeftFind("Rec [x1.2", " [x", "]", True))
        Assert.Equal(2, s.FindArraiCount({"a", "b", "a"}, "a"))
        ' GetStringArray keeps the blank middle line, while GetStringEnumerator with True skips
        ' it, so only two lines are counted. Nk turns DBNull into "".
        Assert.Equal({"a", "", "b"}, s.GetStringArray("a" & vbCrLf & vbCrLf & "b"))
        Dim lLines As IEnumerator = s.GetStringEnumerator("a" & vbCrLf & vbCrLf & "b", True)
        Dim lCount As Integer = 0
        Do While lLines.MoveNext : lCount += 1 : Loop
        Assert.Equal(2, lCount)
        Assert.Equal("", s.Nk(DBNull.Value))
    End Sub
End Class
