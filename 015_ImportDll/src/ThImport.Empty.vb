Imports System.Windows.Forms.ListView

Partial Public Class ThImport

End Class
