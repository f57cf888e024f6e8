<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Form1 as ExampleBasic.exe shows it, on the reader stand-in: each test clicks buttons and reads the lines that
''' each click adds to lbResult.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly form As New Form1()

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.btnDisconnect.PerformClick()
        form.Close()
    End Sub

    ''' <summary>Points the reader stand-in at a card file holding these lines.</summary>
    Private Shared Sub UseCards(ParamArray lines As String())
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "example-cards-" & Guid.NewGuid().ToString() & ".txt")
        IO.File.WriteAllLines(path, lines)
        Environment.SetEnvironmentVariable("HC_ICRF32_CARDS", path)
    End Sub

    ''' <summary>Clicks the button and returns the lines the click added to lbResult.</summary>
    Private Function Click(button As Button) As String()
        Dim before As Integer = form.lbResult.Items.Count
        button.PerformClick()
        Return form.lbResult.Items.Cast(Of String)().Skip(before).ToArray()
    End Function

    <Fact>
    Public Sub ConnectShowsTheReaderVersion()
        Assert.Equal({"Hardware version: HC-STANDIN V1.00  "}, Click(form.BtnConnect))
    End Sub

    <Fact>
    Public Sub DisconnectClosesOnlyAConnectedReader()
        Assert.Empty(Click(form.btnDisconnect))
        Click(form.BtnConnect)
        Assert.Equal({"hc_exit success！"}, Click(form.btnDisconnect))
    End Sub
End Class
