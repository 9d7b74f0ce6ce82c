Namespace My

    Partial Friend Class MyApplication

        'STARTS THE PROGRAM ON THE MAIN WINDOW
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Crypto_Honeypot.frmMain
        End Sub

    End Class

End Namespace
