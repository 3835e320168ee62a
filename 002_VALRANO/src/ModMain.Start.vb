Partial Module ModMain

    ''' <summary>
    ''' The start: the version marker files and the licence check (without a licence the program runs as
    ''' an unlicensed copy under the demo limits), the global project with one design section, then the
    ''' main window.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Exdmvrbychkfil()
        Exbtvrbychkfil()
        Exextdmvrbychkfil()
        If Not MOD_ecense.CheckSoilSpecial() Then VersionDemo = True

        ResetProjectInfo(Project3D.GeneralInfo, eUNIT_SYSTEM.SI)
        ReDim Project3D.DesignSections(0)
        Project3D.DesignSections(0) = New MOD_DesignSectionClass.DesignSection
        ResetProjectInfo(Project3D.DesignSections(0).ProjectInfo, eUNIT_SYSTEM.SI)
        nDesignSection = 0

        MyMainForm = New FormMainNew
        Application.Run(MyMainForm)
    End Sub

End Module
