Namespace Microsoft.Office.Interop.Word
    Public Delegate Sub ApplicationEvents4_DocumentBeforeCloseEventHandler(Doc As Document, ByRef Cancel As Boolean)
    Public Delegate Sub ApplicationEvents4_WindowBeforeDoubleClickEventHandler(Sel As Selection, ByRef Cancel As Boolean)
    Public Class Application
        Public Event DocumentOpen(Doc As Document)
        Public Event DocumentChange()
        Public Event DocumentBeforeClose As ApplicationEvents4_DocumentBeforeCloseEventHandler
        Public Event WindowSelectionChange(Sel As Selection)
        Public Event WindowBeforeDoubleClick As ApplicationEvents4_WindowBeforeDoubleClickEventHandler
        Friend Sub RunBuiltInCommand(id As String)
        End Sub
    End Class
    Public Class Documents
    End Class
    Public Class Document
    End Class
    Public Class Range
    End Class
    Public Class Selection
    End Class
    Public Class Find
    End Class
    Public Class Replacement
    End Class
    Public Class Font
    End Class
    Public Class Window
    End Class
    Public Class Revision
    End Class
    Public Class UndoRecord
    End Class
    Public Class HeaderFooter
    End Class
    Public Class Section
    End Class
End Namespace
