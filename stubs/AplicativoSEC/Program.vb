' Stand-in de AplicativoSEC.exe, la aplicación que inicia el lanzador; no es el programa real.
' Deja una línea en AplicativoSEC.log de su carpeta de trabajo y termina.
Module Program
    Sub Main()
        IO.File.AppendAllText("AplicativoSEC.log", "iniciado " & Now.ToString("s") & vbLf)
    End Sub
End Module
