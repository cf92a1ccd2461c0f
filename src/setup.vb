Public Module setup

    ''' <summary>
    ''' Returns the known apps from appData.csv in the program's folder: a header line, then
    ''' appName,appFeatCode,appFolderName,appDLLName on each line.
    ''' </summary>
    Public Function setupUp() As List(Of AppInfo)
        frmBorrowLicense.appDataCSVPath = System.IO.Path.Combine(frmBorrowLicense.dir, "appData.csv")
        Dim retVal As New List(Of AppInfo)
        For Each line In System.IO.File.ReadAllLines(frmBorrowLicense.appDataCSVPath).Skip(1)
            Dim fields As String() = Split(line, ",")
            retVal.Add(New AppInfo With {.appName = fields(0), .appFeatCode = fields(1), .appFolderName = fields(2), .appDLLName = fields(3)})
        Next
        Return retVal
    End Function

End Module
