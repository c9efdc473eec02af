Option Explicit On

''' <summary>
''' The VSTO-generated part: the add-in, its factory and its ribbons, reached from everywhere as
''' Globals.ThisAddIn, Globals.Factory and Globals.Ribbons.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")> _
Friend NotInheritable Partial Class Globals

    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Sub New()
        MyBase.New()
    End Sub

    ' Set by ThisAddIn.Initialize.
    Friend Shared Property ThisAddIn As ThisAddIn

    ' Set by ThisAddIn's constructor; the ribbons are created over its ribbon factory.
    Friend Shared Property Factory As Global.Microsoft.Office.Tools.Word.ApplicationFactory

    Friend Shared ReadOnly Property Ribbons As ThisRibbonCollection
        Get
            If (_ThisRibbonCollection Is Nothing) Then
                _ThisRibbonCollection = New ThisRibbonCollection(Factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property
End Class
