Public Module Module_LOG
    ''' <summary>
    ''' Appends a dated line to LOG.txt beside the program.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(ByVal _Tekst As String)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOG.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & _Tekst & vbCrLf)
    End Sub
End Module
