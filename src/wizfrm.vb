' Runs a three-step wizard that records computers to ping in a SQL Server database. On load, a
' one-shot timer restores the server name from MyXML.xml and adds a Check Database button. That
' button saves the name back to the file and tests a Windows-authenticated connection to master.
' Button1 then advances on the shared stepno field: step 1 shows a three-row grid of name and IP
' boxes, and Add Computers copies them into data_sql. The Finish step creates PingIPDB and its IPs
' table if missing and replaces the table's rows with those three. Button2 steps back and Button3
' closes the form.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml
Public Class wizfrm
    Dim connetionString As String
    Dim connection As SqlConnection
    Dim mycommand As SqlCommand
    Dim rdr As SqlDataReader

    Private Sub wizfrm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    End Sub
    ''' <summary>
    ''' Button1 and Button2 start disabled, and Button1 is enabled only by a successful server
    ''' check.
    ''' </summary>
    Private Sub wizfrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Add IPs Wizard"
        ' The tick handler stops the timer first, so this gives a single delayed run of readxml
        ' and Addbutt 500 ms after load.
        Timer1.Interval = 500
        Timer1.Start()
        Label4.Text = ""

        AddHandler butt.Click, AddressOf butt_click
        AddHandler addbut.Click, AddressOf addbut_click
        Button1.Enabled = False
        Button2.Enabled = False
        ' Three rows by two columns, indexed (row, column): column 0 holds computer names and
        ' column 1 holds IPs. The boxes themselves are created in Button1's step 1.
        datatextboxarr = New TextBox(2, 1) {}

    End Sub
    Dim butt As New Button
    Dim stepno As Integer

    ''' <summary>
    ''' Setting Handled to True drops the key, so only digits, '.', Backspace and Enter reach the
    ''' box. Typing 'a', for example, is discarded.
    ''' </summary>
    Private Sub arrtext_keypress(sender As Object, e As KeyPressEventArgs)
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = Chr(Keys.Back) Or e.KeyChar = Chr(Keys.Enter))
    End Sub
    ''' <summary>
    ''' The server name is written to the XML file before it is tested, so the file holds whatever
    ''' was typed even if the connection then fails.
    ''' </summary>
    Private Sub butt_click(sender As Object, e As EventArgs)
        Firststep()
        check_database()
    End Sub
    Private Sub addbut_click(sender As Object, e As EventArgs)
        secndstep()
    End Sub
    Dim datatextboxarr(,) As TextBox
    Dim compname_lab As New Label
    Dim compip_lab As New Label
    Dim data_sql(2, 1) As String
    Dim addbut As New Button
    ''' <summary>
    ''' Copies the grid into data_sql in the same (row, column) layout that thrdstep reads, then
    ''' unlocks Next. On the data step this is the only place Button1 is enabled.
    ''' </summary>
    Private Function secndstep()
        For i As Integer = 0 To 1
            For j As Integer = 0 To 2

                If datatextboxarr(j, i).Text Is Nothing Then


                    data_sql(j, i) = "Nthing"
                Else
                    data_sql(j, i) = datatextboxarr(j, i).Text
                End If

            Next j
        Next i
        stepno = 2
        Button1.Enabled = True
    End Function
    Private Function check_database()
        ' The name is stored globally because thrdstep builds its connection strings from it
        ' rather than from TextBox1.
        GlobalVariables.defultservername = TextBox1.Text

        Dim connetionstr As String = "Server=" & GlobalVariables.defultservername & ";Database=master;Integrated Security=SSPI"
        Dim mycon As New SqlConnection(connetionstr)
        ' Success is decided in Finally by the connection state, not in the Try block. An open
        ' connection is closed, reported ready and moves the wizard to step 1. A failed Open
        ' leaves it closed, so only the Catch messages apply.
        Try
            mycon.Open()
        Catch ex As Exception
            Label4.Text = "Connection error in your server name"
            Label1.BackColor = Color.Red
            Button1.Enabled = False
        Finally
            If mycon.State = ConnectionState.Open Then
                mycon.Close()
                Label4.Text = "Your SQL Server is ready"
                Button1.Enabled = True
                stepno = 1
            End If
        End Try
    End Function
    ''' <summary>
    ''' Creates MyXML.xml holding one Server_name element under DataBase_Configration, and does
    ''' nothing when the file already exists.
    ''' </summary>
    Private Function writexml()
        Const FILE_NAME As String = "MyXML.xml"
        If File.Exists(FILE_NAME) = False Then
            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            settings.Indent = True
            Dim writer As XmlWriter = XmlWriter.Create(FILE_NAME, settings)
            With writer
                .WriteStartDocument()
                .WriteComment("Check Network Configration")
                .WriteStartElement("DataBase_Configration")
                .WriteStartElement("Server_name")
                .WriteString(TextBox1.Text)
                .WriteEndElement()
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
            MessageBox.Show("XML file saved.")
        End If
    End Function
    Private Function readxml()
        ' read xml
        Const FILE_NAME As String = "MyXML.xml"

        If File.Exists(FILE_NAME) = True Then

            Dim xmlReader As XmlTextReader = New XmlTextReader(FILE_NAME)
            xmlReader.DtdProcessing = DtdProcessing.Prohibit
            While (xmlReader.Read())
                Select Case xmlReader.NodeType
                    Case XmlNodeType.Element
                        ' Closing the reader makes the next Read return False, so the loop ends
                        ' right after the first Server_name element has been copied into TextBox1.
                        If (xmlReader.Name = "Server_name") Then
                            TextBox1.Text = xmlReader.ReadInnerXml
                            xmlReader.Close()
                        End If
                End Select
            End While
            ' end read xml
        Else
            MessageBox.Show("The filename you selected was not found.")
        End If
    End Function
    ''' <summary>
    ''' When the file is missing, this does the same write as writexml. Otherwise it loads the
    ''' existing document and overwrites only the text of the root's Server_name child, so the rest
    ''' of the file is kept.
    ''' </summary>
    Private Function Firststep()
        Const FILE_NAME As String = "MyXML.xml"
        If File.Exists(FILE_NAME) = False Then
            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            settings.Indent = True
            Dim writer As XmlWriter = XmlWriter.Create(FILE_NAME, settings)
            With writer
                .WriteStartDocument()
                .WriteComment("Check Network Configration")
                .WriteStartElement("DataBase_Configration")
                .WriteStartElement("Server_name")
                .WriteString(TextBox1.Text)
                .WriteEndElement()
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
            MessageBox.Show("XML file saved.")
        Else
            Dim document As XmlDocument = New XmlDocument
            ' Clearing the resolver stops the load from fetching external resources referenced by
            ' the file.
            document.XmlResolver = Nothing
            document.Load(FILE_NAME)
            document.DocumentElement("Server_name").InnerText = TextBox1.Text
            document.Save(FILE_NAME)
        End If
    End Function
    ''' <summary>
    ''' Places the Check Database button. Back from step 2 re-adds this same instance instead of
    ''' calling this again.
    ''' </summary>
    Private Function Addbutt()

        butt.Text = "Check Database"
        butt.Visible = True

        butt.Location = New Point(381, 174)
        Me.Controls.Add(butt)
    End Function
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Stop()

        readxml()

        Addbutt()

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        compname_lab.Location = New Point(160, 18)
        compname_lab.Visible = True
        compname_lab.Text = "Computer Name"
        compip_lab.Text = "Computer IP"
        compip_lab.Location = New Point(293, 18)
        compip_lab.Visible = True
        ' stepno names the step being left: 1 after a good server check, 2 on the data grid, 3 on
        ' the finish page.
        Select Case stepno
            Case 1
                Me.Controls.Remove(butt)
                Me.Controls.Remove(Label4)
                Me.Controls.Add(compname_lab)
                Me.Controls.Add(compip_lab)

                ' stepno becomes 2 here, and Next stays disabled until Add Computers runs
                ' secndstep.
                stepno = 2
                Button1.Enabled = False


                For i As Integer = 0 To 1
                    For j As Integer = 0 To 2

                        ' Boxes are created fresh each time step 1 is passed, so going back to the
                        ' server page and forward again discards earlier entries.
                        datatextboxarr(j, i) = New TextBox
                        datatextboxarr(j, i).Visible = True
                        ' No longer than the IPs columns: 30 for a name, 20 for an IP.
                        datatextboxarr(j, i).MaxLength = If(i = 0, 30, 20)
                        ' Row j, column i sits at (160 + 133i, 40 + 25j). Row 2 of the IP column
                        ' lands at (293, 90), under the Computer IP label at x 293.
                        datatextboxarr(j, i).Location = New Point(160 + i * 133, 40 + j * 25)
                        Me.Controls.Add(datatextboxarr(j, i))


                    Next j
                Next i
                ' m runs only over 1, so the key filter is attached to the IP column alone, and
                ' names accept any character.
                For l As Integer = 0 To 2
                    For m As Integer = 1 To 1

                        AddHandler datatextboxarr(l, m).KeyPress, AddressOf arrtext_keypress

                    Next m
                Next l

                Button2.Enabled = True
                TextBox1.Enabled = False
                Label1.BackColor = Color.Green
                addbut.Text = "Add Computers"
                addbut.Visible = True
                addbut.Location = New Point(400, 174)
                Me.Controls.Add(addbut)
            ' Boxes are only removed from the form, not disposed, so Back from step 3 can put them
            ' back with their text.
            Case 2
                Me.Controls.Remove(compname_lab)
                Me.Controls.Remove(compip_lab)
                Me.Controls.Remove(addbut)


                For i As Integer = 0 To 1
                    For j As Integer = 0 To 2

                        Me.Controls.Remove(datatextboxarr(j, i))


                    Next j
                Next i
                Label2.BackColor = Color.Green
                stepno = 3
                Button1.Text = "Finish"

            ' Button3 is set to close before thrdstep runs, and thrdstep switches it back to
            ' Cancel if storing fails.
            Case 3
                Button1.Enabled = False
                Button2.Enabled = False
                Button3.Text = "close"
                Label3.BackColor = Color.Green
                thrdstep()
        End Select

    End Sub

    Private Function thrdstep()
        Dim mycon As New SqlConnection("Server=" & GlobalVariables.defultservername & ";Database=master;Integrated Security=SSPI")
        ' It opens only after PingIPDB exists, so it can target it directly.
        Dim mycon1 As New SqlConnection("Server=" & GlobalVariables.defultservername & ";Database=PingIPDB;Integrated Security=SSPI")
        Try
            Dim command As New SqlCommand("CREATE DATABASE PingIPDB ", mycon)
            Dim dbCount As Byte = 0
            ' The existence check runs on master, and CREATE DATABASE executes only when it
            ' returns 0.
            Dim command1 As New SqlCommand("SELECT case when exists (select 1 from sys.Databases where Name = @DbName) then 1 else 0 end as DbExists", mycon)
            command1.Parameters.AddWithValue("@DbName", "PingIPDB")
            mycon.Open()
            dbCount = command1.ExecuteScalar()
            If dbCount = 1 Then
                If mycon.State = ConnectionState.Open Then
                    mycon.Close()

                End If
            Else

                command.ExecuteNonQuery()
                If mycon.State = ConnectionState.Open Then
                    mycon.Close()

                End If
            End If
            ' The check goes through PingIPDB's information_schema, so an IPs table in another
            ' database does not count.
            Dim comtbl As New SqlCommand("select case when exists((select * from information_schema.tables where table_name = 'IPs')) then 1 else 0 end", mycon1)
            Dim comtbl1 As New SqlCommand("CREATE TABLE IPs (Id int IDENTITY, Compname VARCHAR(30), Compip VARCHAR(20), Status int)", mycon1)

            mycon1.Open()
            Dim tblnum As Byte = 0
            tblnum = comtbl.ExecuteScalar()
            If tblnum = 1 Then

            Else

                comtbl1.ExecuteNonQuery()

            End If
            ' Truncating before the inserts makes each Finish replace the table's contents with
            ' the current three rows instead of appending, and it also resets the Id identity.
            Dim cleardata As New SqlCommand("TRUNCATE TABLE IPs", mycon1)
            cleardata.ExecuteNonQuery()

            Dim mycomD1 As New SqlCommand("INSERT INTO IPs(Compname, Compip) VALUES(@Compname, @Compip)", mycon1)
            mycomD1.Parameters.AddWithValue("@Compname", data_sql(0, 0))
            mycomD1.Parameters.AddWithValue("@Compip", data_sql(0, 1))
            Dim mycomD2 As New SqlCommand("INSERT INTO IPs(Compname, Compip) VALUES(@Compname, @Compip)", mycon1)
            mycomD2.Parameters.AddWithValue("@Compname", data_sql(1, 0))
            mycomD2.Parameters.AddWithValue("@Compip", data_sql(1, 1))
            Dim mycomD3 As New SqlCommand("INSERT INTO IPs(Compname, Compip) VALUES(@Compname, @Compip)", mycon1)
            mycomD3.Parameters.AddWithValue("@Compname", data_sql(2, 0))
            mycomD3.Parameters.AddWithValue("@Compip", data_sql(2, 1))

            mycomD1.ExecuteNonQuery()
            mycomD2.ExecuteNonQuery()
            mycomD3.ExecuteNonQuery()
            If mycon1.State = ConnectionState.Open Then
                mycon1.Close()

            End If
        Catch ex As Exception
            ' The finish step did not store the data: say why, and Cancel asks again before closing.
            MessageBox.Show(ex.Message)
            Label3.BackColor = Color.Red
            Button3.Text = "Cancel"
        Finally
            ' Both connections are disposed even when an earlier step threw, which also closes any
            ' that are still open.
            mycon.Dispose()
            mycon1.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' The button text is the state flag: it reads close only after thrdstep ran without failing.
    ''' Any other text asks for confirmation before the form is disposed.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If Button3.Text = "close" Then
            Me.Dispose()
        Else
            Dim result As MsgBoxResult = MsgBox("Please note your data will be lost Are you sure?", MsgBoxStyle.OkCancel, "Alert")
            If result = MsgBoxResult.Ok Then

                Me.Dispose()

            End If
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Back works from the current stepno. Case 1 has nothing to undo, and Button2 is disabled
        ' there anyway.
        Select Case stepno
            Case 1
            ' Returns to the server page: the grid and its labels are removed and the server box
            ' is editable again. Next stays off until Check Database succeeds again.
            Case 2
                Me.Controls.Add(butt)
                Me.Controls.Add(Label4)

                Me.Controls.Remove(compname_lab)
                Me.Controls.Remove(compip_lab)
                Me.Controls.Remove(addbut)
                stepno = 1
                Button1.Enabled = True
                For i As Integer = 0 To 1
                    For j As Integer = 0 To 2

                        Me.Controls.Remove(datatextboxarr(j, i))


                    Next j
                Next i
                Button2.Enabled = False
                TextBox1.Enabled = True
                Button1.Enabled = False
                Label1.BackColor = Color.WhiteSmoke

            ' Puts back the same box instances, so typed values reappear. Next is disabled, so Add
            ' Computers must be pressed again to refresh data_sql before finishing.
            Case 3

                Me.Controls.Add(compname_lab)
                Me.Controls.Add(compip_lab)
                Me.Controls.Add(addbut)


                For i As Integer = 0 To 1
                    For j As Integer = 0 To 2

                        Me.Controls.Add(datatextboxarr(j, i))


                    Next j
                Next i
                Label2.BackColor = Color.WhiteSmoke
                Button1.Text = "Next"
                Button1.Enabled = False
                stepno = 2
        End Select
    End Sub

End Class
