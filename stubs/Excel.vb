' Stand-in for Microsoft Excel (ProgId Excel.Application), a host program that is not rebuilt:
' only the members the program calls.
<ComVisible(True), ProgId("Excel.Application")>
Public Class ExcelApplication
    Public Property Visible As Boolean
End Class
