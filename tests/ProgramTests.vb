''' <summary>
''' Tests the application's startup entry point by running Main on a separate STA thread. RunMain
''' closes the first form once the message loop goes idle, so Main can return. The settings test
''' runs it twice, disabling SaveMySettingsOnExit between runs, and expects one SettingsSaving
''' event.
''' </summary>
Public Class ProgramTests

    ' Runs the program's own Main, closes the first form that it shows and returns that form once Main has returned.
    Private Shared Function RunMain() As Form
        Dim shown As Form = Nothing
        Dim closeFirst As EventHandler =
            Sub()
                ' The null check limits closing to one form, since Idle fires repeatedly.
                If shown Is Nothing AndAlso Application.OpenForms.Count > 0 Then
                    shown = Application.OpenForms(0)
                    shown.Close()
                End If
            End Sub
        AddHandler Application.Idle, closeFirst
        Global.My.MyApplication.Main(New String() {})
        RemoveHandler Application.Idle, closeFirst
        Return shown
    End Function

    Private Shared Sub OnStaThread(work As ThreadStart)
        Dim thread As New Thread(work)
        ' Windows Forms requires a single-threaded apartment for the message loop.
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ' Join returns False after sixty seconds, so the test fails instead of hanging.
        Assert.True(thread.Join(60000), "Main did not return")
    End Sub

    <Fact>
    Public Sub StartShowsForm1AndEndsWhenItCloses()
        Dim shown As Form = Nothing
        OnStaThread(Sub() shown = RunMain())
        Assert.IsType(Of Lizenz.Form1)(shown)
    End Sub

    <Fact>
    Public Sub SavesSettingsOnExitOnlyWhenSaveMySettingsOnExitIsSet()
        Dim saves As Integer
        OnStaThread(Sub()
                        AddHandler Global.My.Settings.SettingsSaving, Sub() saves += 1
                        RunMain()
                        Global.My.Application.SaveMySettingsOnExit = False
                        RunMain()
                    End Sub)
        Assert.Equal(1, saves)
    End Sub
End Class
