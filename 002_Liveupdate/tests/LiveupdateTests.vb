''' <summary>Each job of TDSLiveUpdate.exe, run from its own start in a prepared install folder against the stand-in update server.</summary>
Public Class LiveupdateTests
    Private Const Xml As String = "LiveUpdate/webetds/fw45/Web-e-TDS45.xml"

    ''' <summary>The zips the server was asked for, by name.</summary>
    Private Shared Function Zips(ByVal site As Site) As String()
        ' Takes the file name from each logged request line that holds .zip, HEAD and GET alike. A
        ' line beginning "GET /LiveUpdate/webetds/fw45/Entity_45.zip" splits on "/" into "GET ",
        ' "LiveUpdate", "webetds", "fw45" and "Entity_45.zip…", and the part before the first
        ' space is the name. Distinct folds the repeated requests for one zip (HEAD, segments,
        ' retries) into one entry. A proxied line carries an absolute URL and splits differently,
        ' so this suits direct requests only.
        Return site.Requests(".zip").Select(Function(r) r.Split("/"c)(4).Split(" "c)(0)).Distinct().ToArray()
    End Function

    ''' <summary>
    ''' Versions gives Entity 1.0 against the server's 2.0 tree, with every other component at 2.0,
    ''' so Entity is the only newer component. Only its zip may be fetched, and its old file and the
    ''' old version file end up under UpdateVer/Ver1. Direct.txt and the downloaded zip are gone
    ''' afterwards.
    ''' </summary>
    <Fact>
    Public Sub CheckForUpdate_InstallsOnlyTheNewerComponent_AndItsVersionFile()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            inst.Config("UpdateServer", site.Url)
            inst.Versions("1.0", "1.0")
            inst.Write("Direct.txt", "")
            inst.Write("Entity.dll", "old Entity")
            inst.Write("BLL.dll", "old BLL")

            ' Run returns the message boxes answered, one per line, so an empty string means the
            ' update finished without showing any.
            Assert.Equal("", inst.Run())

            Assert.True(inst.Ended)
            Assert.NotEmpty(site.Requests("GET /" & Xml))
            Assert.Equal({"Entity_45.zip"}, Zips(site))
            Assert.StartsWith("Entity.dll 2.0", inst.Read("Entity.dll"))
            ' BLL is 2.0 on both sides, so its file must stay as written.
            Assert.Equal("old BLL", inst.Read("BLL.dll"))
            Assert.Equal(File.ReadAllText(Path.Combine(site.Fw45, "Web-e-TDS45.xml")), inst.Read("Config/Web-e-TDS45.xml"))
            Assert.Contains("<Entity>1.0</Entity>", inst.Read("UpdateVer/Ver1/Web-e-TDS45.xml"))
            Assert.Equal("old Entity", inst.Read("UpdateVer/Ver1/Entity.dll"))
            Assert.Null(inst.Read("Direct.txt"))
            Assert.Null(inst.Read("Temp/Entity_45.zip"))
        End Using
    End Sub

    ''' <summary>A component missing from the installed version file (here Reports) counts as version 0, not as the component read before it, so it is installed.</summary>
    <Fact>
    Public Sub CheckForUpdate_AComponentMissingFromTheInstalledVersions_IsInstalled()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            inst.Config("UpdateServer", site.Url)
            inst.Versions("2.0", "1.0")
            ' Cuts the Reports element out of the version file Versions just wrote. Entity and
            ' every other component stay at 2.0, so Reports alone differs from the server.
            inst.Write("Config/Web-e-TDS45.xml", inst.Read("Config/Web-e-TDS45.xml").Replace("<Reports>2.0</Reports>", ""))
            inst.Write("Direct.txt", "")

            Assert.Equal("", inst.Run())

            Assert.Equal({"Reports_45.zip"}, Zips(site))
            Assert.StartsWith("Reports/Reports.txt 2.0", inst.Read("Reports/Reports.txt"))
        End Using
    End Sub

    ''' <summary>
    ''' Every component is already at the server's version. The server's version file is still read,
    ''' but no zip is fetched and no backup folder is made.
    ''' </summary>
    <Fact>
    Public Sub CheckForUpdate_NothingNewer_RelaunchesTheSoftwareWithoutDownloading()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            inst.Config("UpdateServer", site.Url)
            inst.Versions("2.0", "2.0")
            inst.Write("Direct.txt", "")

            Assert.Equal("", inst.Run())

            Assert.True(inst.Ended)
            Assert.NotEmpty(site.Requests("GET /" & Xml))
            Assert.Empty(Zips(site))
            ' WaitFor polls because the relaunched software writes its log after the updater
            ' itself has ended.
            Assert.True(inst.WaitFor("Web-e-TDS.log", "Web-e-TDS started"))
            Assert.False(Directory.Exists(Path.Combine(inst.Dir, "UpdateVer")))
        End Using
    End Sub

    <Fact>
    Public Sub Download_GoesInTheSegmentsSetThroughTheProxySet()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            ' A name that resolves nowhere: only the proxy, the stand-in server, can answer for it.
            inst.Config("UpdateServer", "http://liveupdate.primary.example")
            inst.Write("Settings/proxySetting.xml", "<root><name>127.0.0.1</name><port>" & site.Url.Split(":"c)(2) & "</port><username></username><password></password></root>")
            ' Three segments, so the zip is expected as three ranged GETs.
            inst.Write("Settings/segment.xml", "<root><seg>3</seg></root>")
            inst.Versions("1.0", "1.0")
            inst.Write("Direct.txt", "")

            Assert.Equal("", inst.Run())

            ' Through a proxy the request line holds the absolute URL. The range each request
            ' asked for is read from between the brackets of its logged line.
            Dim ranges As String() = site.Requests("GET http://liveupdate.primary.example/LiveUpdate/webetds/fw45/Entity_45.zip").Select(Function(r) r.Split("["c)(1).Split("]"c)(0)).ToArray()
            Dim size As Long = New FileInfo(Path.Combine(site.Fw45, "Entity_45.zip")).Length
            ' Segment bounds use integer division, and the last segment runs to the end. For a
            ' 1000-byte zip, 1000 \ 3 = 333 and 2000 \ 3 = 666, giving bytes=0-332, bytes=333-665
            ' and bytes=666-999. Requests may arrive in any order, so they are sorted by length,
            ' then by text, to line up with this list.
            Assert.Equal({"bytes=0-" & (size \ 3 - 1), "bytes=" & size \ 3 & "-" & (size * 2 \ 3 - 1), "bytes=" & size * 2 \ 3 & "-" & (size - 1)}, ranges.OrderBy(Function(r) r.Length).ThenBy(Function(r) r))
            ' The log states the size in kilobytes by integer division, e.g. a 5000-byte zip as 4.
            Assert.Contains("\ 1024 = " & size \ 1024, inst.Read("LiveUpdate.log"))
            Assert.StartsWith("Entity.dll 2.0", inst.Read("Entity.dll"))
        End Using
    End Sub

    ''' <summary>
    ''' A zip of 5000 'x' bytes cannot be unpacked, so every download of it is rejected. The counts
    ''' expect four attempts, each begun with a HEAD: a first download in five ranged GETs and three
    ''' refetches of one GET each. After that comes the corruption message, Entity.dll is left as it
    ''' was, and the software is relaunched.
    ''' </summary>
    <Fact>
    Public Sub CorruptZip_IsFetchedAgainInOneSegment_ThenReported()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            File.WriteAllBytes(Path.Combine(site.Fw45, "Entity_45.zip"), Text.Encoding.ASCII.GetBytes(New String("x"c, 5000)))
            inst.Config("UpdateServer", site.Url)
            inst.Versions("1.0", "1.0")
            inst.Write("Direct.txt", "")
            inst.Write("Entity.dll", "old Entity")

            Assert.Equal("Downloaded update has been corrupted. Please contact to vender. -> OK" & vbLf, inst.Run())

            Assert.True(inst.Ended)
            Assert.Equal(4, site.Requests("HEAD /LiveUpdate/webetds/fw45/Entity_45.zip").Length)
            Assert.Equal(5 + 3, site.Requests("GET /LiveUpdate/webetds/fw45/Entity_45.zip").Length)
            Assert.Equal("old Entity", inst.Read("Entity.dll"))
            Assert.True(inst.WaitFor("Web-e-TDS.log", "Web-e-TDS started"))
        End Using
    End Sub

    ''' <summary>
    ''' No version file is written here, and the test expects a full update: nine zips, the running
    ''' software closed, both services stopped and started again, and the software relaunched.
    ''' </summary>
    <Fact>
    Public Sub FullUpdate_ClosesSoftwareAndServices_InstallsEveryComponent_ThenRestartsThem()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            inst.Config("UpdateServer", site.Url)
            inst.Write("Entity.dll", "old Entity")
            ' Files under Services stand for the two services' state, which must read Running
            ' again after the update.
            inst.Write("Services/BrasatiaServer", "Running")
            inst.Write("Services/WebteltdsServiceUtil", "Running")
            ' The software running meanwhile, under the name the updater looks for (a process is named after its executable).
            Directory.CreateDirectory(inst.Dir & ".run")
            ' A copy of /bin/sleep under the name Web-e-TDS. Run starts it with the argument 60,
            ' so it would live a minute unless the updater closes it.
            File.Copy("/bin/sleep", Path.Combine(inst.Dir & ".run", "Web-e-TDS"))

            Assert.Equal("", inst.Run(running:=Path.Combine(inst.Dir & ".run", "Web-e-TDS")))

            Assert.True(inst.Ended)
            ' Zips counts each zip once, however many requests it took.
            Assert.Equal(9, Zips(site).Length)
            ' Everything after the first item of each component entry is a file path. Files the
            ' test's own folder holds must arrive byte for byte; the rest are generated files
            ' checked by their "name 2.0" opening.
            For Each name As String In UpdateServer.Server.Components.SelectMany(Function(c) c.Skip(1))
                Dim given As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
                If File.Exists(given) Then
                    Assert.Equal(File.ReadAllBytes(given), File.ReadAllBytes(Path.Combine(inst.Dir, name)))
                Else
                    Assert.StartsWith(name & " 2.0", inst.Read(name))
                End If
            Next
            Assert.Equal("old Entity", inst.Read("UpdateVer/Ver0/Entity.dll"))
            ' The service starts are awaited, since they may be logged after the updater has
            ' ended.
            Assert.True(inst.WaitFor("Net.log", "Net Start WebteltdsServiceUtil 5"))
            Assert.True(inst.WaitFor("Net.log", "Net Start BrasatiaServer 5"))
            ' Each Net.log line is split on " : " and its second part kept, dropping what precedes
            ' the separator.
            Dim calls As String() = inst.Read("Net.log").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split({" : "}, StringSplitOptions.None)(1).Trim()).ToArray()
            ' The stops must come first and in this order. The starts may come in either order,
            ' hence sorting them.
            Assert.Equal({"Net Stop BrasatiaServer", "Net Stop WebteltdsServiceUtil"}, calls.Take(2))
            Assert.Equal({"Net Start BrasatiaServer 5", "Net Start WebteltdsServiceUtil 5"}, calls.Skip(2).OrderBy(Function(l) l))
            Assert.Equal("Running", inst.Read("Services/BrasatiaServer"))
            ' The log counts the Web-e-TDS instances closed: the one sleep process Run started.
            Assert.Contains("1 Web-e-TDS Instance Closed", inst.Read("LiveUpdate.log"))
            Assert.True(inst.WaitFor("Web-e-TDS.log", "started"), "relaunched")
        End Using
    End Sub

    <Fact>
    Public Sub MultiUser_ServerMachineKeepsTheUpdateForClients_ClientMachineForTransfer()
        ' Both installs are MULTIUSER; ServerName localhost is the server machine and otherhost a
        ' client. The server machine keeps the zip and version file under Liveupdate and leaves
        ' TrasnferFile (spelled as the program has it) empty. The client keeps them in
        ' TrasnferFile and has no Liveupdate folder. Both end with Entity 2.0.
        Using site As New Site(), server As New Install("MULTIUSER"), client As New Install("MULTIUSER")
            server.Config("ServerName", "localhost", "UpdateServer", site.Url)
            server.Versions("1.0", "1.0")
            server.Write("Direct.txt", "")
            client.Config("ServerName", "otherhost", "UpdateServer", site.Url)
            client.Versions("1.0", "1.0")
            client.Write("Direct.txt", "")

            Assert.Equal("", server.Run())
            Assert.Equal("", client.Run())

            Dim zip As Byte() = File.ReadAllBytes(Path.Combine(site.Fw45, "Entity_45.zip"))
            Assert.Equal(zip, File.ReadAllBytes(Path.Combine(server.Dir, "Liveupdate/Webetds/Entity_45.zip")))
            Assert.Equal(File.ReadAllText(Path.Combine(site.Fw45, "Web-e-TDS45.xml")), server.Read("Liveupdate/Web-e-TDS45.xml"))
            Assert.Empty(Directory.GetFiles(Path.Combine(server.Dir, "TrasnferFile")))
            Assert.Equal(zip, File.ReadAllBytes(Path.Combine(client.Dir, "TrasnferFile/Entity_45.zip")))
            Assert.NotNull(client.Read("TrasnferFile/Web-e-TDS45.xml"))
            Assert.False(Directory.Exists(Path.Combine(client.Dir, "Liveupdate")))
            Assert.StartsWith("Entity.dll 2.0", server.Read("Entity.dll"))
            Assert.StartsWith("Entity.dll 2.0", client.Read("Entity.dll"))
        End Using
    End Sub

    <Fact>
    Public Sub RollBack_RestoresTheBackedUpFiles_WhenInstallingFails()
        ' An update from this machine's NewUpdate folder (PortTransfer.dll) whose folder is there under the name the start
        ' checks (newupdate) but not under the one unpacking reads (NewUpdate; Mono does not fold case): unpacking fails
        ' and the install is rolled back.
        Using inst As New Install("MULTIUSER")
            inst.Config("ServerName", "otherhost")
            inst.Write("PortTransfer.dll", "")
            Directory.CreateDirectory(Path.Combine(inst.Dir, "newupdate"))
            ' These six files must hold their old text after the rollback.
            Dim installed As String() = {"Entity.dll", "DALC.dll", "BLL.dll", "Controllar.dll", "TDSeServer.exe", "BackupRestore.exe"}
            For Each name As String In installed
                inst.Write(name, "old " & name)
            Next

            Dim messages As String = inst.Run()

            ' The failure reaches the user as one message naming the NewUpdate path, answered OK,
            ' and nothing else.
            Assert.Matches("^Could not find a part of the path .*NewUpdate.* -> OK" & vbLf & "$", messages)
            Assert.True(inst.Ended)
            For Each name As String In installed
                Assert.Equal("old " & name, inst.Read(name))
            Next
            ' Web-e-TDS.exe must equal the copy from the test's folder that Install placed there.
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Web-e-TDS.exe")), File.ReadAllBytes(Path.Combine(inst.Dir, "Web-e-TDS.exe")))
            ' No UpdateVer/Ver0 folder may remain after rolling back.
            Assert.False(Directory.Exists(Path.Combine(inst.Dir, "UpdateVer/Ver0")))
            Assert.True(inst.WaitFor("Web-e-TDS.log", "started"))
        End Using
    End Sub

    <Fact>
    Public Sub ShareClient_InstallsWhatTheServerMachineKept_FromItsFolder()
        Using site As New Site(), server As New Install("MULTIUSER"), client As New Install("MULTIUSER")
            ' The server keeps the update in Liveupdate/Webetds, which clients read as LiveUpdate/webetds (one folder on
            ' Windows; Mono does not fold case).
            Directory.CreateDirectory(Path.Combine(server.Dir, "Liveupdate", "Webetds"))
            ' Symlinks make LiveUpdate lead to Liveupdate and Liveupdate/webetds lead to Webetds,
            ' so both spellings reach one folder.
            Process.Start(New ProcessStartInfo("sh", "-c 'ln -s Liveupdate LiveUpdate; ln -s Webetds Liveupdate/webetds'") With {.WorkingDirectory = server.Dir, .UseShellExecute = False}).WaitForExit()
            server.Config("ServerName", "localhost", "UpdateServer", site.Url)
            ' The client takes the update from the server machine's install folder as its share,
            ' not from the update server.
            client.Config("ServerName", "otherhost", "ServerShare", server.Dir)
            ' A file only the client has, which is expected to be gone after the update.
            client.Write("local.dll", "the server")
            For Each inst As Install In {server, client}
                inst.Versions("1.0", "1.0")
                inst.Write("Direct.txt", "")
                inst.Write("Entity.dll", "old Entity")
            Next

            Assert.Equal("", server.Run())
            Assert.Equal("", client.Run())

            Assert.StartsWith("Entity.dll 2.0", client.Read("Entity.dll"))
            ' The client's new Entity.dll is byte for byte the one the server machine installed.
            Assert.Equal(File.ReadAllBytes(Path.Combine(server.Dir, "Entity.dll")), File.ReadAllBytes(Path.Combine(client.Dir, "Entity.dll")))
            ' The client's installed version file is the one the server machine kept.
            Assert.Equal(server.Read("Liveupdate/Web-e-TDS45.xml"), client.Read("Config/Web-e-TDS45.xml"))
            Assert.Equal("old Entity", client.Read("UpdateVer/Ver1/Entity.dll"))
            Assert.Null(client.Read("local.dll"))
        End Using
    End Sub

    <Fact>
    Public Sub Cancel_AsksThenRelaunchesTheSoftwareAndEnds_TheLogTellingTheStepsSoFar()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            inst.Config("UpdateServer", site.Url)
            inst.Write("Entity.dll", "old Entity")
            ' A line from an earlier run. The log must start afresh, so this line may not survive.
            inst.Write("LiveUpdate.log", "a line of the last run" & vbCrLf)

            ' The cancel flag has the driver cancel the run, and Yes answers the stop question.
            ' The log then shows the version file and Entity downloaded, but the download never
            ' completes and Reports is never fetched.
            Assert.Equal("Do you want to stop updation process ? -> Yes" & vbLf, inst.Run("Yes", cancel:=True))

            Assert.True(inst.Ended)
            Assert.True(inst.WaitFor("Web-e-TDS.log", "started"))
            Assert.Equal("old Entity", inst.Read("Entity.dll"))
            Assert.DoesNotContain("Reports_45.zip", Zips(site))
            Dim log As String = inst.Read("LiveUpdate.log")
            Assert.DoesNotContain("last run", log)
            Assert.Contains("xml Download Complete", log)
            Assert.Contains("Download boolentity=True", log)
            Assert.DoesNotContain("Download Process Complete", log)
        End Using
    End Sub

    <Fact>
    Public Sub ServerDown_EndsInTheMaintenanceMessage_AfterTryingTheBackupServer()
        ' start:=False leaves the chosen port with nothing listening, so both the primary and the
        ' backup URL fail.
        Using site As New Site(start:=False), inst As New Install("SINGLEUSER")
            inst.Config("UpdateServer", site.Url, "BackupUpdateServer", site.Url & "/backup")

            ' stopAtMessage ends the run once the message is answered, because the window stays
            ' open and the program would not end by itself.
            Assert.Equal("Update server under maintenance. Please try after some time. -> OK" & vbLf, inst.Run(stopAtMessage:=True))

            Assert.False(inst.Ended, "the window stays open")
            ' The log names the backup URL that was tried.
            Assert.Contains("url = " & site.Url & "/backup/LiveUpdate/webetds/fw45/Web-e-TDS45.xml", inst.Read("LiveUpdate.log"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingComponent_EndsInTheDamagedUpdateMessage_LeavingTheInstallAsItWas()
        Using site As New Site(), inst As New Install("SINGLEUSER")
            ' With Entity_45.zip deleted, the server answers 404 to every request for it. The
            ' program reports this with the same corruption message as for a bad zip.
            File.Delete(Path.Combine(site.Fw45, "Entity_45.zip"))
            inst.Config("UpdateServer", site.Url)
            inst.Versions("1.0", "1.0")
            inst.Write("Direct.txt", "")
            inst.Write("Entity.dll", "old Entity")
            Dim versions As String = inst.Read("Config/Web-e-TDS45.xml")

            Assert.Equal("Downloaded update has been corrupted. Please contact to vender. -> OK" & vbLf, inst.Run())

            Assert.True(inst.Ended)
            Assert.NotEmpty(site.Requests("Entity_45.zip"))
            Assert.All(site.Requests("Entity_45.zip"), Sub(r) Assert.EndsWith("404 Not Found", r))
            Assert.Equal("old Entity", inst.Read("Entity.dll"))
            ' The installed version file must be unchanged, as read before the run.
            Assert.Equal(versions, inst.Read("Config/Web-e-TDS45.xml"))
            Assert.True(inst.WaitFor("Web-e-TDS.log", "started"))
        End Using
    End Sub

    <Fact>
    Public Sub NoSettingsFile_EndsInTheConfigurationError()
        ' With Nothing, no Settings/TDSTYPE.ini is written, so the configuration cannot be loaded.
        Using inst As New Install(Nothing)
            ' StartsWith, because the message line goes on with the answer given after the text.
            Assert.StartsWith("Unable to Load Configuration Setting. Please Contact to Vendor or Reinstall Product.", inst.Run())

            Assert.True(inst.Ended)
            Assert.True(inst.WaitFor("Web-e-TDS.log", "started"))
        End Using
    End Sub
End Class
