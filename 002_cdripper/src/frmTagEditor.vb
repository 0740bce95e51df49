''' <summary>
''' Represents a form with a UI to allow editing of metainformation of audio files.
''' </summary>
Public Class frmTagEditor

#Region "Dialog management"

    ''' <summary>
    ''' Handles the Click event of the OK button.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance
    ''' containing the event data.</param>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' OK_Button has no DialogResult in the designer, so this line alone makes ShowDialog
        ' return OK, also when Enter triggers it as AcceptButton.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK ' Set the dialog result
        Me.Close() ' Close the dialog
    End Sub

    ''' <summary>
    ''' Handles the Click event of the Cancel button.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance
    ''' containing the event data.</param>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' The designer already gives Cancel_Button a Cancel result and makes it the form's
        ' CancelButton, so Escape also yields Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel ' Set the dialog result
        Me.Close() ' Close the dialog
    End Sub

#End Region

#Region "Code"

    ''' <summary>
    ''' Shows the <see cref="frmTagEditor"/> form and allows editing the specified <see cref="TrackInfo"/> structure.
    ''' </summary>
    ''' <param name="item">An existing <see cref="TrackInfo"/> structure to be modified.</param>
    ''' <returns>The result from calling ShowDialog on the underlying Form</returns>
    Public Overloads Function ShowDialog(ByRef item As TrackInfo) As System.Windows.Forms.DialogResult
        ' Filled before MyBase.ShowDialog because that call blocks until the dialog closes.
        Me.txtArtist.Text = item.Artist
        Me.txtAlbum.Text = item.Album
        Me.txtTitle.Text = item.Title
        ShowDialog = MyBase.ShowDialog(Me.Owner)
        ' Only OK copies the boxes back into item; Cancel, Escape or the close box leave it
        ' unchanged. A field that was Nothing comes back as an empty string.
        If ShowDialog = System.Windows.Forms.DialogResult.OK Then
            item.Artist = Me.txtArtist.Text
            item.Album = Me.txtAlbum.Text
            item.Title = Me.txtTitle.Text
        Else
            Return ShowDialog
        End If
    End Function

    ''' <summary>
    ''' Shows the <see cref="frmTagEditor"/> form and allows editing the specified <see cref="TrackInfo"/> structure.
    ''' </summary>
    ''' <param name="owner">A <see cref="IWin32Window"/> that will own this window.</param>
    ''' <param name="item">An existing <see cref="TrackInfo"/> structure to be modified.</param>
    ''' <returns>The result from calling ShowDialog on the underlying Form</returns>
    Public Overloads Function ShowDialog(ByRef owner As System.Windows.Forms.IWin32Window, ByRef item As TrackInfo) As System.Windows.Forms.DialogResult
        Me.txtArtist.Text = item.Artist
        Me.txtAlbum.Text = item.Album
        Me.txtTitle.Text = item.Title
        ShowDialog = MyBase.ShowDialog(owner)
        If ShowDialog = System.Windows.Forms.DialogResult.OK Then
            item.Artist = Me.txtArtist.Text
            item.Album = Me.txtAlbum.Text
            item.Title = Me.txtTitle.Text
        Else
            Return ShowDialog
        End If
    End Function

#End Region

End Class
