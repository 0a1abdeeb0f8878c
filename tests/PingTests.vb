Public Class PingTests

    <Fact>
    Public Sub PingPrintsTheServiceStatus()
        Dim data As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(data, "crs"))
        Using service As New StandInService(data)
            Dim output As String = service.Run("ping")

            ' Only the crs folder exists in the data folder, so crs is the only data set listed.
            Assert.Contains("Ping was successful, Returned message was ""CAMA_WSE stand-in for " & User & ", data sets: crs""", output)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordFailsAuthentication()
        Using service As New StandInService(NewFolder())
            Dim output As String = RunClient("ping", "-user=" & User, "-password=wrong", "-url=" & service.Url)

            Assert.Equal("Error: Authentication Failed.", output.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub PasswordKeepsItsEqualsSigns()
        ' The password holds two '=' signs. Success shows that each program keeps everything after
        ' the first '=' as the value.
        Using service As New StandInService(NewFolder(), "s3=cr=et")
            Assert.Contains("Ping was successful", service.Run("ping"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingDataFolderIsADatabaseError()
        ' The data folder is never created, so Ping answers DBError, which the client must print
        ' as this message.
        Using service As New StandInService(Path.Combine(NewFolder(), "missing"))
            Dim output As String = service.Run("ping")

            Assert.Equal("There was a database error, please try again later", output.Trim())
        End Using
    End Sub

End Class
