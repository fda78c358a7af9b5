Namespace kotor_tool
Module Program

    ' App.exe FILE.git: opens the Module Editor on that GIT file.
    Sub Main(ByVal args As String())
        Application.Run(New frmModule_Editor(New GFF(File.ReadAllBytes(args(0)))))
    End Sub
End Module
End Namespace
