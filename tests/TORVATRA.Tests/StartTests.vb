Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub WindowIsMadeFromItsResourcesAndLoadRefusesTheShippedKey()
        Dim refusal As Exception = Nothing
        Dim handler As ThreadExceptionEventHandler = Sub(s, e) refusal = e.Exception
        AddHandler Application.ThreadException, handler
        Meter.SetLicensed(False)
        Dim form As New torvatra.form1()
        Try
            Assert.Equal(New Size(200, 100), form.PictureBox1.Image.Size)
            Assert.Equal(New Size(200, 100), form.ImageList1.Images(0).Size)
            Assert.Equal(New Size(16, 16), form.ImageList2.Images(0).Size)
            Assert.NotNull(form.Icon)
            form.Show()
            Application.DoEvents()
            Assert.NotNull(refusal)
            Assert.StartsWith("License key is invalid.", refusal.Message)
        Finally
            RemoveHandler Application.ThreadException, handler
            form.Dispose()
        End Try
    End Sub
End Class
