''' <summary>
''' Each job through the real form, opened as the program opens it, in a temporary current folder
''' that holds the plug-in folders (under Mono a root such as C:\ProgramData\... is a folder of
''' that whole name in the current folder).
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Roots the form searches for installed plug-ins; each test creates bundle folders under them
    ''' inside tempDir.
    ''' </summary>
    Private Const ProgramData As String = "C:\ProgramData\Autodesk\ApplicationPlugins\"
    Private Const ProgramFiles As String = "C:\Program Files\Autodesk\ApplicationPlugins\"
    ''' <summary>
    ''' Subfolder that holds an app's DLL directly; an app counts as installed when its appDLLName
    ''' sits here, even without its bundle folder.
    ''' </summary>
    Private Const Win64 As String = "MELMEVEXCustomSuiteBuild.Bundle\Contents\Win64\"

    ''' <summary>
    ''' Random name, so each test object works in a fresh folder of its own.
    ''' </summary>
    Private ReadOnly tempDir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
    ''' <summary>
    ''' A real current-user registry key; values the tests add there must be removed in Dispose.
    ''' </summary>
    Private ReadOnly borrowKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\FLEXlm License Manager\Borrow")
    ''' <summary>
    ''' Only these names are deleted afterwards, so other values under the key stay.
    ''' </summary>
    Private ReadOnly borrows As New List(Of String)
    Private form As frmBorrowLicense

    Public Sub New()
        System.IO.Directory.CreateDirectory(tempDir)
        ' Makes the root constants resolve inside tempDir rather than at real system paths.
        Environment.CurrentDirectory = tempDir
        Dim programDir As String = System.IO.Path.GetDirectoryName(GetType(frmBorrowLicense).Assembly.Location)
        ' setupUp reads this file from the form's program folder; rows are unsorted, and Delta
        ' never gets a folder, so the tests check sorting and that uninstalled apps are left out.
        System.IO.File.WriteAllLines(System.IO.Path.Combine(programDir, "appData.csv"), {
            "appName,appFeatCode,appFolderName,appDLLName",
            "Gamma Tools,GAMMA,Gamma.bundle,Gamma.dll",
            "Alpha Tools,ALPHA,Alpha.bundle,Alpha.dll",
            "Beta Tools,BETA,Beta.bundle,Beta.dll",
            "Delta Tools,DELTA,Delta.bundle,Delta.dll"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        For Each name In borrows
            ' False lets a value that a test already deleted pass without an exception.
            borrowKey.DeleteValue(name, False)
        Next
        borrowKey.Close()
        ' Moves out of tempDir before deleting it.
        Environment.CurrentDirectory = System.IO.Path.GetTempPath()
        System.IO.Directory.Delete(tempDir, True)
    End Sub

    Private Sub Borrow(valueName As String)
        ' Value names follow borrow-CODE-n; the data is what strg must not contain when a checkout
        ' is refused.
        borrowKey.SetValue(valueName, "FLEXRTC")
        borrows.Add(valueName)
    End Sub

    ''' <summary>
    ''' Folders must exist before the form is shown, because the list is read when it opens.
    ''' </summary>
    Private Function OpenForm(ParamArray folders As String()) As frmBorrowLicense
        For Each folder In folders
            System.IO.Directory.CreateDirectory(folder)
        Next
        ' Kept in the field so Dispose can release it.
        form = New frmBorrowLicense()
        form.Show()
        Return form
    End Function

    Private Function Rows() As String()
        Return form.appList.Items.Cast(Of String).ToArray()
    End Function

    ' MsgBox is modal: a timer started before the click ticks inside it, reads the box (Mono's message
    ' box keeps its text in msgbox_text) and closes it.
    Private Function ClickAndReadBox(button As Button) As String
        Dim text As String = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms
                                       If box IsNot form Then
                                           ' Mono's box keeps its text in a private field, so it
                                           ' is read by reflection.
                                           text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                                           timer.Stop()
                                           box.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        ' Returns only after the box is closed, so text is set by then.
        button.PerformClick()
        timer.Dispose()
        Return text
    End Function

    <Fact>
    Public Sub StartPurgesThenListsInstalledAppsSortedOnceEach()
        Borrow("borrow-GAMMA-1")
        ' Beta.dll goes in both roots, yet Beta must appear once.
        System.IO.Directory.CreateDirectory(ProgramData + Win64)
        System.IO.Directory.CreateDirectory(ProgramFiles + Win64)
        System.IO.File.WriteAllText(System.IO.Path.Combine(ProgramData + Win64, "Beta.dll"), "")
        System.IO.File.WriteAllText(System.IO.Path.Combine(ProgramFiles + Win64, "Beta.dll"), "")
        OpenForm(ProgramData + "Alpha.bundle", ProgramFiles + "Gamma.bundle")

        ' Sorted by name, Delta absent, and only the app with a borrow value carries the suffix.
        Assert.Equal({"Alpha Tools", "Beta Tools", "Gamma Tools - BORROWED"}, Rows())
        Assert.Contains("-purge", frmBorrowLicense.strg)
        Assert.Equal(Date.Today.ToString("MMM-dd-yyyy"), form.lblDate.Text)
    End Sub

    <Fact>
    Public Sub BorrowMarkNeedsBorrowPrefixAndFeatureCodeAsOnePart()
        ' Upper-case prefix: not treated as borrowed.
        Borrow("BORROW-ALPHA-1")
        ' BETAX is not BETA, so Beta stays unmarked.
        Borrow("borrow-BETAX-1")
        ' Lower-case code still marks Gamma, so the code match ignores case.
        Borrow("borrow-gamma-1")
        OpenForm(ProgramData + "Alpha.bundle", ProgramData + "Beta.bundle", ProgramData + "Gamma.bundle")

        Assert.Equal({"Alpha Tools", "Beta Tools", "Gamma Tools - BORROWED"}, Rows())
    End Sub

    <Fact>
    Public Sub ReturnRunsLmborrowReturnForBorrowedRow()
        Borrow("borrow-ALPHA-1")
        OpenForm(ProgramData + "Alpha.bundle")
        form.appList.SetItemChecked(0, True)

        form.btnReturn.PerformClick()

        Assert.Contains("-return ALPHA", frmBorrowLicense.strg)
    End Sub

    <Fact>
    Public Sub BorrowStopsAtRefusedCheckout()
        OpenForm(ProgramData + "Alpha.bundle")
        form.appList.SetItemChecked(0, True)

        ' CheckOut always returns -1 here, so the borrow must stop at the first checked app.
        Dim box As String = ClickAndReadBox(form.btnBorrow)

        Assert.NotEqual(0, frmBorrowLicense.stat)
        Assert.StartsWith("ERROR: 3", box)
        Assert.EndsWith("Status: " & frmBorrowLicense.stat, box)
        Assert.Contains("feature ALPHA cannot be checked out", frmBorrowLicense.resMsg)
        ' Without that value in strg, no borrow command was built after the refusal.
        Assert.DoesNotContain("FLEXRTC", frmBorrowLicense.strg)
    End Sub

    <Fact>
    Public Sub BorrowCountsAlreadyBorrowedRowsAndLoadsListAgain()
        Borrow("borrow-GAMMA-1")
        OpenForm(ProgramData + "Alpha.bundle", ProgramData + "Gamma.bundle")
        ' Index 1 is Gamma once sorted; its row still reads BORROWED.
        form.appList.SetItemChecked(1, True)
        ' Removing the value means Gamma loses its mark only if the list is read again after the
        ' click.
        borrowKey.DeleteValue("borrow-GAMMA-1")

        Assert.Equal("Licenses already borrowed for 1 app(s).", ClickAndReadBox(form.btnBorrow))
        Assert.Equal({"Alpha Tools", "Gamma Tools"}, Rows())
    End Sub

    <Fact>
    Public Sub CalendarDayShowsInLabel()
        OpenForm()

        ' SetDate changes the selection, which the form copies into lblDate as MMM-dd-yyyy.
        form.MonthCalendar1.SetDate(New Date(2027, 1, 15))

        Assert.Equal("Jan-15-2027", form.lblDate.Text)
    End Sub

    <Fact>
    Public Sub SelectAllChecksEveryRowAndClearAllUnchecksThem()
        OpenForm(ProgramData + "Alpha.bundle", ProgramData + "Gamma.bundle")

        form.btnSelectAll.PerformClick()
        Assert.Equal(2, form.appList.CheckedItems.Count)
        form.btnClear.PerformClick()
        Assert.Equal(0, form.appList.CheckedItems.Count)
    End Sub

    <Fact>
    Public Sub CloseClosesTheWindow()
        OpenForm()

        form.btnClose.PerformClick()

        ' The button closes the form, and a shown form that is closed is disposed.
        Assert.True(form.IsDisposed)
    End Sub

End Class
