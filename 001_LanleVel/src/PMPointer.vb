' Keeps the program's data folder and database server settings in a small XML pointer file under
' the shared public folder, and reads and writes port, data directory, buffer pool and log
' settings in a my.ini file. That my.ini is either the one under Program Files or, for the
' Installer methods, the one beside the running assembly. Every pointer read or save first creates
' the XML with defaults if it is missing, then loads it fresh from disk, so nothing is cached
' between calls. INI access goes through the Windows profile-string API declared at the end.
Imports System.Xml
Imports System.IO

Public Class PMPointer
    Public Const GetDefaultDBAddress = ""
    ''' <summary>
    ''' Fallback port used when the pointer XML or my.ini has no port value; CreatePointerXML also
    ''' writes it as the initial ServerPort.
    ''' </summary>
    Public Const GetDefaultDBPort = "53697"

    Public Const GetAWSServer = "catalog-db.example"
    Public Const GetAWSPort = "53697"

    Public Const GetPMAccessServer = "access-db.example"
    Public Const GetPMAccessPort = "60294"

    Public Const GetPMServer = "remote.example"
    Public Const GetPMServerPort = "53697"


    ''' <summary>
    ''' Shared fields initialise in the order written, so each one here must stay below the fields
    ''' it builds on. Taking the parent of the common Documents folder turns, for example,
    ''' C:\Users\Public\Documents into C:\Users\Public. A host with no common Documents folder
    ''' uses its common application data folder instead.
    ''' </summary>
    Public Shared GetPublicFolder As String = If(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) = "", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)))
    Public Shared GetPMFolder As String = String.Format("{0}\LanleVel", GetPublicFolder)
    Public Shared GetDefaultDataPath As String = String.Format("{0}\Data", GetPMFolder)

    ''' <summary>
    ''' Fallback for the catalog data directory when my.ini has no datadir key; it sits under the
    ''' common application data folder, not under GetPMFolder.
    ''' </summary>
    Public Shared GetDefaultCatalogDataPath As String = String.Format("{0}\MySQL\MySQL Server 5.6\Data", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
    Public Shared GetPointerPath As String = String.Format("{0}\PMPointer.xml", GetPMFolder)

#Region "Functions"
    ''' <summary>
    ''' Returns the Data element's text, or GetDefaultDataPath if the element is absent; an empty
    ''' Data element yields an empty string, not the default.
    ''' </summary>
    Public Shared Function GetDataPath() As String
        If Not (File.Exists(GetPointerPath)) Then CreatePointerXML()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(GetPointerPath)

        Dim xPath As String = GetDefaultDataPath

        Dim selectedNode As XmlNode = xmlDoc.SelectSingleNode("Paths/Data")
        If (selectedNode IsNot Nothing) Then xPath = selectedNode.InnerText

        Return xPath
    End Function
    ''' <summary>
    ''' Each per-enterprise path re-reads the pointer XML through GetDataPath, e.g. data path
    ''' D:\Data and enterprise 42 give D:\Data\42\Files; no folder is created here.
    ''' </summary>
    Public Shared Function GetFilesPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Files", GetDataPath, EnterpriseID)
    End Function
    Public Shared Function GetMaterialsPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Materials", GetDataPath, EnterpriseID)
    End Function
    Public Shared Function GetSwatchesPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Swatches", GetDataPath, EnterpriseID)
    End Function
    Public Shared Function GetImagesPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Images", GetDataPath, EnterpriseID)
    End Function
    Public Shared Function GetSymbolsPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Symbols", GetDataPath, EnterpriseID)
    End Function
    Public Shared Function Get2DSymbolsPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Symbols\2D", GetDataPath, EnterpriseID)
    End Function
    Public Shared Function Get3DSymbolsPath(ByVal EnterpriseID As String) As String
        Return String.Format("{0}\{1}\Symbols\3D", GetDataPath, EnterpriseID)
    End Function

    ''' <summary>
    ''' Unlike the port and data getters, a missing ServerAddress element falls back to an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetServerAddress() As String
        If Not (File.Exists(GetPointerPath)) Then CreatePointerXML()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(GetPointerPath)

        Dim xAddress As String = ""

        Dim selectedNode As XmlNode = xmlDoc.SelectSingleNode("Paths/ServerAddress")
        If (selectedNode IsNot Nothing) Then xAddress = selectedNode.InnerText

        Return xAddress
    End Function
    Public Shared Function GetServerPort() As String
        If Not (File.Exists(GetPointerPath)) Then CreatePointerXML()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(GetPointerPath)

        Dim xPort As String = GetDefaultDBPort

        Dim selectedNode As XmlNode = xmlDoc.SelectSingleNode("Paths/ServerPort")
        If (selectedNode IsNot Nothing) Then xPort = selectedNode.InnerText

        Return xPort

    End Function
    ''' <summary>
    ''' Reads the port key of the mysqld section; a missing file or key gives GetDefaultDBPort.
    ''' </summary>
    Public Shared Function GetMyPort() As String
        Return ReadINI(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MySQL\MySQL Server 5.6\my.ini", "mysqld", "port", GetDefaultDBPort)
    End Function

    Public Shared Function GetMyPortInstaller() As String
        Return ReadINI(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\my.ini", "mysqld", "port", GetDefaultDBPort)
    End Function

    Public Shared Function GetCatalogDataPath() As String
        ' datadir is stored with forward slashes (see SaveCatalogDataPath), so they are turned
        ' back into backslashes, e.g. C:/DB/Data becomes C:\DB\Data.
        Return ReadINI(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MySQL\MySQL Server 5.6\my.ini", "mysqld", "datadir", GetDefaultCatalogDataPath).Replace("/", "\")
    End Function
    Public Shared Function GetCatalogDataPathInstaller() As String
        Return ReadINI(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\my.ini", "mysqld", "datadir", GetDefaultCatalogDataPath).Replace("/", "\")
    End Function
#End Region
#Region "Subs"

    Public Shared Sub SaveServerAddress(ByVal address As String)
        UpdatePointer(address, "ServerAddress")
    End Sub
    Public Shared Sub SaveServerPort(ByVal portnumber As String)
        UpdatePointer(portnumber, "ServerPort")
    End Sub
    Public Shared Sub SaveMyPort(ByVal portnumber As String)
        WriteINI(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MySQL\MySQL Server 5.6\my.ini", "mysqld", "port", portnumber)
    End Sub
    Public Shared Sub SaveMyPortInstaller(ByVal portnumber As String)
        WriteINI(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\my.ini", "mysqld", "port", portnumber)
    End Sub
    Public Shared Sub SavePoolMemoryInstaller()
        SavePoolMemoryInstaller(GetPoolMemoryInstallerString)
    End Sub
    Public Shared Sub SavePoolMemoryInstaller(ByVal poolmemory As String)
        WriteINI(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\my.ini", "mysqld", "innodb_buffer_pool_size", poolmemory)
    End Sub
    Public Shared Function GetPoolMemoryInstallerString() As String
        ' Converts bytes to gigabytes and formats with no decimals and a G suffix; with 8 GiB
        ' free, 70% is 6012954214 bytes, about 5.6, which the format rounds to 6G.
        Dim availableGB As Double = GetPoolMemoryInstallerInteger() / 1024 / 1024 / 1024

        Return Format(availableGB, "###,###,##0G")
    End Function
    Public Shared Function GetPoolMemoryInstallerInteger() As ULong
        ' Takes 70% of the currently available physical memory, not of the installed total,
        ' rounded down to whole bytes, so the result depends on machine load at the time of the
        ' call.
        Dim total As Double = My.Computer.Info.AvailablePhysicalMemory
        Dim available As ULong = Math.Floor(total * 0.7)
        Return available
    End Function

    Public Shared Sub SaveErrorLogsInstaller()
        ' Log file names are relative and built from the computer name, e.g. a machine named PC1
        ' gets PC1.log, PC1-slow.log and PC1.err.
        Dim computerName As String = My.Computer.Name
        Dim configFile As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\my.ini"

        WriteINI(configFile, "mysqld", "general_log_file", computerName & ".log")
        WriteINI(configFile, "mysqld", "slow_query_log_file", computerName & "-slow.log")
        WriteINI(configFile, "mysqld", "log-error", computerName & ".err")

    End Sub
    Public Shared Sub SaveCatalogDataPath(ByVal catalogpath As String)
        ' Backslashes become forward slashes before writing, the reverse of GetCatalogDataPath, so
        ' a save followed by a read returns the same path.
        WriteINI(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MySQL\MySQL Server 5.6\my.ini", "mysqld", "datadir", catalogpath.Replace("\", "/"))
    End Sub
    Public Shared Sub SaveCatalogDataPathInstaller(ByVal catalogpath As String)
        WriteINI(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\my.ini", "mysqld", "datadir", catalogpath.Replace("\", "/"))
    End Sub
    Public Shared Sub SaveDataPath(ByVal FolderPath As String)
        UpdatePointer(FolderPath, "Data")
    End Sub

    ''' <summary>
    ''' Sets the text of the named child of the root element, creating that child at the end of the
    ''' root if absent, then saves the whole file; Node must be a valid XML element name or
    ''' CreateElement throws.
    ''' </summary>
    Private Shared Sub UpdatePointer(ByVal Value As String, ByVal Node As String)
        If Not (File.Exists(GetPointerPath)) Then CreatePointerXML()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(GetPointerPath)

        ' The XPath is relative to the root, so Node is a bare element name such as Data.
        Dim selectedNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode(Node)

        If (selectedNode Is Nothing) Then
            Dim newNode As XmlElement = xmlDoc.CreateElement(Node)
            Dim newText As XmlText = xmlDoc.CreateTextNode(Value)
            xmlDoc.DocumentElement.AppendChild(newNode)
            ' LastChild is the element appended on the line above, so the text lands inside it.
            xmlDoc.DocumentElement.LastChild.AppendChild(newText)
        Else
            selectedNode.InnerText = Value
        End If

        xmlDoc.Save(GetPointerPath)
    End Sub
    Public Shared Function PMPointerExists() As Boolean
        Return File.Exists(GetPointerPath)
    End Function
    ''' <summary>
    ''' Rewrites the pointer file with defaults, discarding any saved data path, server address and
    ''' port; the getters call it only when the file is missing.
    ''' </summary>
    Public Shared Sub CreatePointerXML()

        If Not (Directory.Exists(GetPMFolder)) Then Directory.CreateDirectory(GetPMFolder)
        If File.Exists(GetPointerPath) Then File.Delete(GetPointerPath)

        Dim settings As New XmlWriterSettings
        settings.Indent = True

        Using writer As XmlWriter = XmlWriter.Create(GetPointerPath, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("Paths")
            writer.WriteElementString("Data", String.Format("{0}\Data", GetPMFolder))
            writer.WriteElementString("ServerAddress", "")
            writer.WriteElementString("ServerPort", GetDefaultDBPort)
            writer.WriteEndElement()
            writer.WriteEndDocument()
        End Using

    End Sub
    ''' <summary>
    ''' After removal the next getter or save recreates the file with defaults.
    ''' </summary>
    Public Shared Sub RemovePointerXML()
        If File.Exists(GetPointerPath) Then File.Delete(GetPointerPath)
    End Sub

#End Region
#Region "INI Modules"
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Shared Sub WriteINI(ByVal iniFileName As String, ByVal Section As String, ByVal ParamName As String, ByVal ParamVal As String)
        WritePrivateProfileString(Section, ParamName, ParamVal, iniFileName)
    End Sub
    Private Shared Function ReadINI(ByVal IniFileName As String, ByVal Section As String, ByVal ParamName As String, ByVal ParamDefault As String) As String
        ' The 1024-space buffer caps a read at 1023 characters; GetPrivateProfileString returns
        ' how many characters it copied, excluding the terminating null, and Left trims the buffer
        ' to that count.
        Dim ParamVal As String = Space(1024)
        Dim RetVal As Long

        RetVal = GetPrivateProfileString(Section, ParamName, ParamDefault, ParamVal, Len(ParamVal), IniFileName)
        ReadINI = Microsoft.VisualBasic.Left(ParamVal, RetVal)
    End Function
#End Region

End Class
