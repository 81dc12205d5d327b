' Appends one entry per call to a log file named after the assembly, which sits in the
' application's startup folder. Each entry holds the date and time, UtilisateurWindows, the
' machine name, the action and the message, followed by a separator line.
Imports System.IO
Module Log
    ''' <summary>
    ''' File.AppendText creates the file if it does not exist yet, so the first call needs no setup.
    ''' </summary>
    Public Sub Ecriture_Log(Action As String, logMessage As String)
        ' Ecriture du log fichier
        Using w As StreamWriter = File.AppendText(Application.StartupPath & "\" & My.Application.Info.AssemblyName & ".log")
            ' Leading blank line keeps consecutive entries visually apart in the file.
            w.Write(vbNewLine)
            'Ecriture Date
            w.WriteLine("{0} {1}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString())

            ' Ecriture Details Log
            w.WriteLine("CompteWindows :" + UtilisateurWindows)
            w.WriteLine("Machine :" + Environment.MachineName)
            w.WriteLine("Action :" + Action)
            w.WriteLine("Erreur :{0}", logMessage)

            ' Ecriture Separation log
            w.WriteLine("-------------------------------")
        End Using
    End Sub
End Module
