''' <summary>
''' Shows the splash while globals load, runs a main window coloured for the default utility, and
''' saves globals after it closes.
''' </summary>
Public Module Startup

    <STAThread()>
    Public Sub Main()
        Splash = New SplashScreen
        Splash.Show()
        Application.DoEvents()
        InitGlobalVars()
        Splash.Close()

        Dim frmMain As New Form
        frmMain.Text = DEFAULT_FORM_CAPTION
        frmMain.BackColor = FormBackColor(iDefaultUtility)
        Application.Run(frmMain)

        SaveGlobalVars()
    End Sub

End Module
