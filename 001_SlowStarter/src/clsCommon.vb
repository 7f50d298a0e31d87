''' <summary>
''' Holds the shared flag telling whether the program runs with its interface shown.
''' </summary>
Public Class clsCommon

    Public Shared NotHidden As Boolean = False

End Class
