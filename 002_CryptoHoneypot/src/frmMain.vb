Option Explicit On

Imports System.ServiceProcess
Imports System.IO
Imports System.Security.Cryptography
Imports System.Configuration.Install
Imports System.Net.Mail

''' <summary>
''' MAIN WINDOW. ALL STATE LIVES IN THREE TEXT FILES UNDER PROGRAMDATA\CRYPTO HONEYPOT, AND THE
''' SERVICE IS ALWAYS ADDRESSED BY THE NAME "CRYPTOHONEYPOT", WHICH MUST MATCH IN THE TIMER, INSTALL
''' CHECK AND EVERY SC COMMAND.
''' </summary>
Public Class frmMain

    'UPON LOAD
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' ON LOAD, MAKES SURE THE FOLDER AND ALL THREE FILES EXIST, THEN FILLS THE FILE LIST AND
        ' MAIL FIELDS FROM THEM.
        Dim fileReader As StreamReader
        Dim fileWriter As StreamWriter
        Dim strFileInfo(0 To 1) As String
        Dim ListItemList As ListViewItem
        Dim strFileLine As String
        Dim intRow, intMaxRows As Integer

        'CHECK FOR PROGRAMDATA FOLDER; CREATE FOLDER IF DOESN'T EXIST
        Dim programDataFolder As DirectoryInfo = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot")

        Console.WriteLine("   ----------------------- NEW RUN ---------------------------   ")

        Try
            If programDataFolder.Exists = False Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot")
            End If
        Catch ex As Exception
            MsgBox("Error in verifying ""ProgramData\Crypto Honeypot"" directory: " & ex.Message)
        End Try

        Try
            'SEE IF HONEYPOT LIST WAS CREATED - CREATE IS NOT
            'IF EXISTS, RETURN THAT AS LIST AND SETUP ARRAY
            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Honeypot List.txt") = True Then

                'GET ROW COUNT OF CSV
                intMaxRows = File.ReadAllLines(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Honeypot List.txt").Length

                'OPEN CSV AND ADD AS ITEMS TO FILE LIST VIEW
                fileReader = New StreamReader(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Honeypot List.txt", True)

                intRow = 0

                ' THE ROW COUNT COMES FROM READALLLINES, SO READLINE IS NEVER CALLED PAST THE LAST
                ' LINE.
                Do While intRow < intMaxRows
                    btnRemove.Enabled = True
                    strFileLine = fileReader.ReadLine
                    ' EACH LINE IS PATH, ">", THEN A 32-CHARACTER HASH. FOR "C:\A.TXT>" PLUS 32
                    ' HEX DIGITS (LENGTH 41), THE PATH IS CHARACTERS 0-7 AND THE HASH STARTS AT 9.
                    ' A LINE SHORTER THAN 33 CHARACTERS, BLANK ONES INCLUDED, THROWS AND JUMPS TO
                    ' THE CATCH, SO THE SETTINGS BELOW ARE NOT LOADED.
                    strFileInfo(0) = strFileLine.Substring(0, strFileLine.Length - 33)
                    strFileInfo(1) = strFileLine.Substring(strFileLine.Length - 32, 32)

                    ListItemList = New ListViewItem(strFileInfo)
                    lsvFileList.Items.Add(ListItemList)

                    intRow += 1
                Loop

                fileReader.Close()
            Else
                File.Create(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Honeypot List.txt").Close()
            End If

            'IS SETTINGS CREATED - CREATE IF NOT
            'IF OPEN SETTINGS, IF NOT, THEN CREATE A DEFAULT
            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Settings.txt") = True Then
                fileReader = New StreamReader(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Settings.txt", True)

                strFileLine = fileReader.ReadLine
                ' PREFIX LENGTHS ARE FIXED: "SERVER=" IS 7, "PORT=" 5, "FROM=" 5, "TO=" 3. THE
                ' LINES MUST STAY IN THIS ORDER AND MATCH WHAT THE SAVE BUTTON AND THE DEFAULT
                ' WRITER BELOW PRODUCE.
                txtServer.Text = strFileLine.Substring(7, strFileLine.Length - 7)
                strFileLine = fileReader.ReadLine
                txtPort.Text = strFileLine.Substring(5, strFileLine.Length - 5)
                strFileLine = fileReader.ReadLine
                txtFrom.Text = strFileLine.Substring(5, strFileLine.Length - 5)
                strFileLine = fileReader.ReadLine
                txtTo.Text = strFileLine.Substring(3, strFileLine.Length - 3)

                fileReader.Close()
            Else
                File.Create(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Settings.txt").Close()

                fileWriter = New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Settings.txt", False)

                ' A NEW FILE GETS THE DESIGNER DEFAULTS: PORT 25 AND EMPTY SERVER, FROM AND TO.
                fileWriter.WriteLine("Server=" & txtServer.Text)
                fileWriter.WriteLine("Port=" & txtPort.Text)
                fileWriter.WriteLine("From=" & txtFrom.Text)
                fileWriter.WriteLine("To=" & txtTo.Text)

                fileWriter.Close()
                LogEvent("""Settings.txt"" created.")
            End If

            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Event Log.txt") = False Then File.Create(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Event Log.txt").Close()
        Catch ex As Exception
            ' LOAD ERRORS ARE ONLY LOGGED, NOT SHOWN; ANY FIELD NOT YET READ KEEPS ITS DESIGNER
            ' DEFAULT. THE FILE BEING READ IS CLOSED SO THE SAVE BUTTONS CAN STILL WRITE IT.
            fileReader?.Close()
            LogEvent("Error in loading GUI: " & ex.Message)
        End Try

    End Sub

    'CONVERT A BYTE ARRAY (HASH) INTO A STRING
    Public Function BytesToString(ByteArray As Byte())
        Dim strHex As String
        strHex = ""
        Dim intCount As Integer = 0
        Try
            ' "X2" GIVES TWO UPPERCASE HEX DIGITS PER BYTE, SO AN MD5 HASH OF 16 BYTES BECOMES THE
            ' 32 CHARACTERS THE LIST FILE FORMAT NEEDS. AN EMPTY ARRAY RETURNS "".
            For intCount = 0 To ByteArray.Length - 1
                strHex = strHex & ByteArray(intCount).ToString("X2")
            Next
        Catch ex As Exception
            LogEvent("Error in BytesToString subroutine: " & ex.Message)
        End Try

        Return strHex

    End Function

    'VERIFY THAT PORT ONLY HAS NUMBERS IN IT AS TEXT CHANGES
    Private Sub TxtPort_TextChanged(sender As Object, e As EventArgs) Handles txtPort.TextChanged

        Dim validChar As String
        Dim validNumbers As String
        Dim indexPosition As Integer
        Dim ValidCharacters As String
        ValidCharacters = "1234567890"
        validNumbers = txtPort.Text
        indexPosition = txtPort.SelectionStart
        Dim indexChange As Integer

        Try
            For intCount As Integer = 0 To txtPort.Text.Length - 1
                validChar = txtPort.Text.Substring(intCount, 1)
                ' REPLACE REMOVES EVERY COPY OF A BAD CHARACTER, NOT JUST THIS ONE.
                If ValidCharacters.Contains(validChar) = False Then
                    validNumbers = validNumbers.Replace(validChar, String.Empty)
                    indexChange = 1
                End If
            Next
            txtPort.Text = validNumbers
            ' MOVES THE CARET BACK ONE IF ANYTHING WAS REMOVED. TYPING "A" AFTER "25" GIVES "25A"
            ' WITH THE CARET AT 3; THE TEXT BECOMES "25" AND THE CARET 2.
            txtPort.[Select](indexPosition - indexChange, 0)
        Catch ex As Exception
            LogEvent("Error in txtPort.TextChanged: " & ex.Message)
        End Try

    End Sub

    'SAVE THE EMAIL SETTINGS WHEN THE USER CLICKS "SAVE"
    Private Sub BtnSaveMail_Click(sender As Object, e As EventArgs) Handles btnSaveMail.Click
        Try
            'CREATE STREAMWRITER FOR SETTINGS FILE
            Dim SettingsWriter As StreamWriter = New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Settings.txt", False)

            'WRITE CURRENT VALUES TO FILE
            SettingsWriter.WriteLine("Server=" & txtServer.Text)
            SettingsWriter.WriteLine("Port=" & txtPort.Text)
            SettingsWriter.WriteLine("From=" & txtFrom.Text)
            SettingsWriter.WriteLine("To=" & txtTo.Text)

            'CLOSE STREAMWRITER - WE'RE DONE WITH IT
            SettingsWriter.Close()
            LogEvent("Mail settings have been modified.")

            MsgBox("Settings saved.")

        Catch ex As Exception
            LogEvent("Error in saving mail settings: " & ex.Message)
            MsgBox("Error in saving mail settings: " & ex.Message)
        End Try
    End Sub

    'SAVES THE LIST OF FILES TO HONEYPOT LIST FILE
    Private Sub BtnSaveFiles_Click(sender As Object, e As EventArgs) Handles btnSaveFiles.Click
        Dim strFilePath As String
        Dim strFileHash As String
        Dim intCount As Integer
        Try
            Dim FileListWriter As StreamWriter = New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Honeypot List.txt", False)

            For intCount = 0 To lsvFileList.Items.Count - 1
                strFilePath = lsvFileList.Items(intCount).SubItems(0).Text
                strFileHash = lsvFileList.Items(intCount).SubItems(1).Text
                ' ">" IS THE SEPARATOR THE LOAD ROUTINE CUTS ON, WITH THE HASH AS THE LAST 32
                ' CHARACTERS.
                FileListWriter.WriteLine(strFilePath + ">" + strFileHash)
            Next

            FileListWriter.Close()
            LogEvent("""Honeypot List.txt"" has been modified by user.")
            MsgBox("List of honeypots saved.")

        Catch ex As Exception
            LogEvent("Error in saving list of files: " & ex.Message)
        End Try

    End Sub

    'USE SETTINGS FROM THE GUI AND SEND THE USER A TEST EMAIL IF IT WORKS
    Private Sub BtnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Dim Smtp_Server As New SmtpClient
        Dim e_mail As New MailMessage()

        Try
            'CONFIGURE DETAILS OF SERVER
            'REPLACE THE SMTP USERNAME AND "YOUR SMTP PASSWORD" WITH YOUR AUTH INFO.
            Smtp_Server.Port = CInt(txtPort.Text)
            Smtp_Server.Host = txtServer.Text
            Smtp_Server.EnableSsl = True
            Smtp_Server.UseDefaultCredentials = False
            Smtp_Server.DeliveryMethod = SmtpDeliveryMethod.Network
            Smtp_Server.Credentials = New Net.NetworkCredential("smtp.user@mail.example", "YOUR SMTP PASSWORD")
            Smtp_Server.TargetName = "STARTTLS/smtp.office365.com"

            'CONFIGURE SENDER AND RECIPIENT
            e_mail.To.Add(txtTo.Text.Trim(":"))
            e_mail.From = New MailAddress(txtFrom.Text.Trim(":"))

            'CONFIGURE MESSAGE DETAILS
            e_mail.Subject = "Crypto Honeypot Test"
            e_mail.SubjectEncoding = System.Text.Encoding.UTF8
            e_mail.Body = "This is only a test. You can safely ignore and/or delete this email."
            e_mail.BodyEncoding = System.Text.Encoding.UTF8
            e_mail.IsBodyHtml = False

            'SEND EMAIL AND LOG IT
            'DISPLAY CONFIRMATION TO USER
            Me.Cursor = Cursors.WaitCursor
            ' SEND BLOCKS UNTIL THE SERVER ANSWERS OR FAILS, WHICH IS WHY THE CATCH ALSO RESETS
            ' THE CURSOR.
            Smtp_Server.Send(e_mail)
            Me.Cursor = Cursors.Default

            LogEvent("Test email sent.")
            MsgBox("Mail sent.")
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            LogEvent("Error in sending test email: " & ex.Message)
            MsgBox("Error in sending test email: " & ex.Message)
        End Try

    End Sub

    'ADD THE FILES WHEN THE USER CLICKS "ADD FILE" BUTTON
    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        Dim intListCount As Integer
        Dim ofFiles As OpenFileDialog = New OpenFileDialog()
        ' MD5 MATCHES THE 32-HEX-DIGIT HASH WIDTH THAT THE LIST FILE FORMAT EXPECTS.
        Dim hashMD5 As MD5 = MD5.Create()
        Dim fileStream As Stream
        Dim filePath As String
        Dim fileHash As String
        Dim HashBytes As Byte()
        Dim ListItemList As ListViewItem
        Dim strArray_Files(0 To 1) As String

        Try
            'DISPLAY FILE DIALOG
            'TITLE THE DIALOG SAYING THIS IS FOR MONITORED FILES
            ofFiles.Title = "Select Files to Monitor"
            'SHOW ALL FILES IN DIALOG
            ofFiles.Filter = "All files (*.*)|*.*|All files (*.*)|*.*"
            ofFiles.FilterIndex = 2
            ofFiles.RestoreDirectory = True
            ofFiles.Multiselect = True

            If ofFiles.ShowDialog() = DialogResult.OK Then
                'CREATE NEW LINE ITEM (ACTUALLY AN ARRAY OF TWO STRINGS TO HOLD PATH AND TO BE USED LATER FOR HASH)
                For Each strFilePath As String In ofFiles.FileNames
                    strArray_Files(0) = strFilePath
                    ' THE HASH COLUMN STAYS BLANK UNTIL THE HASH LOOP BELOW FILLS IT.
                    strArray_Files(1) = ""
                    ListItemList = New ListViewItem(strArray_Files)
                    lsvFileList.Items.Add(ListItemList)
                Next

                'GET RID OF RECORDS THAT ARE DUPLICATED IN LIST
                intListCount = 0
                ' COMPARES EACH ITEM WITH EVERY ONE AFTER IT. ON A MATCH THE EARLIER ONE IS
                ' REMOVED AND THE INDEX STAYS PUT, SO ONLY THE LAST COPY OF EACH PATH STAYS. THE
                ' LAST ITEM HAS NONE AFTER IT, SO THE BOUND STOPS ONE SHORT.
                Do While intListCount < lsvFileList.Items.Count - 1
                    If lsvFileList.Items.Cast(Of ListViewItem).Skip(intListCount + 1).Any(Function(ListItem) ListItem.SubItems(0).Text = lsvFileList.Items(intListCount).SubItems(0).Text) Then
                        lsvFileList.Items.Remove(lsvFileList.Items(intListCount))
                    Else
                        intListCount += 1
                    End If
                Loop

                'CALCULATE HASH AND ADD TO END OF LINE ITEMS
                intListCount = 0
                ' REHASHES EVERY ROW, INCLUDING ROWS LOADED FROM THE FILE, SO A DECOY THAT CHANGED
                ' ON DISK GETS ITS NEW HASH HERE. A FILE THAT CANNOT BE OPENED THROWS, LEAVING
                ' LATER ROWS UNHASHED AND THE REMOVE BUTTON UNCHANGED.
                Do While intListCount < lsvFileList.Items.Count
                    filePath = lsvFileList.Items(intListCount).SubItems(0).Text
                    fileStream = File.OpenRead(filePath)
                    HashBytes = hashMD5.ComputeHash(fileStream)
                    fileStream.Close()
                    fileHash = BytesToString(HashBytes)
                    lsvFileList.Items(intListCount).SubItems(1).Text = fileHash
                    intListCount += 1
                Loop


                btnRemove.Enabled = True
            End If
        Catch ex As Exception
            LogEvent("Error in adding files: " & ex.Message)
            MsgBox("Error in adding files:" & ex.Message)
        End Try

    End Sub

    'WHEN FORM IS REZIED, RESIZE THE FILE LIST BOX TO REFLECT NEW WINDOW SIZE
    Private Sub FrmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Try
            ' THE OFFSETS KEEP THE LIST'S MARGINS. AT THE MINIMUM FORM SIZE OF 697 X 336 THE LIST
            ' IS 656 X 161.
            Me.lsvFileList.Width = Me.Width - 41
            Me.lsvFileList.Height = Me.Height - 175
        Catch ex As Exception
            LogEvent("Error in Main Form resize: " & ex.Message)
        End Try

    End Sub

    'REMOVE ANY FILES FROM THE LIST THE USER SELECTS VIA CHECKBOX
    Private Sub BtnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        Try
            If lsvFileList.CheckedItems.Count = 0 Then
                MsgBox("No items selected.")
                Exit Sub
            End If

            If MsgBox("Are you sure you want to remove " + lsvFileList.CheckedItems.Count.ToString + " item(s)?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' ALWAYS TAKES ITEM 0 BECAUSE CHECKEDITEMS SHRINKS AS EACH ITEM IS REMOVED;
                ' WALKING IT BY A RISING INDEX WOULD SKIP ITEMS.
                While lsvFileList.CheckedItems.Count > 0
                    lsvFileList.Items.Remove(lsvFileList.CheckedItems(0))
                End While

                If lsvFileList.Items.Count = 0 Then btnRemove.Enabled = False

            End If
        Catch ex As Exception
            LogEvent("Error in removing files: " & ex.Message)
            MsgBox("Error in removing files:" & ex.Message)
        End Try

    End Sub

    'CHECKS THE SERVICE STATUS EVERY SECOND AND ENABLES/DISABLES BUTTONS ACCORDINGLY
    Private Sub TmrServiceCheck_Tick(sender As Object, e As EventArgs) Handles tmrServiceCheck.Tick

        ' RUNS EVERY 1000 MS (SET IN THE DESIGNER). UNTIL THE FIRST TICK, ALL FOUR SERVICE BUTTONS
        ' STAY DISABLED AS THE DESIGNER LEFT THEM.
        Dim services As ServiceController()
        Dim blnService As Boolean = False
        ' READ ONLY WHEN THE SERVICE IS FOUND; THE DEFAULT NEVER DRIVES THE BUTTONS.
        Dim serviceStatus As ServiceControllerStatus = ServiceControllerStatus.Stopped

        Try
            services = ServiceController.GetServices

            For Each ServiceController1 In services
                'LOOK FOR "CRYPTOHONEYPOT" IN SERVICE LIST
                'MARK AS INSTALLED IF YES AND GET STATUS OF SERVICE
                If ServiceController1.ServiceName = "CryptoHoneypot" Then
                    blnService = True
                    serviceStatus = ServiceController1.Status
                End If
            Next

            'IF CRYPTO HONEYPOT IS NOT IN SERVICE LIST, DISABLE ALL OTHER SERVICE-SETTING BUTTONS
            If blnService = False Then
                grpService.Text = "Service Status: Not installed."
                btnInstall.Enabled = True
                btnUninstall.Enabled = False
                btnStart.Enabled = False
                btnStop.Enabled = False
            Else
                'DISABLE AND ENABLE BUTTONS AND MODIFY TEXT BASED ON SERVICE STATUS
                Select Case serviceStatus
                    ' EVERY PENDING STATE DISABLES ALL FOUR BUTTONS, SO NO SECOND COMMAND CAN BE
                    ' SENT WHILE ONE IS STILL IN PROGRESS.
                    Case ServiceControllerStatus.StartPending
                        grpService.Text = "Service Status: Starting..."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = False
                        btnStart.Enabled = False
                        btnStop.Enabled = False
                    Case ServiceControllerStatus.Running
                        grpService.Text = "Service Status: Running."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = True
                        btnStart.Enabled = False
                        btnStop.Enabled = True
                    Case ServiceControllerStatus.Stopped
                        grpService.Text = "Service Status: Stopped."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = True
                        btnStart.Enabled = True
                        btnStop.Enabled = False
                    Case ServiceControllerStatus.StopPending
                        grpService.Text = "Service Status: Stopping..."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = False
                        btnStart.Enabled = False
                        btnStop.Enabled = False
                    ' PAUSED IS TREATED LIKE STOPPED: START AND UNINSTALL ARE ALLOWED.
                    Case ServiceControllerStatus.Paused
                        grpService.Text = "Service Status: Paused."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = True
                        btnStart.Enabled = True
                        btnStop.Enabled = False
                    Case ServiceControllerStatus.PausePending
                        grpService.Text = "Service Status: Pausing..."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = False
                        btnStart.Enabled = False
                        btnStop.Enabled = False
                    Case ServiceControllerStatus.ContinuePending
                        grpService.Text = "Service Status: Continuing..."
                        btnInstall.Enabled = False
                        btnUninstall.Enabled = False
                        btnStart.Enabled = False
                        btnStop.Enabled = False
                End Select
            End If
        Catch ex As Exception
            LogEvent("Error in Service Check timer: " & ex.Message)
        End Try

    End Sub

    'INSTALL SERVICE USING AN ASSEMBLY INSTALLER AND SET ITS RECOVERY OPTIONS
    Private Sub BtnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        ' THE SAME STATE DICTIONARY MUST BE PASSED TO BOTH INSTALL AND COMMIT.
        Dim ServiceSavedState As IDictionary = New Hashtable
        Dim installerObj As AssemblyInstaller

        ' THE PATH IS BUILT FROM THE CURRENT WORKING DIRECTORY, SO THE SERVICE EXE MUST SIT THERE
        ' WHEN THE BUTTON IS CLICKED.
        installerObj = New AssemblyInstaller(My.Computer.FileSystem.CurrentDirectory & "\Crypto Honeypot Service.exe", Nothing)

        Try
            'CHECK TO SEE IF SERVICE IS INSTALLED - IF IT IS, DISPLAY MESSAGE AND SKIP THE INSTALL
            Dim services As ServiceController()
            ' CHECKED AGAIN HERE BECAUSE THE TIMER CAN BE UP TO A SECOND BEHIND, AND A SERVICE
            ' MARKED FOR DELETION STILL SHOWS IN THE LIST.
            services = ServiceController.GetServices

            For Each ServiceController1 In services
                If ServiceController1.ServiceName = "CryptoHoneypot" Then
                    MsgBox("Service is currently installed. You may need to wait a moment and try again.")
                    Exit Sub
                End If
            Next

            'IF NOT INSTALLED, INSTALL
            LogEvent("Service is being created.")
            installerObj.UseNewContext = True
            installerObj.Install(ServiceSavedState)
            installerObj.Commit(ServiceSavedState)
            installerObj.Dispose()

            ' TELLS WINDOWS TO RESTART THE SERVICE WITH NO DELAY ON EACH OF THE FIRST THREE
            ' FAILURES, WITH THE FAILURE COUNT RESET AFTER 0 SECONDS. SHELL DOES NOT WAIT FOR SC
            ' OR SEE ITS RESULT; THE CATCH ONLY SEES A FAILURE TO LAUNCH CMD.
            Shell("cmd /c SC failure CryptoHoneypot reset= 0 actions= restart/0/restart/0/restart/0", AppWinStyle.MinimizedFocus)
            LogEvent("Service has been created.")
        Catch ex As Exception
            LogEvent("Error in installing service: " & ex.Message)
            MsgBox("Error in installing service: " & ex.Message)
        End Try

    End Sub

    'UNINSTALL SERVICE
    Private Sub BtnUninstall_Click(sender As Object, e As EventArgs) Handles btnUninstall.Click
        Try
            LogEvent("DELETE command initiated from GUI.")
            ' SC DELETE ONLY MARKS THE SERVICE FOR DELETION; A RUNNING SERVICE STAYS LISTED UNTIL
            ' IT STOPS. THE TIMER SHOWS WHEN IT IS GONE.
            Shell("cmd /c sc delete CryptoHoneypot", AppWinStyle.MinimizedFocus)
            LogEvent("DELETE command sent to Crypto Honeypot service.")
        Catch ex As Exception
            LogEvent("Error in deleting service: " & ex.Message)
            MsgBox("Error in deleting service: " & ex.Message)
        End Try
    End Sub

    'STARTS SERVICE
    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Try
            LogEvent("START command initiated from GUI.")
            ' SHELL RETURNS AS SOON AS CMD STARTS, SO THE LOG RECORDS THAT THE COMMAND WAS SENT,
            ' NOT THAT THE SERVICE RAN. THE TIMER SHOWS THE REAL STATE.
            Shell("cmd /c sc start CryptoHoneypot", AppWinStyle.MinimizedFocus)
            LogEvent("START command sent to Crypto Honeypot service.")
        Catch ex As Exception
            LogEvent("Error in starting service: " & ex.Message)
            MsgBox("Error in starting service: " & ex.Message)
        End Try
    End Sub

    'STOPS SERVICE
    Private Sub BtnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        Try
            LogEvent("STOP command initiated from GUI.")
            Shell("cmd /c sc stop CryptoHoneypot", AppWinStyle.MinimizedFocus)
            LogEvent("STOP command sent to Crypto Honeypot service.")
        Catch ex As Exception
            LogEvent("Error in stopping service: " & ex.Message)
            MsgBox("Error in stopping service: " & ex.Message)
        End Try

    End Sub

    'LOG AN EVENT TO THE EVENT LOG FILE
    Public Sub LogEvent(ByVal EventText As String)

        'CHECK TO SEE IF EVENT LOG FILE EXISTS; IF NOT, CREATE IT
        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Event Log.txt") = False Then File.Create(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Event Log.txt").Close()

        'CREATE STREAMWRITER FOR LOG FILE
        Dim LogWriter As StreamWriter = New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Crypto Honeypot\Event Log.txt", True)

        'WRITE TO FILE WITH TIMESTAMP
        LogWriter.WriteLine(DateTime.Now.ToString("yyyy-MM-dd - HH:mm:ss") & " | " & EventText)

        'CLOSE STREAMWRITER - WE'RE DONE WITH IT
        LogWriter.Close()

    End Sub

End Class
