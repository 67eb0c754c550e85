Imports System.Drawing
Imports Xunit

Public Class ResourcesTests

    <Fact>
    Public Sub IconsThatTheProgramShowsReadAsIcons()
        ' clsIcon.SetSpecialImage, SetImage (folder_open) and MainWindow's tray icon (rocket).
        Dim icons As Object() = {Global.RalneDor.My.Resources.AddRemove, Global.RalneDor.My.Resources.hibernate,
            Global.RalneDor.My.Resources.lock_screen, Global.RalneDor.My.Resources.log_out,
            Global.RalneDor.My.Resources.Control, Global.RalneDor.My.Resources.restart,
            Global.RalneDor.My.Resources.shutdown, Global.RalneDor.My.Resources.standby,
            Global.RalneDor.My.Resources.process_stop_5, Global.RalneDor.My.Resources.folder_open,
            Global.RalneDor.My.Resources.rocket}
        ' Each resource must come back as a System.Drawing.Icon; one that loads as another type,
        ' such as a Bitmap, fails here, and Assert.All reports which entry it was.
        Assert.All(icons, Sub(i) Assert.IsType(Of Icon)(i))
    End Sub
End Class
