' A tiny program for the Download Now test: started by the updater, it leaves a file beside itself.
Module Marker
    Sub Main()
        IO.File.WriteAllText(Reflection.Assembly.GetEntryAssembly().Location & ".ran", "")
    End Sub
End Module
