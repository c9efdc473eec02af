' Stand-in for Office core (Microsoft.Office.Core): the ribbon control size, MsoTriState and the
' command bars' built-in commands that the add-in runs. A pressed state is kept per command.
Namespace Microsoft.Office.Core

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum

    Public Class CommandBars
        Private ReadOnly pressed As New Dictionary(Of String, Boolean)
        Private ReadOnly app As Microsoft.Office.Interop.Word.Application

        Friend Sub New(app As Microsoft.Office.Interop.Word.Application)
            Me.app = app
        End Sub

        ''' <summary>True when the built-in toggle command idMso is pressed.</summary>
        Public Function GetPressedMso(idMso As String) As Boolean
            SyncLock pressed
                Dim v As Boolean
                Return pressed.TryGetValue(idMso, v) AndAlso v
            End SyncLock
        End Function

        ''' <summary>Runs a built-in command: a toggle flips its pressed state, and the commands
        ''' Word carries out on the document are done.</summary>
        Public Sub ExecuteMso(idMso As String)
            SyncLock pressed
                pressed(idMso) = Not GetPressedMso(idMso)
            End SyncLock
            app.RunBuiltInCommand(idMso)
        End Sub
    End Class

End Namespace
