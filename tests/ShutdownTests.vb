''' <summary>
''' Starts the real application entry point, closes its first open form once the message loop goes
''' idle, and checks that the settings-saving event fired exactly once.
''' </summary>
Public Class ShutdownTests
    <Fact>
    Public Sub ClosingTheMainFormSavesMySettingsOnce()
        Dim saves = 0
        AddHandler Global.My.Settings.SettingsSaving, Sub(sender, e) saves += 1
        Dim closeOnIdle As EventHandler = Nothing
        closeOnIdle = Sub(sender, e)
                          ' Unhooks itself first, so later idle events cannot close another form.
                          RemoveHandler Application.Idle, closeOnIdle
                          Application.OpenForms(0).Close()
                      End Sub
        AddHandler Application.Idle, closeOnIdle
        ' Blocks until the message loop ends after the form closes.
        Global.My.MyApplication.Main(New String() {})
        Assert.Equal(1, saves)
    End Sub
End Class
