''' <summary>
''' One known app, as read from appData.csv by setup.setupUp.
''' </summary>
Public Class AppInfo
    Public Property appName As String
    Public Property appFeatCode As String
    Public Property appFolderName As String
    Public Property appDLLName As String
End Class
