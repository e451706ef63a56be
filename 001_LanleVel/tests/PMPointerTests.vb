Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' These tests all work on the one pointer file and the ini files of the process, and they run one
''' at a time, so each test sets up the state it needs before it asserts anything.
''' </summary>
Public Class PMPointerTests
    <Fact>
    Public Sub DataPathIsMadeWithDefaultsAndEnterpriseFoldersHangFromIt()
        ' With the pointer file removed, reading the data path gives the default and creates the
        ' file again, which is why PMPointerExists is true straight after the read.
        PMPointer.RemovePointerXML()
        Assert.Equal(PMPointer.GetDefaultDataPath, PMPointer.GetDataPath())
        Assert.True(PMPointer.PMPointerExists())

        PMPointer.SaveDataPath("/srv/data")
        ' The enterprise folders are joined with a backslash whatever separators the saved path
        ' uses, so "/srv/data" with enterprise "42" gives "/srv/data\42\Files".
        Assert.Equal("/srv/data\42\Files", PMPointer.GetFilesPath("42"))
        Assert.Equal("/srv/data\42\Materials", PMPointer.GetMaterialsPath("42"))
        Assert.Equal("/srv/data\42\Swatches", PMPointer.GetSwatchesPath("42"))
        Assert.Equal("/srv/data\42\Images", PMPointer.GetImagesPath("42"))
        Assert.Equal("/srv/data\42\Symbols", PMPointer.GetSymbolsPath("42"))
        ' The 2D and 3D symbol folders sit one level below the Symbols folder of the same
        ' enterprise.
        Assert.Equal("/srv/data\42\Symbols\2D", PMPointer.Get2DSymbolsPath("42"))
        Assert.Equal("/srv/data\42\Symbols\3D", PMPointer.Get3DSymbolsPath("42"))
    End Sub

    <Fact>
    Public Sub CatalogServerIsKeptResetAndRemoved()
        PMPointer.SaveServerAddress("catalog.local")
        PMPointer.SaveServerPort("3310")
        Assert.Equal("catalog.local", PMPointer.GetServerAddress())
        Assert.Equal("3310", PMPointer.GetServerPort())

        ' CreatePointerXML resets a file that already exists: the address becomes empty and the
        ' port goes back to "53697".
        PMPointer.CreatePointerXML()
        Assert.Equal("", PMPointer.GetServerAddress())
        Assert.Equal("53697", PMPointer.GetServerPort())

        PMPointer.RemovePointerXML()
        Assert.False(PMPointer.PMPointerExists())
        ' Reading the port while no file exists gives the default and writes the file again, as
        ' the next assertion checks.
        Assert.Equal("53697", PMPointer.GetServerPort())
        Assert.True(PMPointer.PMPointerExists())
    End Sub

    <Fact>
    Public Sub MissingElementsReadAsDefaultsAndAreAddedOnSave()
        PMPointer.CreatePointerXML()
        ' A bare root element with no children stands for a pointer file that is missing every
        ' setting.
        File.WriteAllText(PMPointer.GetPointerPath, "<Paths />")
        Assert.Equal("", PMPointer.GetServerAddress())
        Assert.Equal("53697", PMPointer.GetServerPort())
        Assert.Equal(PMPointer.GetDefaultDataPath, PMPointer.GetDataPath())

        PMPointer.SaveServerPort("3312")
        Assert.Equal("3312", PMPointer.GetServerPort())
        ' Saving into the bare root adds the missing element instead of failing.
        Assert.Contains("<ServerPort>3312</ServerPort>", File.ReadAllText(PMPointer.GetPointerPath))
    End Sub

    <Fact>
    Public Sub InstalledServerIniKeepsPortAndCatalogPath()
        ' The ini path uses forward slashes, and without the file the port and catalog path read
        ' as defaults.
        Dim ini As String = (Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MySQL\MySQL Server 5.6\my.ini").Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(ini))
        File.Delete(ini)
        Assert.Equal("53697", PMPointer.GetMyPort())
        ' The forward slashes that the ini file keeps are turned back, the default's too.
        Assert.Equal(PMPointer.GetDefaultCatalogDataPath.Replace("/", "\"), PMPointer.GetCatalogDataPath())

        ' Both sections have a port key, and only the one under [mysqld] is read, so the result is
        ' 3307.
        File.WriteAllText(ini, "[client]" & vbLf & "port=3306" & vbLf & "[mysqld]" & vbLf & "port=3307" & vbLf)
        Assert.Equal("3307", PMPointer.GetMyPort())
        ' The server's own port is written and read back; the client port stays.
        PMPointer.SaveMyPort("3308")
        Assert.Equal("3308", PMPointer.GetMyPort())
        PMPointer.SaveCatalogDataPath("D:\MySQL\Data")
        Assert.Equal("D:\MySQL\Data", PMPointer.GetCatalogDataPath())
        ' SaveMyPort changes the port line in place, and the datadir, which had no line, is added
        ' at the end of [mysqld] with forward slashes.
        Assert.Equal("[client]|port=3306|[mysqld]|port=3308|datadir=D:/MySQL/Data", String.Join("|", File.ReadAllLines(ini)))
    End Sub

    <Fact>
    Public Sub InstallerIniBesideTheAssemblyTakesItsSettings()
        ' The installer reads and writes a my.ini in the folder of the assembly that holds
        ' PMPointer, not the one under Program Files.
        Dim ini As String = Path.Combine(Path.GetDirectoryName(GetType(PMPointer).Assembly.Location), "my.ini")
        File.Delete(ini)
        Assert.Equal("53697", PMPointer.GetMyPortInstaller())
        Assert.Equal(PMPointer.GetDefaultCatalogDataPath.Replace("/", "\"), PMPointer.GetCatalogDataPathInstaller())

        PMPointer.SaveMyPortInstaller("3309")
        PMPointer.SaveCatalogDataPathInstaller("C:\ProgramData\Catalog")
        PMPointer.SavePoolMemoryInstaller("2G")
        PMPointer.SaveErrorLogsInstaller()
        Assert.Equal("3309", PMPointer.GetMyPortInstaller())
        Assert.Equal("C:\ProgramData\Catalog", PMPointer.GetCatalogDataPathInstaller())
        Dim name As String = Environment.MachineName
        ' The installer file is built from scratch under a single [mysqld] section, with one line
        ' for each save in call order, and the log names come from the machine name.
        Assert.Equal("[mysqld]|port=3309|datadir=C:/ProgramData/Catalog|innodb_buffer_pool_size=2G|general_log_file=" & name & ".log|slow_query_log_file=" & name & "-slow.log|log-error=" & name & ".err",
                     String.Join("|", File.ReadAllLines(ini)))

        ' Seventy per cent of the free memory, in whole gigabytes.
        Assert.True(PMPointer.GetPoolMemoryInstallerInteger() > 0)
        PMPointer.SavePoolMemoryInstaller()
        ' The pattern allows commas in the number as well as digits, followed by G and a line
        ' feed.
        Assert.Matches("innodb_buffer_pool_size=[\d,]+G" & vbLf, File.ReadAllText(ini))
    End Sub
End Class
