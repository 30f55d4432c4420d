' When the form is disposed, releases its three palette windows, its palette icon and every entry
' of setupObjectImages, clearing each reference, then forces a garbage collection.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub MainForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not paletteWindow Is Nothing Then
            paletteWindow.Dispose()
        End If
        ' Cleared even when already Nothing, so later code sees Nothing rather than a disposed
        ' window.
        paletteWindow = Nothing

        If Not onePaletteWindow Is Nothing Then
            onePaletteWindow.Dispose()
        End If
        onePaletteWindow = Nothing

        If Not rgwPaletteWindow Is Nothing Then
            rgwPaletteWindow.Dispose()
        End If
        rgwPaletteWindow = Nothing

        If Not palette_icon Is Nothing Then
            palette_icon.Dispose()
        End If
        palette_icon = Nothing

        ' Slots are set to Nothing, not removed, so the collection's Count stays the same.
        For i As Integer = 0 To setupObjectImages.Count - 1 Step 1
            If Not setupObjectImages(i) Is Nothing Then
                setupObjectImages(i).Dispose()
            End If
            setupObjectImages(i) = Nothing
        Next

        ' Runs a full collection immediately instead of waiting for the runtime to schedule one.
        GC.Collect()
    End Sub

End Class
