''' <summary>
''' Arranque del programa: docpdfm &lt;xml de escena&gt; &lt;imagen del diseño&gt;.
''' </summary>
Module Programa

    Sub Main(ByVal args As String())
        GlobalesVariables.GIniFile = GlobalesVariables.ExecutablePath + "docpdfm.ini"
        GlobalesVariables.GxmlFromScene = If(args.Length > 0, args(0), "")
        GlobalesVariables.GImagenFromScene = If(args.Length > 1, args(1), "")
        Application.EnableVisualStyles()
        Application.Run(New frmMain())
    End Sub

End Module
