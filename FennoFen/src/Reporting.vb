' Declares the Reporting class with no members or behavior.
Imports Microsoft.Office.Interop.Excel

Public Class Reporting

End Class
