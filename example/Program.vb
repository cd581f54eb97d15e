''' <summary>
''' The host application's part: a form with the info panel, the current action and its status,
''' each command-line argument printed as a log line from a worker thread, and the progress marquee.
''' </summary>
Module Program

    <STAThread>
    Sub Main(args As String())
        Dim form As New Form() With {.Text = "Valsalor.InfoSys", .Width = 1080, .Height = 240}
        Dim panel As New InfoSys_uc() With {.Dock = DockStyle.Fill}
        form.Controls.Add(panel)
        Dim infoSys As New JF_InfoSys(panel)
        infoSys.StatusBarWrapper.SetPanelText(1, "Beispiel")
        infoSys.StatusBarWrapper.SetPanelText(3, "läuft")
        ' The lines are printed once the window is shown, so the text box has its handle.
        AddHandler form.Shown, Sub() Call New Threading.Thread(Sub() Array.ForEach(args, AddressOf infoSys.Print)).Start()
        infoSys.ProgressMarquee = True
        Application.Run(form)
    End Sub

End Module
