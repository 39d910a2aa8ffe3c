Partial Public Class Globals

    ''' <summary>
    ''' Set during Initialize to the running add-in instance.
    ''' </summary>
    Friend Shared ThisAddIn As ThisAddIn
End Class
