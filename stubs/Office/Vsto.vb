' Stand-in for the VSTO runtime: Microsoft.Office.Tools (AddInBase and its lifecycle, the task pane
' and smart tag collections), Microsoft.Office.Tools.Ribbon (the ribbon designer classes),
' Microsoft.Office.Tools.Word (ApplicationFactory) and the StartupObjectAttribute that marks the
' add-in class. AddInRuntime loads an add-in assembly as VSTO does.
Imports System.ComponentModel
Imports System.Reflection

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute
        Public ReadOnly Property Order As Integer
        Public Sub New(order As Integer)
            Me.Order = order
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools

    Public Class CachedDataHost
        Public ReadOnly Property IsCacheInitialized As Boolean
            Get
                Return False
            End Get
        End Property
        Public Sub FillCachedData(hostItem As Object)
        End Sub
        Public Sub StartCaching(hostItem As Object, memberName As String)
        End Sub
        Public Sub StopCaching(hostItem As Object, memberName As String)
        End Sub
        Public Function IsCached(hostItem As Object, memberName As String) As Boolean
            Return False
        End Function
        Public Function NeedsFill(hostItem As Object, memberName As String) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>The add-in's task pane and smart tag collections: the add-in holds none, so there
    ''' is nothing to initialise or release.</summary>
    Public MustInherit Class HostCollection
        Implements IDisposable, ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Inherits HostCollection
    End Class

    Public Class SmartTagCollection
        Inherits HostCollection
    End Class

    ''' <summary>The base of an add-in's ThisAddIn: the lifecycle that VSTO runs.</summary>
    Public MustInherit Class AddInBase
        Implements ISupportInitialize

        Private ReadOnly factory As Word.ApplicationFactory
        Private ReadOnly serviceProvider As IServiceProvider
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(factory As Word.ApplicationFactory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            Me.factory = factory
            Me.serviceProvider = serviceProvider
        End Sub

        Protected ReadOnly Property DataHost As CachedDataHost

        Protected Overridable Sub Initialize()
        End Sub
        Protected Overridable Sub InitializeDataBindings()
        End Sub
        Protected Overridable Sub FinishInitialization()
        End Sub
        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub
        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>The host application object, as the factory hands it.</summary>
        Protected Function GetHostItem(Of T)(type As Type, name As String) As T
            ' The type and name arguments are ignored here, and the factory's Application is
            ' returned for any T; VSTO uses them to look up the host item.
            Return CType(CObj(factory.Application), T)
        End Function

        ''' <summary>Runs the lifecycle as VSTO does when it loads the add-in.</summary>
        Friend Sub RunStartup()
            Initialize()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        Friend Sub RunShutdown()
            OnShutdown()
        End Sub
    End Class

    ''' <summary>Loads an add-in as the VSTO runtime does: creates the class marked with
    ''' StartupObjectAttribute, runs its lifecycle, and creates and loads every ribbon class of
    ''' the assembly.</summary>
    Public NotInheritable Class AddInRuntime
        Public ReadOnly Property AddIn As AddInBase
        Public ReadOnly Property Factory As Word.ApplicationFactory

        ''' <summary>The ribbons the runtime created for the add-in.</summary>
        Public ReadOnly Property Ribbons As IList(Of Ribbon.RibbonBase)
            Get
                Return Factory.GetRibbonFactory().Ribbons.AsReadOnly()
            End Get
        End Property

        Public Sub New(asm As Assembly, app As Microsoft.Office.Interop.Word.Application)
            Factory = New Word.ApplicationFactory(app)
            Dim addInType = asm.GetTypes().First(Function(t) t.GetCustomAttributes(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute), False).Length > 0)
            AddIn = CType(Activator.CreateInstance(addInType, New Object() {Factory, Nothing}), AddInBase)
            AddIn.RunStartup()
            For Each t In asm.GetTypes()
                If GetType(Ribbon.RibbonBase).IsAssignableFrom(t) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                    Activator.CreateInstance(t)
                End If
            Next
            For Each r In Factory.GetRibbonFactory().Ribbons.ToList()
                r.RaiseLoad()
            Next
        End Sub

        ''' <summary>Closes the ribbons and shuts the add-in down, as Office does on exit.</summary>
        Public Sub Shutdown()
            For Each r In Factory.GetRibbonFactory().Ribbons.ToList()
                r.RaiseClose()
            Next
            AddIn.RunShutdown()
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Word
    Public Class ApplicationFactory
        Private ReadOnly ribbonFactory As New Ribbon.RibbonFactory()
        Public ReadOnly Property Application As Microsoft.Office.Interop.Word.Application

        Public Sub New(app As Microsoft.Office.Interop.Word.Application)
            Application = app
        End Sub

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return ribbonFactory
        End Function

        ''' <summary>
        ''' All arguments are ignored here, and the returned collection is not tied to any host
        ''' item; VSTO creates the collection for the given host item, and panes can be added to it.
        ''' </summary>
        Public Function CreateCustomTaskPaneCollection(a As Object, b As Object, primaryCookie As String, identifier As String, hostItem As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection()
        End Function

        ''' <summary>
        ''' All arguments are ignored here, and the returned collection is not tied to any host
        ''' item; VSTO creates the collection for the given host item.
        ''' </summary>
        Public Function CreateSmartTagCollection(a As Object, b As Object, primaryCookie As String, identifier As String, hostItem As Object) As SmartTagCollection
            Return New SmartTagCollection()
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Class RibbonControlEventArgs
        Inherits EventArgs
        Public ReadOnly Property Control As RibbonControl
        Public Sub New(control As RibbonControl)
            Me.Control = control
        End Sub
    End Class

    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)
    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As EventArgs)

    Public Enum RibbonControlIdType
        Custom = 0
        Office = 1
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
        Public Property OfficeId As String
    End Class

    Public MustInherit Class RibbonComponent
        Inherits Component
        Public Property Name As String
        Public Property Tag As Object
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub
        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent
        Public Property Label As String
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property KeyTip As String
        Public Property OfficeImageId As String
        Public Property ShowImage As Boolean
        Public Property ShowLabel As Boolean = True
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public Property Image As System.Drawing.Image
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        ''' <summary>The text shown under the label when the button is in a menu with large items.</summary>
        Public Property Description As String
        Public Event Click As RibbonControlEventHandler
        ''' <summary>What a user's click does: raises Click.</summary>
        Public Overridable Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonToggleButton
        Inherits RibbonControl
        Public Property Checked As Boolean
        Public Event Click As RibbonControlEventHandler
        ''' <summary>What a user's click does: flips Checked, then raises Click.</summary>
        Public Sub PerformClick()
            Checked = Not Checked
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonSeparator
        Inherits RibbonControl
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
        Public ReadOnly Property ControlId As New RibbonControlId()
    End Class

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of RibbonBase)
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function
        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function
        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
        Public Function CreateRibbonToggleButton() As RibbonToggleButton
            Return New RibbonToggleButton()
        End Function
        Public Function CreateRibbonSeparator() As RibbonSeparator
            Return New RibbonSeparator()
        End Function
    End Class

    Public Class RibbonBase
        Inherits RibbonComponent
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property RibbonType As String
        Public Event Load As RibbonUIEventHandler
        Public Event Close As EventHandler

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        Friend Sub RaiseLoad()
            RaiseEvent Load(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseClose()
            RaiseEvent Close(Me, EventArgs.Empty)
        End Sub
    End Class

    Public MustInherit Class RibbonCollectionBase
        Private ReadOnly factory As RibbonFactory
        Protected Sub New(factory As RibbonFactory)
            Me.factory = factory
        End Sub
        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

End Namespace
