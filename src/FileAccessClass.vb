Namespace Global.Lanbetia

    ''' <summary>
    ''' Asks the user for a file to open or to save to.
    ''' </summary>
    Public Class FileAccessClass

        Public Enum FileJob
            Open
            SaveAs
        End Enum

        ''' <summary>
        ''' Shows an Open or a Save dialog with the given title and filter. Returns the chosen path,
        ''' or "Cancel" when no file was chosen.
        ''' </summary>
        Public Shared Function FileString(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String) As String
            Dim dialog As FileDialog
            If Job = FileJob.Open Then dialog = New OpenFileDialog Else dialog = New SaveFileDialog
            Using dialog
                dialog.Title = Title
                dialog.Filter = Filter
                If dialog.ShowDialog() <> DialogResult.OK Then Return "Cancel"
                Return dialog.FileName
            End Using
        End Function

    End Class

End Namespace
