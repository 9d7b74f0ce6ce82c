Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'DRIVES THE MAIN WINDOW AS THE PROGRAM CREATES IT; A TIMER ANSWERS EACH MESSAGE BOX AND THE FILE DIALOG
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' THE CONSTRUCTOR DELETES THIS SHARED FOLDER SO EACH TEST STARTS WITH NO SAVED LIST, SETTINGS
    ''' OR LOG; THE THREE FILES BELOW ARE THE ONES THE WINDOW READS AND WRITES THERE.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Crypto Honeypot")
    Private Shared ReadOnly ListFile As String = Path.Combine(Folder, "Honeypot List.txt")
    Private Shared ReadOnly SettingsFile As String = Path.Combine(Folder, "Settings.txt")
    Private Shared ReadOnly LogFile As String = Path.Combine(Folder, "Event Log.txt")
    ''' <summary>
    ''' HOLDS THE DECOY FILES; IT IS DELETED AND CREATED AGAIN FOR EACH TEST.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "CryptoHoneypot.window")
    ''' <summary>
    ''' A FORMS TIMER TICKS ON THE UI THREAD WHENEVER MESSAGES ARE PUMPED, INCLUDING INSIDE THE LOOP
    ''' OF A MODAL DIALOG, SO IT CAN ANSWER A BOX THAT WOULD OTHERWISE BLOCK THE BUTTON CLICK THAT
    ''' OPENED IT.
    ''' </summary>
    Private ReadOnly Dialogs As New Timer With {.Interval = 100}
    ''' <summary>
    ''' TEXTS OF THE ANSWERED MESSAGE BOXES IN THE ORDER THEY APPEARED, FOR TESTS TO COMPARE.
    ''' </summary>
    Private ReadOnly Shown As New List(Of String)
    ''' <summary>
    ''' FILE NAME TEXT THAT THE TIMER TYPES INTO THE FILE DIALOG; ADDFILES SETS IT BEFORE CLICKING
    ''' ADD.
    ''' </summary>
    Private Chosen As String
    Private Window As frmMain
    Private Smtp As Process

    ''' <summary>
    ''' XUNIT BUILDS A NEW INSTANCE FOR EACH TEST, SO THIS RUNS BEFORE EVERY TEST; THE ASSEMBLY
    ''' SETTING ABOVE KEEPS TESTS FROM CLEARING THE SHARED FOLDER UNDER EACH OTHER.
    ''' </summary>
    Public Sub New()
        For Each dir As String In {Folder, Work}
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Next
        Directory.CreateDirectory(Work)
        AddHandler Dialogs.Tick, AddressOf AnswerDialogs
        Dialogs.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        If Window IsNot Nothing Then Window.Dispose()
        ' THE SMTP STUB IS STARTED BY ONE TEST ONLY AND WOULD KEEP ITS PORT IF LEFT RUNNING.
        If Smtp IsNot Nothing AndAlso Not Smtp.HasExited Then Smtp.Kill()
    End Sub

    'A MESSAGE BOX IS ANSWERED WITH ITS FIRST BUTTON (OK OR YES); THE FILE DIALOG OPENS THE CHOSEN FILES
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        ' THE LIST IS COPIED FIRST BECAUSE CLICKING A BUTTON CLOSES THE FORM AND CHANGES OPENFORMS
        ' DURING THE LOOP.
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' A FORM WITH A NON-PUBLIC INSTANCE FIELD BY THIS NAME IS TAKEN AS A MESSAGE BOX AND
            ' ITS TEXT IS RECORDED; OTHER FORMS, SUCH AS THE MAIN WINDOW, HAVE NO SUCH FIELD.
            Dim message As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If message IsNot Nothing Then
                Shown.Add(message.GetValue(box))
                box.Controls.OfType(Of Button).First().PerformClick()
            ElseIf box.Text = "Select Files to Monitor" Then
                ' THE FILE NAME BOX IS THE ONE COMBOBOX THAT ACCEPTS TYPED TEXT; ITS TEXT IS THE
                ' QUOTED NAMES BUILT BY ADDFILES.
                box.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Chosen
                box.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
            End If
        Next
    End Sub

    Private Function Open() As frmMain
        ' DISPOSING THE OLD WINDOW AND BUILDING A NEW ONE MAKES THE WINDOW LOAD THE SAVED FILES
        ' AGAIN, WHICH THE SAVE TESTS RELY ON.
        If Window IsNot Nothing Then Window.Dispose()
        Window = New frmMain()
        Window.Show()
        Return Window
    End Function

    Private Function Find(Of T As Control)(name As String) As T
        ' THE TRUE ARGUMENT SEARCHES NESTED CONTAINERS TOO; A NAME WITH NO MATCH FAILS ON INDEX 0.
        Return CType(Window.Controls.Find(name, True)(0), T)
    End Function

    Private Sub Click(name As String)
        Find(Of Button)(name).PerformClick()
    End Sub

    Private Function Rows() As String()
        ' EACH ROW IS JOINED AS "PATH>HASH", THE SAME FORM AS A LINE OF THE LIST FILE, SO ROWS
        ' COMPARE DIRECTLY WITH FILE LINES.
        Return Find(Of ListView)("lsvFileList").Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(0).Text & ">" & i.SubItems(1).Text).ToArray()
    End Function

    'WRITES A DECOY FILE AND RETURNS ITS LINE FOR THE LIST FILE
    Private Function Decoy(name As String, text As String) As String
        File.WriteAllText(Path.Combine(Work, name), text)
        ' THE HASH IS THE MD5 OF THE UTF-8 TEXT AS UPPERCASE HEX, TWO DIGITS PER BYTE, SO 32
        ' CHARACTERS FOR 16 BYTES.
        Return Path.Combine(Work, name) & ">" & String.Concat(MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("X2")))
    End Function

    Private Sub AddFiles(ParamArray names As String())
        ' FOR "A.TXT" AND "B.TXT" THIS GIVES BOTH FULL PATHS IN DOUBLE QUOTES, SEPARATED BY ONE
        ' SPACE, SO THE DIALOG OPENS SEVERAL FILES AT ONCE.
        Chosen = String.Join(" ", names.Select(Function(n) """" & Path.Combine(Work, n) & """"))
        Click("btnAdd")
    End Sub

    <Fact>
    Public Sub OpenCreatesTheFolderAndTheThreeFiles()
        Open()

        ' WITH NO FOLDER, OPENING WRITES AN EMPTY LIST AND DEFAULT SETTINGS WHOSE ONLY VALUE IS
        ' PORT 25.
        Assert.Equal("", File.ReadAllText(ListFile))
        Assert.Equal({"Server=", "Port=25", "From=", "To="}, File.ReadAllLines(SettingsFile))
        Assert.Contains("""Settings.txt"" created.", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub OpenShowsTheSavedListAndSettings()
        Directory.CreateDirectory(Folder)
        Dim lines As String() = {Decoy("a.txt", "first"), Decoy("b.txt", "second")}
        File.WriteAllLines(ListFile, lines)
        File.WriteAllLines(SettingsFile, {"Server=mail.test", "Port=587", "From=honeypot@mail.test", "To=admin@mail.test"})
        Open()

        Assert.Equal(lines, Rows())
        Assert.Equal({"mail.test", "587", "honeypot@mail.test", "admin@mail.test"}, {"txtServer", "txtPort", "txtFrom", "txtTo"}.Select(Function(n) Find(Of TextBox)(n).Text))
        Assert.True(Find(Of Button)("btnRemove").Enabled)
    End Sub

    <Fact>
    Public Sub AShortListLineStopsTheLoadAndIsLogged()
        Directory.CreateDirectory(Folder)
        ' THE HASH HERE IS ONLY FOUR CHARACTERS; THE LOAD STOPS ON THIS LINE BEFORE REACHING THE
        ' SETTINGS, SO THE SERVER BOX STAYS EMPTY.
        File.WriteAllLines(ListFile, {"/tmp/a.txt>0123"})
        File.WriteAllLines(SettingsFile, {"Server=mail.test", "Port=587", "From=", "To="})
        Open()

        Assert.Equal("", Find(Of TextBox)("txtServer").Text)
        Assert.Contains("Error in loading GUI: ", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub AddFileHashesEveryRowAndDropsNeighbouringDuplicates()
        Dim lines As String() = {Decoy("a.txt", "first"), Decoy("b.txt", "second")}
        Open()

        AddFiles("a.txt")
        Assert.True(Find(Of Button)("btnRemove").Enabled)
        ' A.TXT IS ADDED A SECOND TIME NEXT TO THE ROW ALREADY THERE, SO IT IS DROPPED, LEAVING
        ' TWO ROWS AND NO MESSAGE BOX.
        AddFiles("a.txt", "b.txt")

        Assert.Equal(lines, Rows())
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub RemoveAsksThenRemovesTheCheckedRows()
        Directory.CreateDirectory(Folder)
        Dim lines As String() = {Decoy("a.txt", "first"), Decoy("b.txt", "second"), Decoy("c.txt", "third")}
        File.WriteAllLines(ListFile, lines)
        Open()
        Dim list As ListView = Find(Of ListView)("lsvFileList")

        ' WITH NOTHING CHECKED THIS ONLY SHOWS A MESSAGE; THE SECOND CLICK ASKS TO CONFIRM, AND
        ' THE TIMER ANSWERS YES, SO ROWS 0 AND 2 GO AND ROW 1 REMAINS.
        Click("btnRemove")
        list.Items(0).Checked = True
        list.Items(2).Checked = True
        Click("btnRemove")

        Assert.Equal({"No items selected.", "Are you sure you want to remove 2 item(s)?"}, Shown)
        Assert.Equal({lines(1)}, Rows())
    End Sub

    <Fact>
    Public Sub SaveFilesWritesTheListThatTheNextOpenReads()
        Dim lines As String() = {Decoy("a.txt", "first"), Decoy("b.txt", "second")}
        Open()
        AddFiles("a.txt", "b.txt")

        Click("btnSaveFiles")

        Assert.Equal({"List of honeypots saved."}, Shown)
        Assert.Equal(lines, File.ReadAllLines(ListFile))
        Assert.Contains("""Honeypot List.txt"" has been modified by user.", File.ReadAllText(LogFile))
        ' REOPENING SHOWS THAT THE SAVED FILE LOADS BACK INTO THE SAME ROWS.
        Open()
        Assert.Equal(lines, Rows())
    End Sub

    <Fact>
    Public Sub SaveMailWritesTheSettingsThatTheNextOpenReads()
        Open()
        Find(Of TextBox)("txtServer").Text = "mail.test"
        Find(Of TextBox)("txtPort").Text = "587"
        Find(Of TextBox)("txtFrom").Text = "honeypot@mail.test"
        Find(Of TextBox)("txtTo").Text = "admin@mail.test"

        Click("btnSaveMail")

        Assert.Equal({"Settings saved."}, Shown)
        Assert.Equal({"Server=mail.test", "Port=587", "From=honeypot@mail.test", "To=admin@mail.test"}, File.ReadAllLines(SettingsFile))
        Assert.Contains("Mail settings have been modified.", File.ReadAllText(LogFile))
        Open()
        Assert.Equal("honeypot@mail.test", Find(Of TextBox)("txtFrom").Text)
    End Sub

    <Fact>
    Public Sub PortKeepsDigitsOnly()
        Open()
        ' THE TEXT IS SET IN CODE, NOT TYPED, AND THE BOX STILL DROPS THE LETTER, TURNING "2A5"
        ' INTO "25".
        Find(Of TextBox)("txtPort").Text = "2a5"

        Assert.Equal("25", Find(Of TextBox)("txtPort").Text)
    End Sub

    <Fact>
    Public Sub TheListFollowsTheWindowSize()
        Open()
        Dim list As ListView = Find(Of ListView)("lsvFileList")
        'THE FIRST RESIZE ALSO UNDOES MONO'S FONT SCALING OF THE LIST, SO THE SECOND ONE IS MEASURED
        Window.Size = New Drawing.Size(Window.Width + 100, Window.Height + 50)
        Dim width As Integer = list.Width
        Dim height As Integer = list.Height

        Window.Size = New Drawing.Size(Window.Width + 100, Window.Height + 50)

        Assert.Equal(width + 100, list.Width)
        Assert.Equal(height + 50, list.Height)
    End Sub

    <Fact>
    Public Sub TestSendsAMailThroughTheFieldsServer()
        ' PORT 0 LETS THE SYSTEM PICK A FREE PORT; THE LISTENER IS STOPPED AT ONCE SO THE FIRST
        ' TEST MAIL FINDS NOTHING LISTENING AND FAILS.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Open()
        Find(Of TextBox)("txtServer").Text = "localhost"
        Find(Of TextBox)("txtPort").Text = port.ToString()
        Find(Of TextBox)("txtFrom").Text = "honeypot@mail.test"
        Find(Of TextBox)("txtTo").Text = "admin@mail.test"

        Click("btnTest")
        Assert.StartsWith("Error in sending test email: ", Shown.Single())
        Assert.Contains("Error in sending test email: ", File.ReadAllText(LogFile))

        Dim mailbox As String = Path.Combine(Work, "mail")
        ' THE PYTHON STUB SERVER TAKES THE PORT, THE MAILBOX FOLDER AND A USER NAME AND PASSWORD
        ' AS ARGUMENTS.
        Dim start As New ProcessStartInfo("/usr/bin/python3", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/smtpd.py")) & " " & port & " " & mailbox & " smtp.user@mail.example ""YOUR SMTP PASSWORD""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Smtp = Process.Start(start)
        ' WAITS FOR THE STUB'S FIRST OUTPUT LINE SO THE SECOND CLICK ONLY HAPPENS ONCE THE SERVER
        ' CAN ANSWER.
        Smtp.StandardOutput.ReadLine()
        Shown.Clear()
        Click("btnTest")

        Assert.Equal({"Mail sent."}, Shown)
        ' THE STUB SAVES EACH RECEIVED MAIL AS A FILE UNDER THE MAILBOX'S NEW FOLDER; EXACTLY ONE
        ' IS EXPECTED.
        Dim mail As String = File.ReadAllText(Directory.GetFiles(Path.Combine(mailbox, "new")).Single())
        Assert.Contains("Subject: Crypto Honeypot Test", mail)
        Assert.Contains("To: admin@mail.test", mail)
    End Sub

End Class
