''' <summary>
''' Windows Forms diagnostic window that checks a machine for the Excel add-in named by
''' GEODESIX_NAME, and can repair two registry settings the add-in depends on. RunTests drives the
''' work: it launches a fresh Excel and attaches to it over COM, then visits each tab in turn. Each
''' check calls SwitchTo and WorkOn before it writes lines through AddText, AddWarning or AddError.
''' Those helpers share the current tab, the current target box and the error, warning and fix
''' counters, which RunTests summarizes at the end. The menu handlers flatten every tab's rich text
''' boxes into a plain text report that the user can view, save or mail.
''' </summary>
Public Class mainform
  ''' <summary>
  ''' Probe address for proxy detection. Network compares the proxy's answer with this exact string,
  ''' so it must stay in the canonical form that Uri.AbsoluteUri produces, including the trailing
  ''' slash.
  ''' </summary>
  Private Const GOOGLEMAPS As String = "https://maps.google.com/"
  ''' <summary>
  ''' Compared ignoring case with Active Setup subkey names, and searched for as a case-sensitive
  ''' substring of Excel OPEN values in Addin.
  ''' </summary>
  Private Const GEODESIX_NAME As String = "GeodesiX"
  ''' <summary>
  ''' Counts of AddError and AddWarning calls in the current run; ClearAll resets them and RunTests
  ''' prints them in the summary.
  ''' </summary>
  Dim errors As Integer
  Dim warnings As Integer
  Dim excelpath As String = ""
  ''' <summary>
  ''' Incremented once for each registry value that Addin or ActiveInstall rewrites; a non-zero
  ''' count makes the summary tell the user to restart Excel.
  ''' </summary>
  Dim fixes As Integer
  ''' <summary>
  ''' Default target of AddText and the local box for AddError and AddWarning; WorkOn must set it
  ''' before any of these run, or they fail on a null box.
  ''' </summary>
  Dim WorkingOn As RichTextBox
  ''' <summary>
  ''' Set by SwitchTo. AddError uses its Text to name the tab in the messages box, so an error
  ''' raised before the first SwitchTo cannot be reported.
  ''' </summary>
  Dim CurrentTab As System.Windows.Forms.TabPage
  ''' <summary>
  ''' Stage label set by WorkOn; HandleError and HandleWarning insert it between the exception type
  ''' and the message.
  ''' </summary>
  Dim currentcomment As String = ""
  ''' <summary>
  ''' Late-bound Excel Application obtained in StartExcel. It is Nothing until then and again after
  ''' KillExcel, and while it is Nothing every member access on it throws, which the calling check
  ''' records.
  ''' </summary>
  Dim excel As Object
  ''' <summary>
  ''' Process launched by StartExcel, polled for its main window and killed by KillExcel.
  ''' </summary>
  Dim ExcelProcess As Process


#Region "Missing dot net functionality"


  <System.Runtime.InteropServices.DllImport("MAPI32.DLL")> Private Shared Function MAPISendMail(ByVal sess As IntPtr, ByVal hwnd As IntPtr, ByVal message As Utilities.MapiMessage, ByVal flg As Integer, ByVal rsv As Integer) As Integer
  End Function

