Imports TalvaLor

Public Class ServerTests

    <Fact>
    Public Sub SqlServerConnectWithNoServerNamesTheFourWaysThatFailed()
        Main.Show()
        ' Connect shows its failure box while this step is still running. The second step answers
        ' that box, and then the dialog is closed.
        Using New User(Sub(f)
                           Dim dialog As fSQLSVR = DirectCast(f, fSQLSVR)
                           dialog.server.Text = "localhost"
                           dialog.userid.Text = "sa"
                           dialog.password.Text = "secret"
                           dialog.connectBtn.PerformClick()
                           dialog.btnClose.PerformClick()
                       End Sub, User.Click("OK"))
            Main.OpenSQLServerToolStripMenuItem.PerformClick()
        End Using
        ' The one message is expected to list the failed ways in this order.
        Assert.StartsWith("Windows Authentication failed" & vbCrLf & "SQL Server Authentication failed" & vbCrLf & "ServerConnection failed" & vbCrLf & "Remote connection", User.Messages.Single())
        Assert.Equal("localhost", GetSetting("MELSAVIA DB Utility", "SQL Server", "Server", ""))
    End Sub

    <Fact>
    Public Sub APickedSqlServerDatabaseIsReachedThroughThePortBox()
        ' Port 0 lets the system pick a free port. The test passes only if the dialog dials the
        ' port typed into txtPort.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim accepted As Task(Of Net.Sockets.TcpClient) = listener.AcceptTcpClientAsync()
        ' The accepted client is closed at once. The OK step answers the box that the failed
        ' sign-in then shows.
        accepted.ContinueWith(Sub(t) t.Result.Close())
        Dim dialog As New fSQLSVR
        dialog.Show()
        dialog.server.Text = "127.0.0.1"
        dialog.txtPort.Text = CType(listener.LocalEndpoint, Net.IPEndPoint).Port.ToString()
        dialog.databaseList.Items.Add("shop")
        Using New User(User.Click("OK"))
            dialog.databaseList.SelectedIndex = 0
        End Using
        listener.Stop()
        ' RanToCompletion means a connection reached this listener before it was stopped.
        Assert.Equal(TaskStatus.RanToCompletion, accepted.Status)
        dialog.Dispose()
    End Sub

    <Fact>
    Public Sub SqlAzureConnectWithNoServerSaysTheListFailed()
        Main.Show()
        Using New User(Sub(f)
                           Dim dialog As fSQLAzure = DirectCast(f, fSQLAzure)
                           dialog.server.Text = "localhost"
                           dialog.txtDatabase.Text = "shop"
                           dialog.connectBtn.PerformClick()
                       End Sub, User.Click("OK"))
            Main.OpenSQLAzureToolStripMenuItem.PerformClick()
        End Using
        Assert.Single(User.Messages)
        ' The typed database name is expected on the root node even though listing failed, with no
        ' table nodes under it.
        Assert.Equal("shop", Main.DBView.Nodes("ndDB").Text)
        Assert.Empty(Main.DBView.Nodes("ndDB").Nodes)
    End Sub
End Class
