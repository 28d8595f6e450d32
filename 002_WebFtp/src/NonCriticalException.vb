Imports Microsoft.VisualBasic

Public Class NonCriticalException
    Inherits Exception
    ''' <summary>
    ''' The message always comes from the FileSizeOverLimit string resource.
    ''' </summary>
    Public Sub New()
        MyBase.New(AppHelper.GetString("FileSizeOverLimit"))
    End Sub
End Class
