' Stand-in for the YCEvtarioTools launcher's sign-in (a sign-in service is not rebuilt): it answers every
' login request with LoginFail, so QuaveLin keeps its non-member limits.
Namespace Global

    ''' <summary>
    ''' Watches YCEvtarioTools\Default in the VB settings, as the launcher does beside the program it started:
    ''' NeedLogin=1 there, or under TordeLinTools (where the translation-pairing window asks), is answered with LoginFail; AppOver=1 (written when the program closes) ends the watch.
    ''' </summary>
    Public Module SignIn
        Public Sub Main()
            SaveSetting("YCEvtarioTools", "Default", "AppOver", 0)
            Do Until GetSetting("YCEvtarioTools", "Default", "AppOver", "0") = "1"
                For Each app As String In {"YCEvtarioTools", "TordeLinTools"}
                    If GetSetting(app, "Default", "NeedLogin", "0") = "1" Then
                        SaveSetting(app, "Default", "NeedLogin", "LoginFail")
                    End If
                Next
                System.Threading.Thread.Sleep(200)
            Loop
        End Sub
    End Module

End Namespace
