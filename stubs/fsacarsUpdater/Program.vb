' Stand-in for the maker's updater program (fsacarsUpdater.exe), which can't be had: fsACARS fetches
' it from the maker's FTP server and starts it when the pilot accepts an update. It only appends a
' line to updater.log in its working folder, saying that it ran and when, and exits.
Module Program

    Sub Main()
        IO.File.AppendAllText("updater.log", "fsacarsUpdater ran at " + Now.ToString("yyyy-MM-dd HH:mm:ss") + Environment.NewLine)
    End Sub
End Module
