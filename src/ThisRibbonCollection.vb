Option Explicit On
Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' Typed collection of the add-in's ribbons; being sealed and marked as generated, non-user code
''' means the debugger steps past it.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits RibbonCollectionBase

    ''' <summary>
    ''' The lookup goes by type, so each ribbon class gets its own property.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Friend ReadOnly Property Ribbon1() As Main
        Get
            ' Returns the ribbon of type Main, which ThisAddIn reaches as Globals.Ribbons.Ribbon1.
            Return Me.GetRibbon(Of Main)()
        End Get
    End Property

    ''' <summary>
    ''' The collection has no fields of its own; the factory is passed straight to the base class.
    ''' </summary>
    Friend Sub New(ByVal factory As RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
