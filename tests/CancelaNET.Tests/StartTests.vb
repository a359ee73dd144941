Imports Xunit

''' <summary>CancelaNET.exe's start (004 Program) with "login password": settings file of the program's folder.</summary>
Public Class StartTests

    <Fact>
    Public Sub TheStartRefusesAWrongPasswordAndOpensTheMainWindowForAGoodOne()
        Using project As New Project()
            Dim settings As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lorvavex.ini")
            IO.File.Copy(IO.Path.Combine(project.Folder, "Lorvavex.ini"), settings, True)
            Dim opened As New List(Of String)
            Using timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick, Sub()
                                           For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               If form.Visible Then opened.Add(form.Name) : form.Close()
                                           Next
                                       End Sub
                timer.Start()
                Try
                    Assert.Equal("El usuario especificado no existe, favor de verificar los datos.", CancelaNET.Program.Run({Project.User, "otra-clave"}))
                    Assert.Empty(opened)

                    Assert.Equal(String.Empty, CancelaNET.Program.Run({Project.User, Project.Password}))
                    Assert.Equal({"xCNM100010"}, opened.ToArray())

                    ' A relaunch hands the password in the environment, off the command line.
                    Environment.SetEnvironmentVariable("CANCELANET_PASSWORD", Project.Password)
                    Assert.Equal(String.Empty, CancelaNET.Program.Run({Project.User}))
                    Assert.Null(Environment.GetEnvironmentVariable("CANCELANET_PASSWORD"))
                    Assert.Equal({"xCNM100010", "xCNM100010"}, opened.ToArray())
                Finally
                    IO.File.Delete(settings)
                End Try
            End Using
        End Using
    End Sub

End Class
