' Stand-in for the host program's parts that the settings forms reach: the modifier keys a user
' holds (ModifierKey), whether a control has the focus, and the folder and file dialogs, which the
' start answers with a path as it answers message boxes. The registry is Mono's own; ZipFile and
' FileSys are in Misc.vb and Host.vb.
Imports SWF = System.Windows.Forms

Namespace Foxtable

    ''' <summary>The modifier keys a run holds down (the start's "key" action); ModifierKey adds them.</summary>
    Public NotInheritable Class Keyboard
        Public Shared Property Held As SWF.Keys = SWF.Keys.None
    End Class

    ''' <summary>Answers an open folder or file dialog with the next answer: a path confirms it, none cancels it.</summary>
    Public NotInheritable Class PathDialogs
        Public Shared Sub Answer(form As SWF.Form)
            Dim ownerField = form.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If ownerField Is Nothing OrElse Not TypeOf ownerField.GetValue(form) Is SWF.CommonDialog Then Return
            Dim dialog = ownerField.GetValue(form)
            Dim path As String = If(Dialogs.Answers.Count > 0, Dialogs.Answers.Dequeue(), "")
            Dialogs.Shown.Add(dialog.GetType().Name & " <- " & If(path = "", "(cancelled)", path))
            If path <> "" Then
                Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                If TypeOf dialog Is SWF.FolderBrowserDialog Then
                    GetType(SWF.FolderBrowserDialog).GetField("selectedPath", flags).SetValue(dialog, path)
                Else
                    GetType(SWF.FileDialog).GetField("fileNames", flags).SetValue(dialog, New String() {path})
                End If
            End If
            form.DialogResult = If(path = "", SWF.DialogResult.Cancel, SWF.DialogResult.OK)
        End Sub
    End Class

End Namespace

Namespace Foxtable.WinForm

    Partial Public Class Control
        Public ReadOnly Property Focused As Boolean
            Get
                Return BaseControl.Focused
            End Get
        End Property
    End Class

End Namespace
