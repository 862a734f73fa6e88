Imports System.IO
Imports System.Net
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of mainform, made as My.MyApplication makes it, on a Windows Forms context. The form
''' is not shown: Mono lays a visible RichTextBox out anew at each AddText, which makes the
''' Environment tab's list of assemblies take half a minute. The registry keys that the jobs read
''' and fix are copied aside and put back after each test; the boxes a job opens are closed from a
''' timer and their captions kept in Boxes.
''' </summary>
Public Class MainformTests
  Private Shared ReadOnly Keys As (Hive As RegistryKey, Name As String)() = {(Registry.CurrentUser, "Software\Microsoft\Office"), (Registry.LocalMachine, "Software\Microsoft\Active Setup"), (Registry.CurrentUser, "Software\GeodesiX")}
  Private Const Aside As String = "Software\TroubleShooter.Tests"
  Private ReadOnly Boxes As New List(Of String)
  Private SaveAs As String = ""

  Private Sub WithForm(job As Action(Of mainform), Optional timer As Boolean = False)
    Dim hkcu = Registry.CurrentUser
    ' Clears any copy left over from an earlier run, so stale values are never restored after this
    ' job.
    hkcu.DeleteSubKeyTree(Aside, False)
    For Each key In Keys
      Using source = key.Hive.OpenSubKey(key.Name)
        If source IsNot Nothing Then CopyKey(source, hkcu.CreateSubKey(Aside & "\" & key.Hive.Name & "\" & key.Name))
      End Using
    Next
    ' The WindowsFormsSynchronizationContext is installed before the form is made, so work posted
    ' through SynchronizationContext.Current during the job runs on this thread's message loop.
    ' The caller's context is put back in Finally.
    Dim saved = SynchronizationContext.Current
    SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
    Dim form As New mainform
    ' A Windows.Forms.Timer ticks only on this thread's message loop. A modal box runs such a
    ' loop, so the box is closed from inside its own loop every 200 ms.
    Dim closer As New Windows.Forms.Timer With {.Interval = 200}
    AddHandler closer.Tick, Sub() CloseBoxes(form)
    Try
      ' Set before anything pumps messages. Only a test that passes timer:=True lets Timer1 start
      ' a run of its own.
      form.Timer1.Enabled = timer
      closer.Start()
      job(form)
    Finally
      ' The closer is disposed before the form, so no tick reaches a disposed form.
      closer.Dispose()
      form.Close()
      form.Dispose()
      SynchronizationContext.SetSynchronizationContext(saved)
      ' Each key is deleted and rebuilt from its copy, so values a job added are removed and not
      ' only changed ones restored. A key that was absent before the job stays absent, because
      ' there is no copy to rebuild it from.
      For Each key In Keys
        key.Hive.DeleteSubKeyTree(key.Name, False)
        Using source = hkcu.OpenSubKey(Aside & "\" & key.Hive.Name & "\" & key.Name)
          If source IsNot Nothing Then CopyKey(source, key.Hive.CreateSubKey(key.Name))
        End Using
      Next
      ' Removes the snapshot once every key is back.
      hkcu.DeleteSubKeyTree(Aside, False)
    End Try
  End Sub

  ''' <summary>
  ''' Deep copy of every value, with its kind so a DWORD stays a DWORD, and of every subkey. It
  ''' closes target itself, so callers pass a key they have just created and do not use it
  ''' afterwards.
  ''' </summary>
  Private Shared Sub CopyKey(source As RegistryKey, target As RegistryKey)
    For Each name In source.GetValueNames
      target.SetValue(name, source.GetValue(name), source.GetValueKind(name))
    Next
    For Each name In source.GetSubKeyNames
      Using child = source.OpenSubKey(name)
        CopyKey(child, target.CreateSubKey(name))
      End Using
    Next
    target.Close()
  End Sub

  ''' <summary>A message box is closed; the save dialog is given SaveAs and saved.</summary>
  Private Sub CloseBoxes(form As mainform)
    ' Application.OpenForms holds the form itself and any hidden forms, so only other visible
    ' forms count as boxes. ToList takes a copy because closing a box changes OpenForms while the
    ' loop runs.
    For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot form AndAlso f.Visible).ToList
      Boxes.Add(box.Text)
      Dim controls = All(box)
      ' The save dialog is recognised by its file-name combo box, which holds the default report
      ' name. Any other box is closed.
      Dim name = controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.Text = "geodesix.report.txt")
      If name Is Nothing Then
        box.Close()
      Else
        name.Text = SaveAs
        ' Pressing the button whose caption contains Save makes the dialog return with the file
        ' name typed from SaveAs.
        controls.OfType(Of Button).First(Function(b) b.Text.Contains("Save")).PerformClick()
      End If
    Next
  End Sub

  ''' <summary>
  ''' Depth-first list of every descendant control, each parent before its children; parent itself
  ''' is not included.
  ''' </summary>
  Private Shared Function All(parent As Control) As List(Of Control)
    Dim list As New List(Of Control)
    For Each child As Control In parent.Controls
      list.Add(child)
      list.AddRange(All(child))
    Next
    Return list
  End Function

  <Fact>
  Public Sub TimerRunsEveryDiagnosticToTheSummaryAndRunAgainRepeatsThem()
    WithForm(Sub(form)
               ' A click on Run again in the middle of a run starts no second run inside it.
               Dim clicked = False
               ' The first non-empty text in txtWinVersion marks that a run is under way. The
               ' clicked flag makes the handler press Run only once.
               AddHandler form.txtWinVersion.TextChanged, Sub()
                                                            If clicked OrElse form.txtWinVersion.Text = "" Then Return
                                                            clicked = True
                                                            form.RunToolStripMenuItem.PerformClick()
                                                          End Sub
               ' Pumps messages for up to two minutes until the summary line with the fix count
               ' appears. Timer1 and posted callbacks run only while DoEvents pumps this thread's
               ' loop. The Sleep stops the loop from spinning.
               Dim watch = Stopwatch.StartNew
               While Not form.txtMessages.Text.Contains("fixe(s)") AndAlso watch.ElapsedMilliseconds < 120000
                 Application.DoEvents()
                 Thread.Sleep(20)
               End While
               ' Pass 1 checks the run Timer1 started, then presses Run. Pass 2 checks with no
               ' wait, so it expects the new run to be complete when PerformClick returns.
               For Each pass In {1, 2}
                 ' Exactly one summary line means the click during the run added no second run. It
                 ' also means Run again does not leave the old summary beside the new one.
                 Assert.Single(Text.RegularExpressions.Regex.Matches(form.txtMessages.Text, "\d+ error\(s\)\s+\d+ warning\(s\)\s+\d+ fixe\(s\)"))
                 Assert.True(form.txtMessages.Lines.Length > 1)
                 Assert.Same(form.tbpSummary, form.tbcMain.SelectedTab)
                 Assert.Equal({"MS Office not installed"}, Boxes)
                 For Each box In {form.txtWinVersion, form.txtHost, form.txtGeocoderStatus, form.txtAddinStatus, form.txtActiveInstallStatus, form.txtExcelStatus, form.rtbNLog}
                   Assert.NotEqual("", box.Text)
                 Next
                 ' Emptied so that pass 2 counts only the boxes from the second run.
                 Boxes.Clear()
                 If pass = 1 Then form.RunToolStripMenuItem.PerformClick()
               Next
             End Sub, timer:=True)
  End Sub

  <Fact>
  Public Sub EnvironmentFillsItsBoxes()
    WithForm(Sub(form)
               form.Environment(form.tbpEnvironment)
               Assert.NotEqual("", form.txtWinVersion.Text)
               Assert.Contains("bit OS, ", form.txtArchitecture.Text)
               Assert.StartsWith(Utilities.GetMyDocuments_.GetMyDocuments(), form.txtMyDocuments.Text)
               ' Each expected assembly appears by the start of its full name, which is its name
               ' followed by a comma.
               For Each name In {"GeodesiX,", "Geodesics,", "Utilities,", "AddinExpress.MSO,"}
                 Assert.Contains(name, form.txtGeodesiXVersion.Text)
               Next
               Assert.Equal(Utilities.GetExecutingPath_.GetExecutingPath(), form.txtGeodesiXPath.Text)
               ' Whatever precedes the backslash is the domain or machine part of the account.
               Assert.EndsWith("\" & System.Environment.UserName, form.txtUserID.Text)
               Assert.Contains(form.txtAdministrator.Text, {"True", "False"})
               Assert.Equal(Globalization.CultureInfo.CurrentCulture.DisplayName, form.txtWindowsCulture.Text)
               ' Without Excel its version, path and culture are warnings.
               Assert.Contains("NullReferenceException", form.txtXLPath.Text)
               Assert.Contains("NullReferenceException", form.txtOfficeCulture.Text)
             End Sub)
  End Sub

  <Fact>
  Public Sub NetworkLooksUpTheTestHost()
    WithForm(Sub(form)
               form.Network(form.tbpNetwork)
               ' Here, with no network, the look-up fails and is an error.
               Assert.Contains("ERROR in Network", form.txtMessages.Text)
               ' The IP box holds the exception text instead of an address.
               Assert.Contains("SocketException", form.TxtHostIP.Text)
             End Sub)
  End Sub

  <Fact>
  Public Sub GeocoderAnswersFromMapsService()
    ' Binding to port 0 lets the system choose a free port. The listener is stopped so that the
    ' service can bind the same port.
    Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
    listener.Start()
    Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
    listener.Stop()
    ' Runs the local maps service from the test assembly's folder under mono, with the port as its
    ' argument.
    Dim service = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(MainformTests).Assembly.Location), "MapsService.exe") & """ " & port) With {.UseShellExecute = False})
    Try
      WithForm(Sub(form)
                 ' Points the query runner at the local service. WithForm restores this key
                 ' afterwards, so neither value outlives the test.
                 Registry.SetValue("HKEY_CURRENT_USER\Software\GeodesiX", "ServiceURL", "http://127.0.0.1:" & port & "/")
                 Registry.SetValue("HKEY_CURRENT_USER\Software\GeodesiX", "Key", "test")
                 Dim watch = Stopwatch.StartNew
                 ' Retries the connection every 100 ms until the service accepts it. After 10
                 ' seconds the When filter no longer matches, and the SocketException fails the
                 ' test.
                 Do
                   Try
                     Using client As New Sockets.TcpClient("127.0.0.1", port)
                     End Using
                     Exit Do
                   Catch ex As Sockets.SocketException When watch.ElapsedMilliseconds < 10000
                     Thread.Sleep(100)
                   End Try
                 Loop
                 form.Geocoder(form.tbpGeocoder)
                 Assert.Equal("Eiffel Tower", form.txtGeocoderPlace.Text)
                 Assert.Contains("Geocoder completed in ", form.txtGeocoderStatus.Text)
                 Assert.Contains("status=OK", form.txtGeocoderStatus.Text)
                 Assert.Equal("48.8583701", form.txtGeocoderLatitude.Text)
                 Assert.Equal("2.2944813", form.txtGeocoderLongitude.Text)
                 Assert.Contains("75007 Paris", form.txtGeocoderAddress.Text)
                 Assert.Contains(" timer is accurate to ", form.txtTimer.Text)
               End Sub)
    Finally
      ' Killed in Finally so that the service does not outlive a failed assertion.
      service.Kill()
    End Try
  End Sub

  <Fact>
  Public Sub AddinEntryIsFoundOrFixed()
    WithForm(Sub(form)
               Dim office = "Software\Microsoft\Office"
               ' With the whole Office tree gone, Addin can only report the tree as missing.
               Registry.CurrentUser.DeleteSubKeyTree(office, False)
               form.Addin(form.tbpAddin)
               Assert.Contains("ERROR in Addin: HKEY_CURRENT_USER\Software\Microsoft\Office not found.", form.txtMessages.Text)

               ' OPEN holds another add-in and OPEN1 holds the expected entry, so Addin finds it
               ' and writes no message.
               Using options = Registry.CurrentUser.CreateSubKey(office & "\16.0\Excel\Options")
                 options.SetValue("OPEN", "/R ""other.xll""")
                 options.SetValue("OPEN1", "/A ""GeodesiX""")
               End Using
               ' ClearAll empties the boxes, so each step sees only its own messages.
               form.ClearAll()
               form.Addin(form.tbpAddin)
               Assert.Contains("GeodesiX is correctly installed", form.txtAddinStatus.Text)
               Assert.Equal("", form.txtMessages.Text)

               Using options = Registry.CurrentUser.OpenSubKey(office & "\16.0\Excel\Options", True)
                 ' With OPEN1 removed the entry is missing. The fix is expected to write it back
                 ' under OPEN1, the next name after the taken OPEN.
                 options.DeleteValue("OPEN1")
               End Using
               form.ClearAll()
               form.Addin(form.tbpAddin)
               Assert.Contains("FIXED Excel 16 missing addin entry /A ""GeodesiX""", form.txtMessages.Text)
               Using options = Registry.CurrentUser.OpenSubKey(office & "\16.0\Excel\Options")
                 Assert.Equal("/A ""GeodesiX""", options.GetValue("OPEN1"))
               End Using
             End Sub)
  End Sub

  <Fact>
  Public Sub ActiveSetupEntryIsLookedFor()
    WithForm(Sub(form)
               Dim components = "Software\Microsoft\Active Setup\Installed Components"
               ' Deleting under HKLM is undone by WithForm, whose snapshot covers the Active Setup
               ' key.
               Registry.LocalMachine.DeleteSubKeyTree(components, False)
               form.ActiveInstall(form.tbpActiveInstall)
               Assert.Contains("ERROR in Active Install: Active Install missing", form.txtMessages.Text)

               ' An empty components key gives a "not found" status instead of an error message.
               Registry.LocalMachine.CreateSubKey(components).Close()
               form.ClearAll()
               form.ActiveInstall(form.tbpActiveInstall)
               Assert.Contains("Active Install entry for GeodesiX not found", form.txtActiveInstallStatus.Text)

               Using entry = Registry.LocalMachine.CreateSubKey(components & "\GeodesiX")
                 ' A stale StubPath is expected to be rewritten to the quoted installer path
                 ' followed by its arguments.
                 entry.SetValue("StubPath", "old")
               End Using
               form.ClearAll()
               form.ActiveInstall(form.tbpActiveInstall)
               Dim expected = """" & Utilities.GetExecutingPath_.GetExecutingPath() & "\UDFInstaller"" install GeodesiX"
               Assert.Contains("Changed to " & expected, form.txtMessages.Text)
               Using entry = Registry.LocalMachine.OpenSubKey(components & "\GeodesiX")
                 Assert.Equal(expected, entry.GetValue("StubPath"))
               End Using
             End Sub)
  End Sub

  <Fact>
  Public Sub WithoutExcelStartExcelSaysSoAndTheExcelTestFails()
    WithForm(Sub(form)
               ' StartExcel's not-installed box is dismissed by the closer timer and recorded in
               ' Boxes.
               form.StartExcel()
               Assert.Equal({"MS Office not installed"}, Boxes)
               ' ExcelTest still writes its first status line before it fails.
               form.ExcelTest(form.tbpExcel)
               Assert.Contains("Creating workbook", form.txtExcelStatus.Text)
               Assert.Contains("ERROR in Excel: System.NullReferenceException", form.txtMessages.Text)
             End Sub)
  End Sub

  <Fact>
  Public Sub LogsShowPresentFilesAndWarnOfMissingOnes()
    Dim folder = Path.Combine(Utilities.GetMyDocuments_.GetMyDocuments(), "Add-in Express")
    Dim present = Path.Combine(folder, "adxregistrator.log")
    Dim missing = Path.Combine(folder, "adxloader.log")
    ' Records whether the folder was made here, so that Finally deletes it only in that case.
    Dim made = Not Directory.Exists(folder)
    Directory.CreateDirectory(folder)
    ' The present log's old text is kept and the missing one is moved aside. The test then decides
    ' which of the two logs exists.
    Dim kept = If(File.Exists(present), File.ReadAllText(present), Nothing)
    If File.Exists(missing) Then File.Move(missing, missing & ".aside")
    Try
      File.WriteAllText(present, "registered by the test")
      WithForm(Sub(form)
                 form.Logs(form.tbpLogs)
                 Assert.Equal("registered by the test", form.rtbADXRegistrator.Text)
                 Assert.Contains("WARNING " & Utilities.GetMyDocuments_.GetMyDocuments() & "\Add-in Express\adxloader.log not found", form.txtMessages.Text)
                 Assert.Contains("Logging from", form.rtbNLog.Text)
               End Sub)
    Finally
      ' Restores the old log text or removes the test's file, brings back the moved log, and
      ' deletes the folder only if it was made here.
      If kept Is Nothing Then File.Delete(present) Else File.WriteAllText(present, kept)
      If File.Exists(missing & ".aside") Then File.Move(missing & ".aside", missing)
      If made Then Directory.Delete(folder)
    End Try
  End Sub

  <Fact>
  Public Sub ReportTitlesEachBoxByItsTagOrName()
    WithForm(Sub(form)
               form.txtGeocoderPlace.Text = "Eiffel Tower"
               ' With Tag cleared, the report titles this box by its control name, as asserted
               ' below.
               form.txtTimer.Tag = Nothing
               Dim file = Path.GetTempFileName
               form.Report(file)
               Dim lines = IO.File.ReadAllLines(file)
               IO.File.Delete(file)
               Assert.StartsWith("GeodesiX Troubleshooter Report generated ", lines(0))
               ' Section headings are indented two spaces, box titles four and box text six. For
               ' example, the "    Place" title is followed by "      Eiffel Tower".
               Dim geocoder = Array.IndexOf(lines, "  Geocoder")
               Assert.True(geocoder > 0)
               ' The search starts at the Geocoder heading, so a Place title in an earlier section
               ' is not matched.
               Assert.Equal("      Eiffel Tower", lines(Array.IndexOf(lines, "    Place", geocoder) + 1))
               Assert.Contains("    txtTimer", lines)
               Assert.Contains("    Errors", lines)
               Assert.Contains("    GeodesiX.log", lines)
             End Sub)
  End Sub

  ''' <summary>Runs job with a new temporary folder and the variable set to value(folder, its old
  ''' value); the variable is put back and the folder deleted afterwards.</summary>
  Private Shared Sub InFolder(variable As String, value As Func(Of String, String, String), job As Action(Of String))
    ' A new GUID in the name makes sure that no leftover folder is reused.
    Dim folder = Path.Combine(Path.GetTempPath, "TroubleShooter.Tests." & Guid.NewGuid.ToString)
    Directory.CreateDirectory(folder)
    Dim saved = System.Environment.GetEnvironmentVariable(variable)
    ' value receives both the folder and the old value. PATH can then be prepended to, while
    ' another variable is simply replaced.
    System.Environment.SetEnvironmentVariable(variable, value(folder, saved))
    Try
      job(folder)
    Finally
      System.Environment.SetEnvironmentVariable(variable, saved)
      ' Deleted recursively, together with everything the job wrote into it.
      Directory.Delete(folder, True)
    End Try
  End Sub

  <Fact>
  Public Sub ViewOpensTheReportInNotepad()
    ' A recording notepad, first on the PATH: it writes the file it was given, then that file's
    ' text, to notepad.seen.
    InFolder("PATH", Function(folder, old) folder & ":" & old,
             Sub(folder)
               Dim notepad = Path.Combine(folder, "notepad.exe")
               ' The script writes to a .tmp file and then renames it. notepad.seen therefore
               ' appears complete, never half-written, while the test polls for it.
               File.WriteAllText(notepad, "#!/bin/sh" & vbLf & "{ printf '%s\n' ""$1""; cat ""$1""; } > ""$0.tmp"" && mv ""$0.tmp"" ""$(dirname ""$0"")/notepad.seen""" & vbLf)
               ' The executable bit is needed for Process.Start to run the script as a program.
               Process.Start("chmod", "+x """ & notepad & """").WaitForExit()
               WithForm(Sub(form)
                          form.txtGeocoderPlace.Text = "Eiffel Tower"
                          form.ViewToolStripMenuItem.PerformClick()
                          Dim seen = Path.Combine(folder, "notepad.seen")
                          Dim watch = Stopwatch.StartNew
                          ' View returns without waiting for notepad, so the test waits up to 10
                          ' seconds for the output.
                          While Not File.Exists(seen) AndAlso watch.ElapsedMilliseconds < 10000
                            Thread.Sleep(50)
                          End While
                          Assert.Empty(Boxes)
                          Dim lines = File.ReadAllLines(seen)
                          ' The first line is the path View passed to notepad, and that file must
                          ' still exist.
                          Assert.True(File.Exists(lines(0)))
                          Assert.StartsWith("GeodesiX Troubleshooter Report generated ", lines(1))
                          Assert.Contains("      Eiffel Tower", lines)
                        End Sub)
             End Sub)
  End Sub

  <Fact>
  Public Sub SaveWritesTheReportToTheChosenFile()
    ' A unique temp path, which CloseBoxes types into the save dialog.
    SaveAs = Path.Combine(Path.GetTempPath, "TroubleShooter.Tests." & Guid.NewGuid.ToString & ".txt")
    Try
      WithForm(Sub(form)
                 form.SaveToolStripMenuItem.PerformClick()
                 Assert.Equal({"Save report as?"}, Boxes)
                 Assert.StartsWith("GeodesiX Troubleshooter Report generated ", File.ReadAllText(SaveAs))
                 Assert.Contains("Report written to " & SaveAs, form.txtMessages.Text)
               End Sub)
    Finally
      ' Deleted in Finally, whether or not the save succeeded.
      File.Delete(SaveAs)
    End Try
  End Sub

  <Fact>
  Public Sub SendHandsTheReportToTheMailClient()
    ' The mail folder is set to the temporary folder, so the mail written by Send can be read from
    ' there.
    InFolder("GEODESIX_MAIL_DIR", Function(folder, old) folder,
             Sub(folder)
               WithForm(Sub(form)
                          form.txtGeocoderPlace.Text = "Eiffel Tower"
                          form.SendToolStripMenuItem.PerformClick()
                          Assert.Empty(Boxes)
                          ' Single fails if Send wrote no mail file or more than one.
                          Dim mail = File.ReadAllText(Directory.GetFiles(folder, "mail-*.txt").Single)
                          ' Headers are separated by LF, and a blank line comes before the report
                          ' body.
                          Assert.StartsWith("To: support@troubleshooter.example <support@troubleshooter.example>" & vbLf &
                                            "Subject: GeodesiX troubleshooting report" & vbLf & vbLf &
                                            "GeodesiX Troubleshooter Report generated ", mail)
                          Assert.Contains("    Place" & vbLf & "      Eiffel Tower", mail)
                        End Sub)
             End Sub)
  End Sub
End Class
