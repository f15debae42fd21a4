' Stand-in for Internet Explorer (ProgId InternetExplorer.application): the program only sends it
' the page to show; showing it is the host's part and is not rebuilt. The page sent is kept.
<ComVisible(True), ProgId("InternetExplorer.application")>
Public Class InternetExplorer
    Public Property Visible As Boolean
    Public Shared Property LastPage As String = ""

    Public Sub Navigate(ByVal s_Path As Object)
        LastPage = CStr(s_Path)
    End Sub
End Class
