Module Program
    ''' <summary>
    ''' Jw_cad の外部変形として起動され、カレントフォルダの JWC_TEMP.TXT を読み書きする。
    ''' </summary>
    <STAThread()>
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New Form1())
    End Sub
End Module
