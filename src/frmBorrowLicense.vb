''' <summary>
''' Lets the user pick installed plug-in applications from a checked list and then borrow their
''' network licenses until a date chosen on the calendar, or return borrowed ones. On load it
''' records the assembly folder and the plug-in root folders, then loadUp runs a purge, builds the
''' list from setup.setupUp and marks entries whose feature code appears in the per-user borrow
''' registry values. Borrowing first checks out every selected license, then for each app runs
''' lmborrow through a cmd.exe child in the assembly folder, checks the license in and out again,
''' and clears the borrow setting. Shared fields carry the folder, the latest checkout status, the
''' latest command output and the collected messages between these methods.
''' </summary>
Public Class frmBorrowLicense


    ''' <summary>
    ''' Each cmd.exe session changes into this folder before running lmborrow, so cmd looks for the
    ''' tool there before searching PATH.
    ''' </summary>
    Public Shared dir As String = Nothing
    ''' <summary>
    ''' Holds the borrow date in dd-MMM-yyyy form; btnBorrow_Click sets it and nothing in this class
    ''' reads it.
    ''' </summary>
    Public Shared selDate As String = Nothing
    ''' <summary>
    ''' Each cmd.exe session overwrites this with its whole output, so it holds only the most recent
    ''' run.
    ''' </summary>
    Public Shared strg As String = Nothing
    ''' <summary>
    ''' InitializeLicense sets this from CheckOut, and zero means success; btnBorrow_Click tests it
    ''' right after each call.
    ''' </summary>
    Public Shared stat As Integer = 0
    Public Shared appDataCSVPath As String = Nothing
    ''' <summary>
    ''' Every checkout attempt appends a line here and nothing clears it, so it grows for as long as
    ''' the process runs.
    ''' </summary>
    Public Shared resMsg As String = Nothing

    ''' <summary>
    ''' Form1_Load fills these roots before the first loadUp; CheckIfInstalled and
    ''' getCustomBuildInstallPrograms both search them.
    ''' </summary>
    Public Shared appPaths As List(Of String) = Nothing
    ''' <summary>
    ''' Each loadUp replaces this list, and the name and feature-code lookups below all search it.
    ''' </summary>
    Public Shared appInfoList As List(Of AppInfo) = Nothing

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This path must be set before loadUp, because the purge in loadUp already changes into
        ' this folder.
        dir = System.IO.Path.GetDirectoryName([System].Reflection.Assembly.GetExecutingAssembly().Location)
        Me.lblDate.Text = MonthCalendar1.TodayDate.ToString("MMM-dd-yyyy")
        appPaths = New List(Of String)
        appPaths.Add("C:\ProgramData\Autodesk\ApplicationPlugins")
        appPaths.Add("C:\Program Files\Autodesk\ApplicationPlugins")
        appPaths.Add("C:\Program Files (x86)\Autodesk\ApplicationPlugins")
        ' The per-user roaming root is built from the current user name, so it points at the
        ' profile of whoever runs the form.
        appPaths.Add("C:\Users\" + Environment.UserName + "\AppData\Roaming\Autodesk\ApplicationPlugins")
        loadUp()

    End Sub

    Private Sub loadUp()
        ' The DataSource assignment at the end rebinds the list, so its old items and check marks
        ' do not carry over.
        If (appList.Items.Count > 0) Then appList.Items.Clear()
        appInfoList = New List(Of AppInfo)
        appInfoList = setup.setupUp()

        ' The purge runs before the borrow checks below, so their registry reads happen after it.
        purgeBorrowedLicenses()
        Dim tempList As New List(Of String)
        For Each appItem In appInfoList
            ' Apps from setup appear only if one of the roots holds their folder, and borrowed
            ' ones get the " - BORROWED" suffix that the button handlers test for.
            If (CheckIfInstalled(appItem.appName)) Then
                If (checkIfBorrowed(appItem.appFeatCode) = False) Then
                    tempList.Add(appItem.appName)
                Else
                    tempList.Add(appItem.appName & " - BORROWED")
                End If

            End If
        Next

        ' Apps found as DLLs inside the suite bundle are added a second time, so the same name can
        ' appear twice here.
        For Each appName In getCustomBuildInstallPrograms()
            Dim featCode = getFeatCode(appName)
            If (featCode <> "<NONE>") Then
                If (checkIfBorrowed(featCode) = False) Then
                    tempList.Add(appName)
                Else
                    tempList.Add(appName & " - BORROWED")
                End If
            End If

        Next
        ' Distinct drops exact repeats only; "X" and "X - BORROWED" are different strings and both
        ' stay.
        If (tempList.Count > 1) Then
            tempList.Sort()
            appList.DataSource = tempList.Distinct.ToList
        Else
            appList.DataSource = tempList
        End If

    End Sub

    Private Sub MonthCalendar1_DateChanged(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateChanged
        Me.lblDate.Text = MonthCalendar1.SelectionStart.ToString("MMM-dd-yyyy")
    End Sub

    Private Sub btnBorrow_Click(sender As Object, e As EventArgs) Handles btnBorrow.Click
        Dim borrowpath As String = Environment.GetEnvironmentVariable("FLEXRTC_License_File")
        ' The label shows MMM-dd-yyyy, but lmborrow is given day first, month name second, then
        ' the four-digit year.
        Dim borrowDate As String = MonthCalendar1.SelectionStart.ToString("dd-MMM-yyyy")
        selDate = borrowDate
        Dim borrowedAlready As New List(Of String)
        ' First pass: check out every selected app that is not yet borrowed. Any nonzero status
        ' ends the whole click before any lmborrow command runs.
        For Each item In appList.CheckedItems
            Dim prodName As String = item
            If (prodName.Contains(" - BORROWED") = False) Then
                Dim featCode As String = getFeatCode(prodName)
                InitializeLicense(featCode)
                If (stat <> 0) Then
                    MsgBox((errorMsg(3) + vbNewLine & "Status: " + CStr(stat)), vbCritical, "Borrow Network License")
                    Return
                End If
            Else
                ' Rows already marked as borrowed are skipped in both passes and only counted for
                ' the message at the end.
                borrowedAlready.Add(prodName)
            End If
        Next
        ' Second pass: for each app, set a borrow period, make a fresh checkout while it is in
        ' force, then clear the setting.
        For Each item In appList.CheckedItems
            Dim prodName As String = item
            If (prodName.Contains(" - BORROWED") = False) Then
                Try
                    Using prc As New Process()
                        ' Standard input and output are redirected so the commands can be scripted
                        ' and the output read; .NET only allows redirection when UseShellExecute
                        ' is False.
                        prc.StartInfo = New ProcessStartInfo("cmd.exe") With {
                    .UseShellExecute = False,
                    .RedirectStandardInput = True,
                    .RedirectStandardOutput = True,
                    .CreateNoWindow = False
                }
                        prc.Start()
                        Dim stmw As System.IO.StreamWriter = prc.StandardInput
                        Dim stmr As System.IO.StreamReader = prc.StandardOutput
                        stmw.WriteLine("cd\")
                        ' The folder is wrapped in double quotes so a path with spaces reaches cd
                        ' as one argument.
                        stmw.WriteLine("cd " + """" + dir + """")
                        ' FLEXRTC is passed as lmborrow's first argument, with the chosen end date
                        ' after it.
                        stmw.WriteLine("lmborrow " + "FLEXRTC" + " " & borrowDate)
                        ' Without this exit, cmd keeps waiting for input, so ReadToEnd would never
                        ' return.
                        stmw.WriteLine("exit")
                        ' Output is read to the end before WaitForExit, so the child cannot stall
                        ' on a full output pipe while this thread waits for it.
                        strg = stmr.ReadToEnd()

                        prc.WaitForExit()

                    End Using
                    Dim featCode As String = getFeatCode(prodName)
                    ' The license is checked in and checked out again so that a new checkout is
                    ' made while the borrow setting from the first session is in force.
                    TerminateLicense(featCode)
                    InitializeLicense(featCode)
                    Using prc As New Process()
                        prc.StartInfo = New ProcessStartInfo("cmd.exe") With {
                    .UseShellExecute = False,
                    .RedirectStandardInput = True,
                    .RedirectStandardOutput = True,
                    .CreateNoWindow = False
                }
                        prc.Start()
                        Dim stmw As System.IO.StreamWriter = prc.StandardInput
                        Dim stmr As System.IO.StreamReader = prc.StandardOutput
                        stmw.WriteLine("cd\")
                        stmw.WriteLine("cd " + """" + dir + """")
                        ' The second session clears the borrow setting once that checkout has been
                        ' made.
                        stmw.WriteLine("lmborrow " + "-clear")
                        stmw.WriteLine("exit")
                        strg = stmr.ReadToEnd()

                        prc.WaitForExit()

                    End Using
                Catch ex As Exception
                    ' A failure is reported for that app only, and the loop goes on with the next
                    ' checked item.
                    MsgBox("Error on Borrow execution: " & vbNewLine + ex.Message, vbCritical, Nothing)
                End Try
            End If

        Next

        If (borrowedAlready.Count > 0) Then
            MsgBox("Licenses already borrowed for " & borrowedAlready.Count & " app(s).", vbInformation, Nothing)

        End If
        ' Reloading runs the purge again and refreshes the " - BORROWED" markers for the rows just
        ' handled.
        loadUp()

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        For i As Integer = 0 To appList.Items.Count - 1
            appList.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        For i As Integer = 0 To appList.Items.Count - 1
            appList.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub btnReturn_Click(sender As Object, e As EventArgs) Handles btnReturn.Click

        For Each item In appList.CheckedItems
            ' A borrowed row reads "Name - BORROWED"; its app is found by the name alone.
            Dim prodName As String = Replace(item, " - BORROWED", "")
            ' A name that matches no appInfoList entry gives "<NONE>", and no return command is
            ' run for it.
            Dim featCode As String = getFeatCode(prodName)
            If (featCode <> "<NONE>") Then
                ' The list is not reloaded here, so the rows keep their old markers until the next
                ' loadUp.
                returnBorrowedLicenses(featCode)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Finds the app's folder name by exact name match, then reports True as soon as any root in
    ''' appPaths contains that folder.
    ''' </summary>
    Private Function CheckIfInstalled(productName As String) As Boolean

        Dim retVal As Boolean = False
        Dim productCodeFolder As String = Nothing
        For Each appItem In appInfoList
            If (appItem.appName = productName) Then
                productCodeFolder = appItem.appFolderName
                Exit For
            End If
        Next

        For Each path In appPaths

            If (System.IO.Directory.Exists(path + "\" + productCodeFolder) = True) Then
                retVal = True
                Exit For
            End If
        Next
        Return retVal

    End Function

    ''' <summary>
    ''' Returns the name of each app whose DLL sits in the suite bundle's Win64 folder, once for
    ''' every root where it is found.
    ''' </summary>
    Private Function getCustomBuildInstallPrograms() As List(Of String)
        'C:\ProgramData\Autodesk\ApplicationPlugins
        'C:\Program Files\Autodesk\ApplicationPlugins
        'C:\Users\USERNAME\AppData\Roaming\Autodesk\ApplicationPlugins
        Dim retVal As New List(Of String)
        ' ApplicationPlugins\MELMEVEXCustomSuiteBuild.Bundle\Contents\Win64

        For Each ipath In appPaths

            If (System.IO.Directory.Exists(ipath + "\MELMEVEXCustomSuiteBuild.Bundle\Contents\Win64\") = True) Then
                Dim fileNameArray() As String
                Dim i As Integer
                ' GetFiles returns full paths, so only the file-name part is compared,
                ' case-sensitively, with each appDLLName.
                fileNameArray = System.IO.Directory.GetFiles(ipath + "\MELMEVEXCustomSuiteBuild.Bundle\Contents\Win64\")

                For Each appItem In appInfoList
                    Dim dllName As String = appItem.appDLLName
                    For i = 0 To fileNameArray.Length - 1

                        If (System.IO.Path.GetFileName(fileNameArray(i))) = dllName Then
                            retVal.Add(appItem.appName)
                        End If

                    Next i
                Next



            End If

        Next
        Return retVal
    End Function

    ''' <summary>
    ''' initializes access to network license
    ''' </summary>
    Private Sub InitializeLicense(appCode As String)
        ' The buffer starts at 200 characters and receives whatever error text CheckOut writes
        ' into it.
        Dim lvErrMsg As New System.Text.StringBuilder(200)

        ' Initialize is called before every checkout, and TerminateLicense later pairs a CheckIn
        ' with CleanUp.
        FlexLicense.FlexAppProgram.Initialize()
        stat = FlexLicense.FlexAppProgram.CheckOut(appCode, lvErrMsg)
        ' The same error text is also kept on FlexAppProgram.flexMsg.
        FlexLicense.FlexAppProgram.flexMsg = lvErrMsg.ToString

        If (stat = 0) Then
            resMsg = resMsg &
                "License checkout was successful." & vbCrLf

        Else
            resMsg = resMsg &
                "There was an error checking out the license." & vbCrLf &
                lvErrMsg.ToString & vbCrLf

        End If

    End Sub

    Private Sub TerminateLicense(appCode As String)
        FlexLicense.FlexAppProgram.CheckIn(appCode)
        FlexLicense.FlexAppProgram.CleanUp()
    End Sub

    Private Sub purgeBorrowedLicenses()
        Try
            Using prc As New Process()
                prc.StartInfo = New ProcessStartInfo("cmd.exe") With {
            .UseShellExecute = False,
            .RedirectStandardInput = True,
            .RedirectStandardOutput = True,
            .CreateNoWindow = False
        }
                prc.Start()
                Dim stmw As System.IO.StreamWriter = prc.StandardInput
                Dim stmr As System.IO.StreamReader = prc.StandardOutput
                stmw.WriteLine("cd\")
                stmw.WriteLine("cd " + """" + dir + """")
                ' Runs in the same way as the borrow sessions, but with -purge as the only
                ' lmborrow argument.
                stmw.WriteLine("lmborrow " + "-purge")
                stmw.WriteLine("exit")
                strg = stmr.ReadToEnd()

                prc.WaitForExit()

            End Using
        Catch ex As Exception
            ' A purge failure is only shown to the user; loadUp carries on and builds the list
            ' anyway.
            MsgBox("Error on Purge execution: " & vbNewLine + ex.Message, vbCritical, Nothing)

        End Try
    End Sub

    Private Sub returnBorrowedLicenses(featCode As String)
        Try
            Using prc As New Process()
                prc.StartInfo = New ProcessStartInfo("cmd.exe") With {
            .UseShellExecute = False,
            .RedirectStandardInput = True,
            .RedirectStandardOutput = True,
            .CreateNoWindow = False
        }
                prc.Start()
                Dim stmw As System.IO.StreamWriter = prc.StandardInput
                Dim stmr As System.IO.StreamReader = prc.StandardOutput
                stmw.WriteLine("cd\")
                stmw.WriteLine("cd " + """" + dir + """")
                ' The feature code is passed to -return unquoted, so it has to be a single token
                ' with no spaces.
                stmw.WriteLine("lmborrow " + "-return " + featCode)
                stmw.WriteLine("exit")
                strg = stmr.ReadToEnd()

                prc.WaitForExit()

            End Using
        Catch ex As Exception
            MsgBox("Error on Return execution: " & vbNewLine + ex.Message, vbCritical, Nothing)

        End Try

    End Sub


    Private Function IsAcadRunning() As Boolean
        ' GetProcessesByName takes the name without its extension and matches processes in the
        ' current session.
        Dim processArray() As Process = Process.GetProcessesByName("acad")
        If processArray.Length() = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the bundle's Contents\Win64 folder holds files matching all five tool
    ''' names, with each match counted separately.
    ''' </summary>
    Private Function CheckForFlexeraLicensing(folderPath As String) As Boolean
        Dim retVal As Boolean = False

        Dim contentsFolder As String = folderPath & "\Contents\Win64"

        If (System.IO.Directory.Exists(contentsFolder)) Then
            Dim acceptedFlexFiles As Integer = 0
            For Each fl In System.IO.Directory.GetFiles(contentsFolder)
                If fl.Contains("FlexDll.dll") Then
                    acceptedFlexFiles += 1
                End If
                If fl.Contains("FLEXRTC.exe") Then
                    acceptedFlexFiles += 1
                End If
                If fl.Contains("lmborrow.exe") Then
                    acceptedFlexFiles += 1
                End If
                If fl.Contains("lmhostid.exe") Then
                    acceptedFlexFiles += 1
                End If
                If fl.Contains("lmutil.exe") Then
                    acceptedFlexFiles += 1
                End If
            Next
            ' For example, a folder that holds four of the five tools reaches a count of 4 and
            ' returns False.
            If acceptedFlexFiles = 5 Then
                retVal = True
            End If

        End If

        Return retVal

    End Function


    Private Function errorMsg(errorNum As String) As String
        Return "ERROR: " + errorNum + vbNewLine + vbNewLine + " There was an error in borrowing the license; the error message is shown below." + vbNewLine +
            vbNewLine + "Please make sure you are connected to your network to borrow the license." +
            " If issue persists, first contact your network server administrator to verify there are no issues with network licensing. If issues persist, email support@vendor.example."
    End Function

    Private Function checkIfBorrowed(featCode As String) As Boolean
        '   License Borrowed Path Check =HKEY_CURRENT_USER\Software\FLEXlm License Manager\Borrow.
        ' HKEY_CURRENT_USER\Software\FLEXlm License Manager\Borrow.  BORROW-6816-7024-9454   FLEXRTC  01-jun-2018  4:00 (Midnight)
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64)
        ' The 64-bit view of HKCU is opened explicitly, so a 32-bit build reads the same key as a
        ' 64-bit one.
        Dim objSubKey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey("Software\FLEXlm License Manager\Borrow")


        Dim retVal As Boolean = False
        ' A missing Borrow key means nothing is borrowed for this user.
        If objSubKey Is Nothing Then Return retVal
        Dim keyName As String() = objSubKey.GetValueNames()
        Dim i As Integer = 0

        For i = 0 To keyName.Count - 1
            If (keyName(i).Contains("borrow-")) Then
                ' A value name such as "borrow-ABC-1" splits into "borrow", "ABC" and "1", and a
                ' piece matches when its upper-case form equals featCode exactly, so featCode must
                ' already be upper case.
                Dim tempStr As String() = Split(keyName(i), "-")

                Dim j As Integer = 0
                For j = 0 To tempStr.Length - 1
                    If (tempStr(j).ToUpper() = featCode) Then
                        retVal = True
                    End If
                Next
            End If

        Next
        Return retVal

    End Function
    Private Function getFeatCode(productName As String) As String
        ' "<NONE>" is the not-found marker that loadUp and btnReturn_Click test for, and the first
        ' entry with an exact name match wins.
        Dim retVal As String = "<NONE>"
        For Each appItem In appInfoList
            If (appItem.appName = productName) Then
                retVal = appItem.appFeatCode
                Exit For
            End If
        Next
        Return retVal

    End Function

End Class
