Namespace pLeaseTerm
Module Program

    Sub Main()
        ' Application.Run blocks until the main form closes, so settings are saved only
        ' afterwards.
        Application.Run(My.Forms.MainForm)
        My.Settings.Save()
    End Sub

End Module
End Namespace
