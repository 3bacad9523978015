''' <summary>
''' A form class with no members or code of its own.
''' </summary>
Public Class frmCalendar

End Class
