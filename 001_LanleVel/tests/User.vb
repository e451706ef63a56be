Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

' The pointer file, the ini files and the dialogs are shared by the whole process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the next modal dialog that opens on this thread as a user would, from a Windows Forms
''' timer that runs inside the dialog's own message loop. Dialogs already open are left alone.
''' </summary>
Public Module User
    Public Function Answer(handle As Action(Of Form)) As Timer
        Dim known As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not known.Contains(f))
                If dialog Is Nothing Then Return
                timer.Stop()
                handle(dialog)
            End Sub
        timer.Start()
        Return timer
    End Function
End Module
