Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test drives a real frmProjectSpec, and User.Answer fills the boxes and presses the buttons
''' while ShowDialog is running its own loop.
''' </summary>
Public Class PathsDialogTests
    ''' <summary>
    ''' This looks only at the form's top-level controls, so the named box must sit directly on the
    ''' form.
    ''' </summary>
    Private Shared Function Box(form As Form, name As String) As Control
        Return form.Controls(name)
    End Function

    Private Shared Sub Press(form As Form, name As String)
        CType(form.Controls(name), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub OpensWithThePointerFileAndSavesAllThree()
        PMPointer.CreatePointerXML()
        PMPointer.SaveServerAddress("catalog.local")
        PMPointer.SaveServerPort("3310")
        PMPointer.SaveDataPath("/srv/lanlevel")
        Dim shown As String = Nothing

        Dim result As DialogResult
        ' The answer has to be set up before ShowDialog, because ShowDialog does not return until
        ' the dialog closes; the Using block then disposes the timer.
        Using User.Answer(Sub(dialog)
                              ' TextBox3 holds the address, TextBox4 the port and TextBox1 the
                              ' data path, and capturing them first shows what the dialog loaded
                              ' from the pointer file.
                              shown = Box(dialog, "TextBox3").Text & "|" & Box(dialog, "TextBox4").Text & "|" & Box(dialog, "TextBox1").Text
                              Box(dialog, "TextBox3").Text = "127.0.0.1"
                              Box(dialog, "TextBox4").Text = "3311"
                              Box(dialog, "TextBox1").Text = "/srv/other"
                              ' Button3 saves all three boxes and closes the dialog with OK.
                              Press(dialog, "Button3")
                          End Sub)
            result = New frmProjectSpec().ShowDialog()
        End Using

        Assert.Equal("catalog.local|3310|/srv/lanlevel", shown)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal("127.0.0.1", PMPointer.GetServerAddress())
        Assert.Equal("3311", PMPointer.GetServerPort())
        Assert.Equal("/srv/other", PMPointer.GetDataPath())
    End Sub

    <Fact>
    Public Sub DefaultsFillsTheDefaultValues()
        PMPointer.SaveServerAddress("catalog.local")
        PMPointer.SaveServerPort("3310")
        PMPointer.SaveDataPath("/srv/lanlevel")

        Using User.Answer(Sub(dialog)
                              ' Button4 fills in the default values, and Button3 then writes them,
                              ' which resets the stored address to empty and the port to "53697".
                              Press(dialog, "Button4")
                              Press(dialog, "Button3")
                          End Sub)
            Assert.Equal(DialogResult.OK, New frmProjectSpec().ShowDialog())
        End Using

        Assert.Equal("", PMPointer.GetServerAddress())
        Assert.Equal("53697", PMPointer.GetServerPort())
        Assert.Equal(PMPointer.GetDefaultDataPath, PMPointer.GetDataPath())
    End Sub

    <Fact>
    Public Sub BrowseStoresTheChosenFolderAtOnce()
        PMPointer.CreatePointerXML()
        Dim boxText As String = Nothing

        Using User.Answer(Sub(dialog)
                              ' The folder dialog opens inside the click, so it is answered by a timer of its own.
                              Using User.Answer(Sub(browser)
                                                    Dim tree As TreeView = browser.Controls.OfType(Of TreeView)().Single()
                                                    ' The node called Personal is picked under the first
                                                    ' root node, which is why the expected path is the
                                                    ' Personal special folder.
                                                    tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "Personal")
                                                    browser.AcceptButton.PerformClick()
                                                End Sub)
                                  Press(dialog, "Button1")
                              End Using
                              boxText = Box(dialog, "TextBox1").Text
                              dialog.Close()
                          End Sub)
            ' The result is Cancel because the form was closed without Save, yet the chosen folder
            ' is still stored, as the assertions below show.
            Assert.Equal(DialogResult.Cancel, New frmProjectSpec().ShowDialog())
        End Using

        Dim chosen As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Assert.Equal(chosen, boxText)
        Assert.Equal(chosen, PMPointer.GetDataPath())
    End Sub

    <Fact>
    Public Sub SaveFailureShowsTheErrorAndKeepsTheDialogOpen()
        PMPointer.CreatePointerXML()
        Dim message As String = Nothing

        Using User.Answer(Sub(dialog)
                              ' The file is corrupted after the dialog has loaded, so the failure
                              ' only comes up when Save tries to write it.
                              File.WriteAllText(PMPointer.GetPointerPath, "not xml")
                              Using User.Answer(Sub(box)
                                                    ' The message box keeps its text in a private field,
                                                    ' so the test reads it by reflection before
                                                    ' accepting the box.
                                                    message = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                                    box.AcceptButton.PerformClick()
                                                End Sub)
                                  Press(dialog, "Button3")
                              End Using
                              Assert.True(dialog.Visible)
                              dialog.Close()
                          End Sub)
            Assert.Equal(DialogResult.Cancel, New frmProjectSpec().ShowDialog())
        End Using

        Assert.StartsWith("System.Xml.XmlException", message)
        ' This restores a valid pointer file so that later tests do not read the corrupted one.
        PMPointer.CreatePointerXML()
    End Sub

    <Fact>
    Public Sub PortBoxTakesDigitsOnly()
        Using form As New frmProjectSpec()
            Dim port As Control = Box(form, "TextBox4")
            ' OnKeyPress is protected, so it is called by reflection to send keys without a real
            ' keyboard.
            Dim keyPress As MethodInfo = GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' For "a", "5", backspace (character 8) and "-", only the digit and the control
            ' character are let through; the other keys come back marked as handled.
            For Each key As Char In "a5" & ChrW(8) & "-"
                Dim e As New KeyPressEventArgs(key)
                keyPress.Invoke(port, {e})
                Assert.Equal(Not (Char.IsDigit(key) Or Char.IsControl(key)), e.Handled)
            Next
        End Using
    End Sub
End Class
