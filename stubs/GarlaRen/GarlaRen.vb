' Stand-in for the main program GarlaRen.exe that the launcher starts (the real one is not part of this project).
' It records that it was started, a line in started.txt beside itself, and exits. Built into stubs/server/bin/.
Module GarlaRen
    Sub Main()
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "started.txt"), "GarlaRen started " & Date.Now.ToString("s") & Environment.NewLine)
    End Sub
End Module
