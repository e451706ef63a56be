Imports Xunit

Public Class PMPointerTests
    <Fact>
    Public Sub Scratch()
        Console.WriteLine(PMPointer.GetPointerPath)
        PMPointer.RemovePointerXML()
        Console.WriteLine(PMPointer.GetDataPath())
        Console.WriteLine(PMPointer.GetMyPort())
        PMPointer.SaveMyPortInstaller("1234")
        Console.WriteLine(PMPointer.GetMyPortInstaller())
        Console.WriteLine(PMPointer.GetPoolMemoryInstallerString())
        PMPointer.SaveErrorLogsInstaller()
        Dim f As New frmProjectSpec
        f.Show()
        Console.WriteLine(f.Controls("TextBox4").Text)
        Throw New Exception("see output")
    End Sub
End Class
