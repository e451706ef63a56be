Imports LanleVel

''' <summary>
''' Shows the paths dialog as the host program does and, after Save, prints what the pointer file
''' now holds.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Using dialog As New frmProjectSpec()
            If dialog.ShowDialog() = DialogResult.OK Then
                Console.WriteLine("Server address: " & PMPointer.GetServerAddress())
                Console.WriteLine("Server port: " & PMPointer.GetServerPort())
                Console.WriteLine("Files of enterprise 1: " & PMPointer.GetFilesPath("1"))
            Else
                Console.WriteLine("Closed without saving.")
            End If
        End Using
    End Sub
End Module
