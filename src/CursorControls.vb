''' <summary>
''' While the add-in edits the document the mouse pointer is kept as the normal arrow rather than
''' the busy cursor (CursorToNormal); afterwards the pointer is cleared as Windows does while the
''' user types, and the window under it sets its own again when the mouse moves (CursorClear).
''' </summary>
Module CursorControls

    Friend Sub CursorToNormal()
        Cursor.Current = Cursors.Default
    End Sub

    Friend Sub CursorClear()
        Cursor.Current = Nothing
    End Sub

End Module
