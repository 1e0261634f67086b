''' <summary>
''' Replaces the installed Ephemeride.exe under Program Files with the same-named file from the
''' current directory, then launches it. Both files must exist, or an error box ends the run with
''' nothing changed. Running Ephemeride processes are killed, with the user's consent, before the
''' copy.
''' </summary>
Module Main
    Sub main()
        Dim anciennecheminEphemeride As String = ""
        anciennecheminEphemeride = FileIO.SpecialDirectories.ProgramFiles & "\Aujourd8 v2.0\Ephemeride.exe"
        ' This relative path resolves against the current working directory.
        If FileIO.FileSystem.FileExists("Ephemeride.exe") = False Then
            MsgBox("Mise à jour impossible: Le nouveau fichier Ephemeride.exe est introuvable.", MsgBoxStyle.Critical, "Erreur")
            Exit Sub
        ElseIf FileIO.FileSystem.FileExists(anciennecheminEphemeride) = False Then
            MsgBox("Mise à jour impossible: Le chemin de l'ancienne version est invalide :" & vbCrLf & anciennecheminEphemeride & vbCrLf & "Vous devez faire une installation (ou ré-installation) complète.", MsgBoxStyle.Critical, "Erreur")
            Exit Sub
        End If
        ' The check repeats after each kill round. Answering Cancel leaves the old file untouched.
        While Process.GetProcessesByName("Ephemeride").Length > 0
            If MsgBox("Ephéméride est actuellement en cours d'utilisation et va être fermé." & vbCrLf & "Cliquez sur 'OK' pour fermer Ephéméride et continuer la mise à jour ou sur 'Annuler' pour arrêter la mise à jour.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, "Avertissement") = MsgBoxResult.Cancel Then Exit Sub
            Dim listeprocessus As Process() = Process.GetProcessesByName("ephemeride")
            For Each p As Process In listeprocessus
                p.Kill()
                ' Waiting for each exit lets the loop's next check and the overwrite below see a
                ' closed process.
                p.WaitForExit()
            Next
        End While
        ' True allows overwriting the existing installed file.
        FileIO.FileSystem.CopyFile("Ephemeride.exe", anciennecheminEphemeride, True)
        MsgBox("Ephéméride a bien été mis à jour, merci.")
        Shell(anciennecheminEphemeride, AppWinStyle.NormalFocus)
    End Sub
End Module
