' Drives Form1 as the program does, each test on a fresh database of its own made from
' src/Licences.sql (seat 1 taken, seat 2 free) behind a data source AppliDEXT of the test's own.
Public Class Form1Tests

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(folder)
        Dim ini = Path.Combine(folder, "odbc.ini")
        File.WriteAllText(ini, "[AppliDEXT]" & vbLf & "Driver = SQLite3" & vbLf & "Database = " & Path.Combine(folder, "Licences.db") & vbLf)
        Environment.SetEnvironmentVariable("ODBCINI", ini)
        Environment.SetEnvironmentVariable("UserName", "testeur")
        Sql(".read " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Licences.sql"))
    End Sub

    ' Runs one statement on the test's database with the sqlite3 shell and returns what it prints.
    Private Function Sql(statement As String) As String
        Dim start As New ProcessStartInfo("sqlite3") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        start.Arguments = """" & Path.Combine(folder, "Licences.db") & """ """ & statement & """"
        Using shell = Process.Start(start)
            Dim output = shell.StandardOutput.ReadToEnd()
            shell.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Private Function Connexions() As String
        Return Sql("SELECT group_concat(Type || '|' || ID || '|' || Poste || '|' || Utilisateur) FROM Connexions")
    End Function

    ' What the end of a session leaves: seat 2's Statut, the Connexions types, and the Sessions row.
    Private Sub AssertSessionEnded(deconnexion As String)
        Assert.Equal("1,0", Sql("SELECT group_concat(Statut) FROM Licence"))
        Assert.Equal("Connexion|2|Poste 2|testeur,Normale|2|Poste 2|testeur", Connexions())
        Assert.Equal("testeur|2|" & deconnexion, Sql("SELECT group_concat(Utilisateur || '|' || ID || '|' || Deconnexion) FROM Sessions"))
    End Sub

    <Fact>
    Public Sub StartTakesTheFirstFreeSeat()
        Using form As New AppliDEXT.Form1
            form.Show()
            Assert.Equal("dext02", form.TXT_NomUser.Text)
            Assert.Equal("mdp-poste2", form.TXT_Mdp.Text)
            Assert.Equal("Masquer", form.BT_Termine.Text)
            Assert.True(form.BT_Termine.Visible)
            Assert.True(form.Timer1.Enabled)
            Assert.Equal("1,1", Sql("SELECT group_concat(Statut) FROM Licence"))
            Assert.Equal("Connexion|2|Poste 2|testeur", Connexions())
        End Using
    End Sub

    <Fact>
    Public Sub EverySeatTakenShowsThePanelAndLogsNothing()
        Sql("UPDATE Licence SET Statut = 1")
        Dim form As New AppliDEXT.Form1
        form.Show()
        Assert.True(form.Panel1.Visible)
        Assert.False(form.Timer1.Enabled)
        Assert.Equal("0", Sql("SELECT count(*) FROM Connexions"))
        form.BT_Fermturepaslicence.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub MasquerThenTerminerFreesTheSeat()
        Dim form As New AppliDEXT.Form1
        form.Show()
        form.BT_Termine.PerformClick()
        Assert.Equal("Terminer", form.BT_Termine.Text)
        Assert.Equal("0", Sql("SELECT count(*) FROM Sessions"))
        form.BT_Termine.PerformClick()
        Assert.True(form.IsDisposed)
        AssertSessionEnded("0")
    End Sub

    <Fact>
    Public Sub YesKeepsTheSessionAndNoEndsIt()
        Dim form As New AppliDEXT.Form1
        Dim watch As New Timer With {.Interval = 200}
        Dim waited = 0, open = 0, answers = 0
        AddHandler watch.Tick,
            Sub()
                waited += 1
                Dim prompt = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(box) box.Text = "Vérification connexion")
                open = If(prompt Is Nothing, 0, open + 1)
                ' Each prompt is answered after 15 s, 30 s over both: more than the 25 s of one timeout.
                If open = 75 Then
                    answers += 1
                    prompt.Controls.OfType(Of Button).First(Function(button) button.Text = If(answers = 1, "Yes", "No")).PerformClick()
                End If
                ' No end after 90 s: close the form, so the test fails instead of hanging.
                If waited > 450 Then form.Close()
            End Sub
        watch.Start()
        Application.Run(form)
        watch.Dispose()
        Assert.Equal(2, answers)
        AssertSessionEnded("0")
    End Sub

    <Fact>
    Public Sub UnansweredPromptEndsTheProgramOnce()
        Using program = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AppliDEXT.exe") & """") With {.UseShellExecute = False})
            Assert.True(program.WaitForExit(60000))
        End Using
        AssertSessionEnded("1")
    End Sub

End Class