#End Region

  ''' <summary>
  ''' Used by StartExcel to pass focus between this form and Excel's main window.
  ''' </summary>
  Private Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As IntPtr) As IntPtr


  ' see also
  ' http://www.codeproject.com/KB/reg/WhyVBRegistryIsObsolete.aspx

  Public Sub ActiveInstall(page As TabPage)
    '
    '   Reminder: Active Setup
    '   InstallAllUsers sets registry values which will cause Windows to re-write the HKCU\Software\Microsoft\Installer\Components at the next logon to the Windows session.
    '   https://technet.microsoft.com/en-us/library/cc775198(v=ws.10).aspx
    '

    Dim version As String = "?"
    Dim found As Boolean = False
    ' Each reported field starts as "?" so a value missing from the registry key still prints as a
    ' placeholder.
    Dim componentid As String = "?"
    Dim expected As String = "?"
    Dim stubpath As String = "?"
    Dim isinstalled As String = "?"
    Try
      SwitchTo(page)
      WorkOn(txtActiveInstallStatus)
      AddText("ActiveInstall not yet supported")

      Dim key As Microsoft.Win32.RegistryKey
      Dim iver As Integer = 0
      ' Repairing StubPath needs write access to HKLM; the check only warns here and carries on,
      ' and a refused write ends up in HandleError.
      If Not Utilities.Administrator_.Administrator() Then
        AddText("Not runnning as administrator; this might fail")
      End If
      key = Utilities.Registry.HKEYLocalMachine()
      ' Opened read-only; the matching child key is reopened writable below so StubPath can be
      ' repaired.
      key = key.OpenSubKey("Software\Microsoft\Active Setup\Installed Components", False)
      If key Is Nothing Then
        AddError("Active Install missing: 'HKEY_LOCAL_MACHINE_Software\Microsoft\Active Setup\Installed Components' not found")
        AddError("This is fatal and unresolvable. Only possible solution: Re-install Windows. Sorry.")
      Else
        ' Subkey names are compared ignoring case. The loop replaces key with the writable child
        ' and stops at the first match, so the code after it reads values from that child.
        For Each temp In key.GetSubKeyNames
          If String.Equals(temp, GEODESIX_NAME, StringComparison.OrdinalIgnoreCase) Then
            found = True
            key = key.OpenSubKey(temp, True)
            Exit For
          End If
        Next

        If found Then
          ' iver stays -1 when there is no Version value; when the value is present, TryParse sets
          ' it to the parsed number, or to 0 for non-numeric text.
          iver = -1
          ' Value names are matched case-sensitively, and any name not listed here is ignored.
          For Each value In key.GetValueNames
            If value = "Version" Then
              version = CStr(key.GetValue(value))
              Integer.TryParse(version, iver)
            End If
            If value = "ComponentID" Then
              componentid = CStr(key.GetValue(value))
            End If
            If value = "StubPath" Then
              stubpath = CStr(key.GetValue(value))
            End If
            If value = "IsInstalled" Then
              isinstalled = CStr(key.GetValue(value))
            End If
          Next
          AddText("Active Install entry for GeodesiX found")
          ' Expected command: the quoted path of the installer in this program's folder, followed
          ' by the install verb and the add-in name. For a folder C:\X this gives
          ' "C:\X\UDFInstaller" install GeodesiX. Any other text, even one that differs only in
          ' case or quoting, is overwritten.
          expected = """" & Utilities.GetExecutingPath_.GetExecutingPath() & "\UDFInstaller"" install GeodesiX"
          If stubpath <> expected Then
            AddWarning("  Incorrect StubPath " & stubpath)
            stubpath = expected
            key.SetValue("StubPath", stubpath, Microsoft.Win32.RegistryValueKind.String)
            AddWarning("  Changed to " & stubpath)
            fixes += 1
          End If
          ' The listing below shows the repaired StubPath, not the value originally read.
          AddText("Active Install entry for GeodesiX is now:")
          AddText("  Version     " & version)
          AddText("  ComponentID " & componentid)
          AddText("  StubPath    " & stubpath)
          AddText("  IsInstalled " & isinstalled)
        Else
          AddText("Active Install entry for GeodesiX not found (InstallAllUsers was never run).")
        End If
      End If

    Catch ex As Exception
      HandleError(ex)
    End Try
  End Sub

  Public Sub Addin(page As TabPage)
    Dim office As Microsoft.Win32.RegistryKey
    Dim options As Microsoft.Win32.RegistryKey
    Dim version As Double = 0
    Dim iteration As Integer
    Dim number As Integer
    Dim entry As String
    Dim installed As Boolean
    Dim anyversion As Boolean = False
    Try
      SwitchTo(page)
      WorkOn(txtAddinStatus)
      ' Only the current user's Office settings are inspected; each numeric subkey name, such as
      ' 16.0, is treated as an Office version.
      office = Utilities.Registry.HKEYCurrentUser().OpenSubKey("Software\Microsoft\Office", False)
      If office Is Nothing Then
        AddError("HKEY_CURRENT_USER\Software\Microsoft\Office not found.")
      Else
        For Each subkey As String In office.GetSubKeyNames
          ' Non-numeric subkeys are skipped. version keeps the last parsed number and is used only
          ' in messages.
          If Double.TryParse(subkey, version) Then
            options = office.OpenSubKey(subkey, False)
            If options IsNot Nothing Then
              ' Opened writable because a missing add-in entry is added here. A version without
              ' Excel\Options is skipped silently and does not count towards anyversion.
              options = options.OpenSubKey("Excel\Options", True)
            End If
            If options IsNot Nothing Then
              AddText("HKEY_CURRENT_USER\Software\Microsoft\Office\" & version & " found", txtAddinStatus)
              anyversion = True
              ' iteration tracks the highest OPEN suffix seen: -1 means no OPEN value has been
              ' found, and 0 means only a plain OPEN.
              iteration = -1
              installed = False
              entry = ""
              For Each value As String In options.GetValueNames
                ' Example: with values OPEN and OPEN2, neither naming the add-in, iteration ends
                ' at 2 and OPEN3 is written; with no OPEN values at all, the new entry is a plain
                ' OPEN.
                If value.StartsWith("OPEN", StringComparison.InvariantCultureIgnoreCase) Then
                  If CStr(options.GetValue(value)).Contains(GEODESIX_NAME) Then
                    entry = value
                    installed = True
                    Exit For
                  End If
                  ' Only an exact upper-case OPEN counts as suffix 0. Other names parse the text
                  ' after their first four characters, and names whose suffix is not an integer
                  ' are ignored for numbering.
                  If value = "OPEN" Then
                    iteration = 0
                  ElseIf Integer.TryParse(value.Substring(4), number) AndAlso number > iteration Then
                    iteration = number
                  End If
                End If
              Next
              ' A found entry is accepted whatever the rest of its command line says; the only
              ' check is that it contains the add-in name.
              If installed Then
                AddText("  GeodesiX is correctly installed at " & entry, txtAddinStatus)
              Else
                If iteration = -1 Then
                  entry = "OPEN"
                Else
                  entry = "OPEN" & (iteration + 1).ToString
                End If
                ' The new command gives the quoted add-in name after the /A switch.
                Dim command As String = "/A ""GeodesiX"""
                options.SetValue(entry, command)
                AddWarning("  FIXED Excel " & version & " missing addin entry " & command)
                fixes += 1
              End If
            End If
          End If
        Next
      End If
      ' Also reached when the Office key itself is missing, so that case logs two errors.
      If Not anyversion Then
        AddError("No valid versions of Microsoft Office detected under HKEY_CURRENT_USER\Software\Microsoft\Office")
      End If
    Catch ex As Exception
      HandleError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Writes to the current box and, prefixed with the tab name, to the messages box, then counts
  ''' one error.
  ''' </summary>
  Public Sub AddError(msg As String)
    AddText(msg, WorkingOn)
    AddText("ERROR in " & CurrentTab.Text & ": " & msg, txtMessages)
    errors = errors + 1
  End Sub

  ''' <summary>
  ''' Appends msg as a new line, with no leading line break when the box is empty. DoEvents repaints
  ''' so progress shows during long checks, but it also lets queued UI events run inside the caller.
  ''' </summary>
  Public Sub AddText(ByVal msg As String, Optional rtb As RichTextBox = Nothing)
    If rtb Is Nothing Then rtb = WorkingOn
    If rtb.Text = "" Then
      rtb.Text = msg
    Else
      rtb.Text = rtb.Text & vbCrLf & msg
    End If
    rtb.Invalidate()
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Leading spaces used for indentation in the tab box are trimmed for the messages box.
  ''' </summary>
  Public Sub AddWarning(msg As String)
    AddText(msg, WorkingOn)
    AddText("WARNING " & msg.TrimStart, txtMessages)
    warnings = warnings + 1
  End Sub


  ''' <summary>
  ''' Resets the run's counters and stage label, empties every rich text box on the form at any
  ''' depth, and sets all tab captions back to black.
  ''' </summary>
  Public Sub ClearAll()
    errors = 0
    warnings = 0
    fixes = 0
    currentcomment = ""
    ClearChildren(Me)
    Dim page As TabPage
    For Each page In tbcMain.TabPages
      page.ForeColor = Drawing.Color.Black
    Next
  End Sub

  ''' <summary>
  ''' Recurses through nested containers so that boxes inside panels or group boxes are cleared too.
  ''' </summary>
  Private Sub ClearChildren(parent As System.Windows.Forms.Control)
    For Each ctl As System.Windows.Forms.Control In parent.Controls
      If TypeOf ctl Is RichTextBox Then
        ctl.ResetText()
      End If
      If ctl.HasChildren Then
        ClearChildren(ctl)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Hides the progress display first so a failed check does not leave it showing, then records an
  ''' error with the exception type and the current stage label.
  ''' </summary>
  Public Sub HandleError(ex As Exception)
    StopProgress()
    AddError(ex.GetType.ToString & " " & currentcomment & " : " & ex.Message)
  End Sub

  ''' <summary>
  ''' Same as HandleError but counts a warning; Environment and Network use it for probes whose
  ''' failure should not count as an error.
  ''' </summary>
  Public Sub HandleWarning(ex As Exception)
    StopProgress()
    AddWarning(ex.GetType.ToString & " " & currentcomment & " : " & ex.Message)
  End Sub

  ''' <summary>
  ''' Waits while pumping messages. The loop runs until at least 1000 DoEvents calls are made and mS
  ''' milliseconds have passed, so Paws(0) still pumps 1000 times.
  ''' </summary>
  Public Sub Paws(mS As Integer)
    Dim count As Integer = 0
    Dim sw As New Stopwatch
    sw.Start()
    While (count < 1000 Or sw.ElapsedMilliseconds < mS)
      Application.DoEvents()
      count += 1
    End While
    sw.Reset()
  End Sub

  ''' <summary>
  ''' Shows the status label and progress bar, then pauses half a second so the display is seen;
  ''' every SwitchTo to a test tab costs that delay.
  ''' </summary>
  Public Sub StartProgress(msg As String)
    StatusProgress.Visible = True
    StatusLabel.Text = msg
    StatusLabel.Visible = True
    StatusProgress.Invalidate()
    StatusLabel.Invalidate()
    Paws(500)
  End Sub

  Public Sub StopProgress()
    StatusProgress.Visible = False
    StatusLabel.Visible = False
    StatusProgress.Invalidate()
    StatusLabel.Invalidate()
  End Sub

  ''' <summary>
  ''' Records the tab for AddError and brings it to the front; every tab except the summary also
  ''' starts the progress display.
  ''' </summary>
  Public Sub SwitchTo(tabpage As System.Windows.Forms.TabPage)
    If tabpage IsNot tbpSummary Then _
    StartProgress("Evaluating " & tabpage.Text)
    CurrentTab = tabpage
    tbcMain.SelectedTab = tabpage
    tabpage.Invalidate()
  End Sub

  ''' <summary>
  ''' Sets where AddText writes by default and the stage label used in error messages; leaving out
  ''' comment clears the label.
  ''' </summary>
  Public Sub WorkOn(ctl As RichTextBox, Optional comment As String = "")
    WorkingOn = ctl
    currentcomment = comment
  End Sub

  Public Sub Environment(page As System.Windows.Forms.TabPage)
    SwitchTo(page)
    Try
      ' Each probe has its own Try, so a failure is recorded as a warning and the remaining fields
      ' are still filled.
      WorkOn(txtWinVersion)
      'Environment.OSVersion is only an approximate of the true Windows version
      txtWinVersion.Text = System.Environment.OSVersion.VersionString
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtArchitecture)
      Dim processBit As String
      'Determine what OS sees as process width 32/64
      If System.Environment.Is64BitOperatingSystem Then
        processBit = "64-bit OS"
      Else
        processBit = "32-bit OS"
      End If
      If System.Environment.Is64BitProcess Then
        processBit &= ", 64-bit process"
      Else
        processBit &= ", 32-bit process"
      End If
      txtArchitecture.Text = processBit
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtXlVersion)
      ' Late-bound call on the Excel object; it throws when StartExcel did not attach, and that
      ' becomes a warning.
      txtXlVersion.Text = excel.version
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtMyDocuments)
      txtMyDocuments.Text = Utilities.GetMyDocuments_.GetMyDocuments()
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtXLPath)
      txtXLPath.Text = excel.path
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtGeodesiXVersion)
      ' Using these types loads their assemblies, so the loop below lists them, with versions,
      ' among everything loaded in the AppDomain. A failed construction skips the listing.
      Dim gm As New GeodesiX.GoogleMap
      Dim ge As New GeodesiX.GeodesiXEXL
      Dim geo As New Geodesics.Geodesic(context, GeodesiX.MyRegistry.RegistryValue("Key"))
      Dim assembly As System.Reflection.Assembly
      For Each assembly In System.AppDomain.CurrentDomain.GetAssemblies
        AddText(assembly.FullName, txtGeodesiXVersion)
      Next

    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtGeodesiXPath)
      txtGeodesiXPath.Text = Utilities.GetExecutingPath_.GetExecutingPath()
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtUserID)
      txtUserID.Text = System.Environment.UserDomainName & "\" & System.Environment.UserName
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtAdministrator)
      txtAdministrator.Text = Utilities.Administrator_.Administrator().ToString
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtWindowsCulture)
      txtWindowsCulture.Text = System.Threading.Thread.CurrentThread.CurrentCulture.DisplayName
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtOfficeCulture)
      ' Builds a CultureInfo from the numeric language ID that Excel reports; an ID unknown to
      ' .NET throws and is logged as a warning.
      Dim officeCulture As New System.Globalization.CultureInfo(CInt(excel.LanguageSettings.LanguageID(2)))
      txtOfficeCulture.Text = officeCulture.DisplayName
    Catch ex As Exception
      HandleWarning(ex)
    End Try
  End Sub

  Public Sub ExcelTest(page As System.Windows.Forms.TabPage)
    'Success in Excel will have the geodesic query response placed in outcells:
    'A 	  B 	            C 	        D
    'return status 	latitude 	longitude
    '"OK" 	46.2279107 	  6.1081242

    'Failures (and in-progress results) will have the outcells filled in with ''see documentation for meaning
    'A 		  B 	          C 	      D
    'return status 	latitude 	longitude
    '"ERROR" 	#N/A 	      #N/A 	    
    'return error message
    'Geodesics Geocoding Error: HTTP 'user-agent' error
    SwitchTo(page)
    Try
      WorkOn(txtExcelStatus)
      AddText("Creating workbook")
      Dim wb As Object
      Dim ws As Object
      Dim vError As String
      Dim vLat As String
      Dim vLong As String
      ' Adds a blank workbook to the attached Excel; the cells below are written on its active
      ' sheet.
      wb = excel.Workbooks.Add
      ws = excel.ActiveSheet

      StartProgress("Injecting formulas...")
      'Spy on result cells for 10 seconds; after that give up
      Dim watch As New Stopwatch
      Dim success As Boolean
      watch.Start()
      ' Row 1 holds the field names. Each formula takes its field from row 1 and the place from
      ' column A, so B2, C2 and D2 request status, latitude and longitude for A2.
      SetCellValue(ws, 1, 2, "status")
      SetCellValue(ws, 1, 3, "latitude")
      SetCellValue(ws, 1, 4, "longitude")

      SetCellFormula(ws, 2, 1, "Geneva, Switzerland")
      SetCellFormula(ws, 2, 2, "=Geocode(B$1,$A2)")
      SetCellFormula(ws, 2, 3, "=Geocode(C$1,$A2)")
      SetCellFormula(ws, 2, 4, "=Geocode(D$1,$A2)")

      ' Polls the three result cells until B2 reads OK and both coordinates are numeric, or until
      ' 10 seconds have passed since the stopwatch started before the writes; each pass waits at
      ' least 50 ms through Paws.
      success = False
      Do
        Application.DoEvents()
        Paws(50)
        vError = GetCellValue(ws, 2, 2)
        vLat = GetCellValue(ws, 2, 3)
        vLong = GetCellValue(ws, 2, 4)
        success = (vError = "OK" AndAlso Utilities.IsNumeric_.IsNumeric(vLat) AndAlso Utilities.IsNumeric_.IsNumeric(vLong))
      Loop Until watch.ElapsedMilliseconds > 10000 OrElse success
      Dim elapsed As Long = watch.ElapsedMilliseconds
      If success Then
        AddText("Geocode for 'Geneva, Switzerland' successful within Excel, elapsed = " & elapsed & " mS")
        AddText("  Status " & vError)
        AddText("  Latitude " & vLat)
        AddText("  Longitude " & vLong)
      Else
        ' Logs B2's displayed text, which carries the returned status, before the timeout goes to
        ' HandleError.
        AddText(String.Format("=Geocode(B$1,$A2) returned {0}", ws.cells(2, 2).text))
        Throw New TimeoutException("Geocode for 'Geneva, Switzerland' within Excel failed, timeout after " & elapsed & " mS")
      End If
      ' Closing with False discards the test workbook without a save prompt; KillExcel later ends
      ' Excel itself.
      wb.Close(False)
      StopProgress()

    Catch ex As Exception
      HandleError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Reads Value2, retrying after each failure and rethrowing the eleventh. It waits 100 ms between
  ''' tries only when the COM error message contains one of the two listed codes; otherwise it
  ''' retries at once.
  ''' </summary>
  Private Function GetCellValue(ws As Object, r As Integer, c As Integer) As Object
    'Read a cell value from Excel, trying repeatedly in the face of competing requests
    Dim success As Boolean = False
    Dim attempt As Integer = 0
    Dim value As Object = Nothing
    While Not success
      Try
        value = ws.Cells(r, c).Value2
        success = True
      Catch ex As Exception
        attempt += 1
        If attempt > 10 Then Throw ex
        If ex.Message.Contains("80010001") OrElse ex.Message.Contains("800AC472") Then
          Paws(100)
        End If
      End Try
    End While
    Return value
  End Function

  ''' <summary>
  ''' Same retry rule as GetCellValue, writing the text through the cell's Value.
  ''' </summary>
  Private Sub SetCellFormula(ws As Object, r As Integer, c As Integer, v As String)
    'Write a cell formula, trying repeatedly in the face of competing requests
    Dim success As Boolean = False
    Dim attempt As Integer = 0
    While Not success
      Try
        ws.Cells(r, c).Value = v
        success = True
      Catch ex As Exception
        attempt += 1
        If attempt > 10 Then Throw ex
        If ex.Message.Contains("80010001") OrElse ex.Message.Contains("800AC472") Then
          Paws(100)
        End If
      End Try
    End While
  End Sub

  ''' <summary>
  ''' Same retry rule, writing the text through the cell's Formula property.
  ''' </summary>
  Private Sub SetCellValue(ws As Object, r As Integer, c As Integer, v As String)
    'Write a cell formula, trying repeatedly in the face of competing requests
    Dim success As Boolean = False
    Dim attempt As Integer = 0
    While Not success
      Try
        ws.Cells(r, c).Formula = v
        success = True
      Catch ex As Exception
        attempt += 1
        If attempt > 10 Then Throw ex
        If ex.Message.Contains("80010001") OrElse ex.Message.Contains("800AC472") Then
          Paws(100)
        End If
      End Try
    End While
  End Sub

  '-----------------------------------
  '             Geocoder
  '-----------------------------------


  ' find SynchronizationContext at start before it is set to null

  Private WithEvents geodesic As Geodesics.Geodesic


  ''' <summary>
  ''' Status of the last completed geocode. Geocoder clears it before each query and polls until the
  ''' completion handler fills it.
  ''' </summary>
  Private GeocodeResult As String = ""
  ''' <summary>
  ''' Started just before the query and read by the completion handler to report the elapsed time.
  ''' </summary>
  Dim sw As Stopwatch
  ''' <summary>
  ''' Context captured on the form's thread; it is passed to the Geodesic object, and both event
  ''' handlers post through it.
  ''' </summary>
  Dim context As System.Threading.SynchronizationContext = Nothing

  Private Delegate Sub IdleCallback()
  Private Delegate Sub StartingCallback(GeocodeComplete As Object)
  Private Delegate Sub CompletedCallback(GeodesicCompleted As Object)

  Public Sub Geocoder(page As System.Windows.Forms.TabPage)
    Try
      SwitchTo(page)
      WorkOn(txtGeocoderPlace)
      txtGeocoderPlace.Text = "Eiffel Tower"
      WorkOn(txtGeocoderStatus, "Setup")
      Dim query As Geodesics.Query
      Dim timedOut As Boolean = False
      ' Captured here because Geocoder runs on the UI thread, where Current is the Windows Forms
      ' context, whose Post routes work to the message loop; the fallback base context posts to
      ' the thread pool instead.
      context = System.Threading.SynchronizationContext.Current
      If context Is Nothing Then context = New System.Threading.SynchronizationContext
      Dim gm As New GeodesiX.GoogleMap
      geodesic = New Geodesics.Geodesic(context, GeodesiX.MyRegistry.RegistryValue("Key"))

      query = New Geodesics.GeoQuery(txtGeocoderPlace.Text, 15)
      ' Must be cleared before Run, or a status left from an earlier query would end the wait loop
      ' immediately.
      GeocodeResult = ""
      sw = New Stopwatch
      ' Nanoseconds per tick: with a 10,000,000 Hz counter, 1,000,000,000 / 10,000,000 = 100 nS.
      ' The conversion to Long rounds fractional results.
      Dim granularity As Long = 1000000000 / Stopwatch.Frequency
      Dim hires As String
      Dim comment2 As String
      ' If true then high-resolution performance counter exists 
      If Stopwatch.IsHighResolution Then
        ' Uses the QueryPerformanceCounter  
        hires = "High-resolution "
        comment2 = " Nice system you've got there!"
      Else
        ' Uses the timeGetTime in Windows Multimedia,  
        ' DateTime.Ticks in .NET 
        ' or the Environment.TickCount in .NET 
        hires = "Low-resolution "
        comment2 = " Time for a new PC?"
      End If
      Dim frequency As Double
      frequency = Stopwatch.Frequency
      ' Converts Hz to MHz truncated to two decimals: 3,579,545 Hz gives Int(357.9545) = 357,
      ' which is shown as 3.57 MHz.
      frequency = Int(frequency / 10000) / 100
      AddText(hires & frequency & " MHz timer is accurate to " & granularity & " nS." & comment2, txtTimer)
      sw.Start()
      WorkOn(txtGeocoderStatus, "Querying")
      geodesic.Run(query)
      ' DoEvents lets the posted Starting and Completed callbacks run on this thread while it
      ' waits. The loop gives up after 10 seconds, and a query whose Status is empty also waits
      ' out the full time.
      Do
        Application.DoEvents()
        System.Threading.Thread.Sleep(100)
        If sw.ElapsedMilliseconds > 10000 Then
          timedOut = True
          Exit Do
        End If
      Loop Until GeocodeResult <> ""
      Dim elapsed As Long = sw.ElapsedMilliseconds
      sw.Reset()
      ' The timeout is thrown so that HandleError records it with the Querying stage label.
      If timedOut Then Throw New TimeoutException("Geocode timed out after " & elapsed & " mS")
    Catch ex As Exception
      HandleError(ex)
    End Try
  End Sub


  Private Sub GeodesicStarting(ByVal query As Geodesics.Query) Handles geodesic.Starting
    ' The text update is posted through the captured context instead of being done in the event
    ' handler, so it runs where the form's controls live.
    context.Post(AddressOf GeocodeStarting, query)
  End Sub

  Private Sub GeocodeStarting(ByVal query As Geodesics.Query)
    AddText("Geocoder starting for " & query.Field("location"), txtGeocoderStatus)
  End Sub
  Private Sub GeodesicComplete(ByVal query As Geodesics.Query) Handles geodesic.Completed
    context.Post(AddressOf GeodesicCompleted, query)
  End Sub

  ''' <summary>
  ''' Fills the result boxes and sets GeocodeResult last, so the wait loop in Geocoder sees
  ''' completion only after the boxes are written.
  ''' </summary>
  Private Sub GeodesicCompleted(ByVal query As Geodesics.Query)
    AddText("Geocoder completed in " & sw.ElapsedMilliseconds & " mS, status=" & query.Status, txtGeocoderStatus)
    AddText(query.Field("latitude").ToString, txtGeocoderLatitude)
    AddText(query.Field("longitude").ToString, txtGeocoderLongitude)
    AddText(query.Field("formatted_address").ToString, txtGeocoderAddress)
    GeocodeResult = query.Status
  End Sub

  ''' <summary>
  ''' Asks the attached Excel to quit and drops the COM reference. It then kills the launched
  ''' process, ignoring any error, and finally kills every process named EXCEL, including ones the
  ''' user opened.
  ''' </summary>
  Public Sub KillExcel()
    If excel IsNot Nothing Then
      excel.Quit()
      Paws(500)
      excel = Nothing
      Try
        ExcelProcess.Kill()
      Catch ex2 As Exception
      End Try
    End If
    Paws(500)
    For Each proc As Process In Process.GetProcessesByName("EXCEL")
      Try
        proc.Kill()
      Catch ex As Exception
      End Try
    Next
  End Sub

  Public Sub Logs(page As System.Windows.Forms.TabPage)
    Try
      SwitchTo(page)
      WorkOn(rtbADXRegistrator)
      ' Three log files are read from the user's documents folder; a missing file is a warning,
      ' not an error.
      Dim logfile As String = Utilities.GetMyDocuments_.GetMyDocuments() & "\Add-in Express\adxregistrator.log"
      If My.Computer.FileSystem.FileExists(logfile) Then
        LoadLog(logfile, rtbADXRegistrator)
      Else
        AddWarning(logfile & " not found")
      End If

      WorkOn(rtbADXLoader)
      logfile = Utilities.GetMyDocuments_.GetMyDocuments() & "\Add-in Express\adxloader.log"
      If My.Computer.FileSystem.FileExists(logfile) Then
        LoadLog(logfile, rtbADXLoader)
      Else
        AddWarning(logfile & " not found")
      End If
      WorkOn(rtbNLog)
      logfile = Utilities.GetMyDocuments_.GetMyDocuments() & "\GeodesiX\GeodesiX.log"
      If My.Computer.FileSystem.FileExists(logfile) Then
        LoadLog(logfile, rtbNLog)
      Else
        AddWarning(logfile & " not found")
      End If

    Catch ex As Exception
      HandleError(ex)
    End Try
  End Sub
  ''' <summary>
  ''' Replaces the box's whole text with the file's contents instead of appending through AddText.
  ''' </summary>
  Public Sub LoadLog(path As String, rtb As RichTextBox)
    Dim sr As New System.IO.StreamReader(path)
    Dim log As String = sr.ReadToEnd()
    sr.Close()
    rtb.Text = log
  End Sub

  Public Sub Network(page As System.Windows.Forms.TabPage)
    SwitchTo(page)
    Try
      WorkOn(txtIpAddress)
      ' An empty host name returns this machine's own addresses. Only IPv4 addresses that are
      ' neither loopback nor in the 169.254 link-local range are listed.
      For Each address As System.Net.IPAddress In System.Net.Dns.GetHostAddresses("")
        If address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso Not System.Net.IPAddress.IsLoopback(address) AndAlso Not address.ToString.StartsWith("169.254.") Then
          AddText(address.ToString, txtIpAddress)
        End If
      Next
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtProxy)
      Dim proxy As System.Net.IWebProxy = System.Net.WebRequest.DefaultWebProxy
      If proxy Is Nothing Then
        txtProxy.Text = "Unable to detect web proxy configuration"
      Else
        ' GetProxy returns the destination itself when requests to it bypass the proxy, so
        ' equality with GOOGLEMAPS means a direct connection.
        Dim proxyuri As Uri = proxy.GetProxy(New Uri(GOOGLEMAPS))
        If proxyuri.AbsoluteUri = GOOGLEMAPS Then
          txtProxy.Text = "No proxy detected = direct Internet connection"
          txtProxyPort.Text = ""
        Else
          txtProxy.Text = proxyuri.AbsoluteUri
          txtProxyPort.Text = CStr(proxyuri.Port)
        End If
      End If
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      WorkOn(txtDNS)
      ' Only adapters that are up contribute DNS servers; a server listed by several adapters
      ' appears once for each of them.
      For Each adapter As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
        If adapter.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up Then
          For Each dnsaddress As System.Net.IPAddress In adapter.GetIPProperties.DnsAddresses
            AddText(dnsaddress.ToString, txtDNS)
          Next
        End If
      Next
    Catch ex As Exception
      HandleWarning(ex)
    End Try

    Try
      ' Resolves a public host name to check DNS from end to end; unlike the other network probes,
      ' its failure counts as an error.
      WorkOn(TxtHostIP)
      AddText("www.google.com", txtHost)
      For Each hostaddress As System.Net.IPAddress In System.Net.Dns.GetHostAddresses("www.google.com")
        AddText(hostaddress.ToString, TxtHostIP)
      Next
    Catch ex As Exception
      HandleError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Overwrites file with a header line, then writes each tab's caption. For each rich text box
  ''' placed directly on a tab it writes the box's Tag, or else its Name, followed by its indented
  ''' lines; boxes inside nested containers are not written.
  ''' </summary>
  Public Sub Report(file As String)
    Dim writer As New System.IO.StreamWriter(file)
    With writer
      .WriteLine("GeodesiX Troubleshooter Report generated " & DateTime.Now.ToShortDateString & " " & DateTime.Now.ToShortTimeString)
    End With
    For Each page As TabPage In tbcMain.TabPages
      writer.WriteLine(" ")
      writer.WriteLine("  " & page.Text)
      For Each ctl As Control In page.Controls
        If TypeOf ctl Is RichTextBox Then
          Dim rtb As RichTextBox = DirectCast(ctl, RichTextBox)
          Dim title As String
          If rtb.Tag Is Nothing Then
            title = rtb.Name
          Else
            title = CStr(rtb.Tag)
          End If
          writer.WriteLine("    " & title)
          For Each line As String In rtb.Lines
            writer.WriteLine("      " & line)
          Next
        End If
      Next
    Next
    writer.Close()
  End Sub

  Public Sub RunTests()
    ' Run again is off until the run ends, as AddText's DoEvents would let a click on it start a
    ' second run inside this one.
    RunToolStripMenuItem.Enabled = False
    Try
      WorkOn(txtMessages)
      ' The order matters: Environment and ExcelTest use the Excel object that StartExcel
      ' attaches, and KillExcel follows the last of them.
      ClearAll()
      StartExcel()
      Environment(tbpEnvironment)
      Network(tbpNetwork)
      Geocoder(tbpGeocoder)
      Addin(tbpAddin)
      ActiveInstall(tbpActiveInstall)
      ExcelTest(tbpExcel)
      KillExcel()
      Logs(tbpLogs)
      StopProgress()
      WorkOn(txtMessages)
      AddText(errors & " error(s)")
      AddText(warnings & " warning(s)")
      AddText(fixes & " fixe(s)")
      ' The summary adds one advice line: all clear; otherwise restart Excel when something was
      ' repaired; otherwise ask for a report when errors remain. Warnings alone add no advice.
      If errors + warnings + fixes = 0 Then
        AddText("GeodesiX seems to be working correctly", txtMessages)
      ElseIf fixes > 0 Then
        AddText("Start Excel again and see if the problem is fixed.", txtMessages)
      ElseIf errors > 0 Then
        AddText("Please send a report.", txtMessages)
        ReportToolStripMenuItem.ShowDropDown()
      End If
      SwitchTo(tbpSummary)
    Catch ex As Exception
      ' An exception that reaches here, such as StartExcel not finding Excel's window, ends the
      ' whole run and skips the remaining checks.
      StopProgress()
      AddText("RunTests failed " & ex.Message, txtMessages)
    Finally
      RunToolStripMenuItem.Enabled = True
    End Try
  End Sub

  Public Sub StartExcel()
    ' GetUpperBound(0) is -1 for an empty array, so the confirmation appears only when an Excel
    ' process is already running. Cancel leaves Excel unattached, and the later Excel checks
    ' record failures.
    If Process.GetProcessesByName("EXCEL").GetUpperBound(0) < 0 OrElse Utilities.Msgs_.ShowBox("This will kill all Excel applications, without saving!" & vbCrLf & "Proceeed ?", "Excel might be active!", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) = System.Windows.Forms.DialogResult.OK Then
      StartProgress("Locating Excel version...")
      excelpath = Utilities.GetExcelPath_.GetExcelPath()
      StopProgress()
      If excelpath = "" Then
        Utilities.Msgs_.ShowBox("Can't find EXCEL.EXE in Program Files!", "MS Office not installed", MessageBoxButtons.OK, MessageBoxIcon.None)
        Exit Sub
      End If
      StartProgress("Starting Excel...")
      KillExcel()
      ' Starts Excel with the /e switch through the shell.
      Dim psi As New ProcessStartInfo(excelpath)
      psi.Arguments = "/e"
      psi.UseShellExecute = True
      psi.RedirectStandardError = False
      psi.WindowStyle = ProcessWindowStyle.Normal
      psi.CreateNoWindow = False
      ExcelProcess = Process.Start(psi)
      ' Waits five seconds, then polls about once a second for the main window for up to about 15
      ' more seconds; if no window appears, the exception aborts RunTests.
      Paws(5000)
      Dim mainwindow As IntPtr
      Dim watch As New Stopwatch
      watch.Start()
      Do
        Paws(1000)
        mainwindow = ExcelProcess.MainWindowHandle
      Loop Until mainwindow.ToInt64 <> 0 Or watch.ElapsedMilliseconds > 15000
      watch.Reset()
      If mainwindow.ToInt64 = 0 Then
        Throw New InvalidOperationException("Excel failed to create its MainWindowHandle!")
      End If
      ' Focus passes to Excel and back before attaching; GetActiveObject reads the Running Object
      ' Table and throws when no Excel is registered there.
      SetForegroundWindow(Me.Handle)
      Paws(100)
      SetForegroundWindow(mainwindow)
      Paws(100)
      SetForegroundWindow(Me.Handle)
      Paws(100)
      excel = System.Runtime.InteropServices.Marshal.GetActiveObject("Excel.Application")
      StopProgress()
    End If
  End Sub

