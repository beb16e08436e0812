Imports System.IO
Imports System.Reflection
Imports System.Threading

' The wizard as the program makes and shows it, in a folder of its own for MyXML.xml; message boxes
' are answered with Reply and their texts kept in Shown. Check Database and Finish talk to the SQL
' Server stand-in on localhost,14330 (signed in by stubs/signin.sh); each test leaves it without PingIPDB.
Public Class WizardTests
    Implements IDisposable

    Private Const ServerName As String = "localhost,14330"
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Shown As New List(Of String)
    Private Reply As DialogResult = DialogResult.OK
    Private WithEvents Answerer As New System.Windows.Forms.Timer With {.Interval = 20}
    Private Form As wizfrm

    Shared Sub New()
        SqlServer.Server.Listen(14330)
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
        Answerer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answerer.Dispose()
        If Not Form.IsDisposed Then Form.Dispose()
        SqlServer.Server.Databases.Remove("PingIPDB")
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.DialogResult = DialogResult.None Then
                Shown.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                box.DialogResult = Reply
            End If
        Next
    End Sub

    Private Sub Pump(done As Func(Of Boolean))
        Dim until As Date = Date.Now.AddSeconds(20)
        While Not done() AndAlso Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(done())
    End Sub

    Private Function Find(text As String) As Button
        Return Form.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = text)
    End Function

    Private Function Boxes() As TextBox(,)
        Return GetType(wizfrm).GetField("datatextboxarr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ' Opens the wizard, with MyXML.xml naming saved where it is given, and waits for Check Database.
    Private Sub Open(Optional saved As String = Nothing)
        If saved IsNot Nothing Then
            File.WriteAllText("MyXML.xml", "<DataBase_Configration><Server_name>" & saved & "</Server_name></DataBase_Configration>")
        End If
        Form = New wizfrm
        Form.Show()
        Pump(Function() Find("Check Database") IsNot Nothing)
    End Sub

    ' Types keys into a box as a user does: each comes as WM_CHAR, and KeyPress handlers may suppress it.
    Private Sub Press(box As TextBox, keys As String)
        For Each key As Char In keys
            GetType(TextBox).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {Message.Create(box.Handle, &H102, New IntPtr(AscW(key)), IntPtr.Zero)})
        Next
    End Sub

    <Fact>
    Public Sub Start_PutsSavedServerNameInBoxAndAddsCheckDatabase()
        Open("myserver")
        Assert.Equal("myserver", Form.TextBox1.Text)
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub Start_WithoutSavedFile_SaysNotFound()
        Open()
        Assert.Equal({"The filename you selected was not found."}, Shown)
        Assert.Equal("", Form.TextBox1.Text)
    End Sub

    ' Checks the stand-in and goes Next to the computers page.
    Private Sub ToComputers()
        Open(ServerName)
        Find("Check Database").PerformClick()
        Form.Button1.PerformClick()
    End Sub

    ' Types three computers, named prefix1 to prefix3, and adds them.
    Private Sub AddComputers(prefix As String)
        For j As Integer = 0 To 2
            Press(Boxes()(j, 0), prefix & (j + 1))
            Press(Boxes()(j, 1), "10.0.0." & (j + 1))
        Next
        Find("Add Computers").PerformClick()
    End Sub

    <Fact>
    Public Sub Cancel_AsksAndClosesOnlyOnOK()
        Open("myserver")
        Reply = DialogResult.Cancel
        Form.Button3.PerformClick()
        Assert.Equal({"Please note your data will be lost Are you sure?"}, Shown)
        Assert.False(Form.IsDisposed)
        Reply = DialogResult.OK
        Form.Button3.PerformClick()
        Assert.True(Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CheckDatabase_OnLocalhost_SavesNameAndEnablesNext()
        Open("nowhere")
        Form.TextBox1.Text = ServerName
        Find("Check Database").PerformClick()
        Assert.Equal(ServerName, XDocument.Load("MyXML.xml").Root.Element("Server_name").Value)
        Assert.Equal("Your SQL Server is ready", Form.Label4.Text)
        Assert.True(Form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub CheckDatabase_OnNameThatNoServerHas_ShowsConnectionError()
        Open()
        Form.TextBox1.Text = "localhost,14331"
        Find("Check Database").PerformClick()
        Assert.Equal({"The filename you selected was not found.", "XML file saved."}, Shown)
        Assert.Equal("localhost,14331", XDocument.Load("MyXML.xml").Root.Element("Server_name").Value)
        Assert.Equal("Connection error in your server name", Form.Label4.Text)
        Assert.Equal(Color.Red, Form.Label1.BackColor)
        Assert.False(Form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub Computers_IpBoxesTakeOnlyDigitsAndDots_AddComputersEnablesNext()
        ToComputers()
        Assert.False(Form.Button1.Enabled)
        Press(Boxes()(0, 0), "pc-1")
        Press(Boxes()(0, 1), "10.a0.0.1x")
        Assert.Equal("pc-1", Boxes()(0, 0).Text)
        Assert.Equal("10.0.0.1", Boxes()(0, 1).Text)
        Find("Add Computers").PerformClick()
        Assert.True(Form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub Back_FromFinishPageShowsTheTypedValues_FromComputersPageTheServer()
        ToComputers()
        AddComputers("pc")
        Form.Button1.PerformClick()
        Assert.Equal("Finish", Form.Button1.Text)
        Form.Button2.PerformClick()
        Assert.True(Form.Controls.Contains(Boxes()(2, 1)))
        Assert.Equal("10.0.0.3", Boxes()(2, 1).Text)
        Assert.Equal("Next", Form.Button1.Text)
        Assert.False(Form.Button1.Enabled)
        Form.Button2.PerformClick()
        Assert.False(Form.Controls.Contains(Boxes()(2, 1)))
        Assert.NotNull(Find("Check Database"))
        Assert.True(Form.TextBox1.Enabled)
        Assert.False(Form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub Finish_StoresTheThreeComputers_AgainOnlyTheNewThree_ThenClosesWithoutAsking()
        For Each run As String In {"first", "second"}
            ToComputers()
            AddComputers(run)
            Form.Button1.PerformClick()
            Form.Button1.PerformClick()
            Assert.Equal({"1 " & run & "1 10.0.0.1", "2 " & run & "2 10.0.0.2", "3 " & run & "3 10.0.0.3"},
                         SqlServer.Server.Databases("PingIPDB")("IPs").Rows.Select(Function(row) row("Id") & " " & row("Compname") & " " & row("Compip")))
            Assert.Equal(Color.Green, Form.Label3.BackColor)
            Assert.Equal("close", Form.Button3.Text)
            Form.Button3.PerformClick()
            Assert.True(Form.IsDisposed)
        Next
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub Finish_WhenTheServerRejectsARow_ShowsWhyInRedAndKeepsCancel()
        ToComputers()
        AddComputers("pc")
        ' An IPs table of another shape is already in PingIPDB, so the server rejects each row.
        SqlServer.Server.Databases("PingIPDB") = New Dictionary(Of String, SqlServer.Table)(StringComparer.OrdinalIgnoreCase) From {
            {"IPs", New SqlServer.Table With {.Columns = New List(Of String) From {"Id", "Name"}}}}
        Form.Button1.PerformClick()
        Form.Button1.PerformClick()
        Assert.StartsWith("Invalid column name 'Compname'.", Assert.Single(Shown))
        Assert.Equal(Color.Red, Form.Label3.BackColor)
        Assert.Equal("Cancel", Form.Button3.Text)
    End Sub
End Class
