''' <summary>
''' The program's start: starts the core with the main window on the data folder, logs in, fills
''' the references the forms use and runs the main window. The application name is the assembly's.
''' </summary>
Public Module Main
    Public __libRes As klvLib.ResourceMgr = Nothing
    Public __libCfg As klvLib.Config = Nothing
    Public __libLogger As klvLib.Logger = Nothing
    Public __actUser As syvaFen.User = Nothing
    Public __klvLibEnv As klvLib.klvLibEnv = Nothing

    Public Sub Main()
        Application.EnableVisualStyles()
        Dim myMainForm As New frmDocLister
        Try
            start(myMainForm)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, Reflection.Assembly.GetExecutingAssembly.GetName.Name)
            Exit Sub
        End Try
        Application.Run(myMainForm)
    End Sub

    Public Sub start(ByVal _mainForm As Form)
        syvaFen.KnowEnv.init(Reflection.Assembly.GetExecutingAssembly.GetName.Name, "www.docsvendor.example", _mainForm)
        syvaFen.KnowEnv.requestLogin(_mainForm)
        __libRes = syvaFen.KnowEnv.libRes
        __libCfg = syvaFen.KnowEnv.libCfg
        __libLogger = syvaFen.KnowEnv.libLogger
        __actUser = syvaFen.KnowEnv.actUser
        __klvLibEnv = klvLib.klvLibEnv.current(False)
    End Sub
End Module