#Region "Custom events"


  ''' <summary>
  ''' Starts the logger once, after the designer's controls exist.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' ADD ANY CUSTOM INITIALIZATION AFTER THE InitializeComponent CALL IN THIS PROCEDURE. 
    Utilities.CustomLog.StartLogger(True)
  End Sub

  Private Sub RunToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RunToolStripMenuItem.Click
    Try
      RunTests()
    Catch ex As Exception
      StopProgress()
      Utilities.Msgs_.ShowBox(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Try
  End Sub

  Private Sub QuitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitToolStripMenuItem.Click
    Me.Close()
  End Sub


  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    ' Disables itself first so that the tick runs the tests only once, as an automatic first run.
    Timer1.Enabled = False
    Try
      RunTests()
    Catch ex As Exception
      StopProgress()
      Utilities.Msgs_.ShowBox(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Try
  End Sub

  Private Sub ViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ViewToolStripMenuItem.Click
    'Notepad.exe Temp file containing report
    Dim f_txt As String
    Try
      ' The report goes to a fresh temporary file that is opened in Notepad; the file stays in the
      ' temp folder afterwards.
      f_txt = My.Computer.FileSystem.GetTempFileName
      Report(f_txt)
      Utilities.Shell_.Shell("notepad.exe", """" & f_txt & """", ProcessWindowStyle.Minimized, False, False, -1)
    Catch ex As Exception
      StopProgress()
      Utilities.Msgs_.ShowBox(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Try
  End Sub

  Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
    'Save report to a file chosen by the user
    Dim f_txt As String
    Try
      With New SaveFileDialog
        ' OverwritePrompt makes the dialog confirm before Report replaces an existing file.
        .OverwritePrompt = True
        .Title = "Save report as?"
        .FileName = "geodesix.report.txt"
        If (.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
          f_txt = .FileName
          Report(f_txt)
          AddText("Report written to " & .FileName, txtMessages)
        End If
      End With
    Catch ex As Exception
      StopProgress()
      Utilities.Msgs_.ShowBox(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Try
  End Sub

  Private Sub SendToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SendToolStripMenuItem.Click
    'Email temp file containing report
    Dim f_txt As String
    Try
      Dim cont As String
      Dim sr As IO.StreamReader
      ' The report is read back into memory and its temporary file deleted before mailing, so the
      ' mail body carries the text itself rather than an attachment.
      f_txt = My.Computer.FileSystem.GetTempFileName
      Report(f_txt)
      sr = New IO.StreamReader(f_txt)
      cont = sr.ReadToEnd()
      sr.Close()
      My.Computer.FileSystem.DeleteFile(f_txt)
      ' Opens a mail window addressed to a fixed recipient through MAPI; on any failure, the user
      ' is told to save the report and mail it by hand.
      With New Utilities.MAPI
        .AddRecipientTo("support@troubleshooter.example")
        .SendMailPopup("GeodesiX troubleshooting report", cont)
      End With
    Catch ex As Exception
      StopProgress()
      Utilities.Msgs_.ShowBox(ex.Message & vbCrLf & "Use Report->Save and send it by email to support@troubleshooter.example", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Try
  End Sub

#End Region

End Class
