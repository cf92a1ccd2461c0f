' Stand-in for the FlexNet licensing client (FlexLicense.FlexAppProgram) and the license server
' behind it, neither of which can be had here. It is a licence server stand-in, so it always
' refuses: CheckOut returns a nonzero status and puts the reason in the buffer.
Namespace Global.FlexLicense
    Public Class FlexAppProgram
        Public Shared flexMsg As String

        Public Shared Sub Initialize()
        End Sub

        Public Shared Function CheckOut(featCode As String, errMsg As System.Text.StringBuilder) As Integer
            errMsg.Append("No license server: feature " & featCode & " cannot be checked out.")
            Return -1
        End Function

        Public Shared Sub CheckIn(featCode As String)
        End Sub

        Public Shared Sub CleanUp()
        End Sub
    End Class
End Namespace
