Module modFormx
    ''' <summary>
    ''' The main window. frmMain sets it when it is created, before anything reads it.
    ''' </summary>
    Public Formx As frmMain
End Module
