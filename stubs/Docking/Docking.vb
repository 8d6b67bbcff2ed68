' Stand-in for the outside WPF docking library that 003 (GalmeVio) uses, which can't be had here.
' It holds only the types and members that 003's XAML and code use: plain WPF controls that hold
' their content and documents (a dock site, split panels, tool window containers, a workspace with
' a simple MDI host that shows documents maximized, tiled or cascaded). There is no docking engine:
' nothing is dragged, floated, docked or auto-hidden.
<Assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/docking", "ActiproSoftware.Windows.Controls.Docking")>
<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>

''' <summary>Base of document and tool windows: a title bar with a close button over the content.</summary>
Public Class DockingWindow
    Inherits ContentControl

    Public Shared ReadOnly TitleProperty As DependencyProperty =
        DependencyProperty.Register("Title", GetType(String), GetType(DockingWindow), New FrameworkPropertyMetadata(""))

    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(DockingWindow), New FrameworkPropertyMetadata(GetType(DockingWindow)))
    End Sub

    Public Property Title As String
        Get
            Return CStr(GetValue(TitleProperty))
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim closeButton = TryCast(GetTemplateChild("PART_Close"), ButtonBase)
        If closeButton IsNot Nothing Then
            AddHandler closeButton.Click, Sub(s, e) Close()
        End If
    End Sub

    ''' <summary>Closing takes the window out of the panel that holds it, so it and its content unload.</summary>
    Friend Sub Close()
        Dim holder = TryCast(Parent, Panel)
        If holder IsNot Nothing Then
            holder.Children.Remove(Me)
        End If
    End Sub
End Class

''' <summary>A document shown in the workspace's MDI host.</summary>
Public Class DocumentWindow
    Inherits DockingWindow

    Private ReadOnly mDockSite As DockSite

    Public Sub New()
    End Sub

    ''' <summary>Makes a document of the dock site; it opens in the site's MDI host on Activate.</summary>
    Public Sub New(dockSite As DockSite, name As String, title As String, image As ImageSource, content As Object)
        mDockSite = dockSite
        Me.Name = name
        Me.Title = title
        Me.Content = content
    End Sub

    Public Property Description As String

    Public Property FileName As String

    ''' <summary>Opens the document if it is not open yet and brings it to the front as the active window.</summary>
    Public Sub Activate()
        Dim host = TryCast(Parent, StandardMdiHost)
        If host Is Nothing AndAlso mDockSite IsNot Nothing Then
            host = mDockSite.MdiHost
            If host IsNot Nothing Then
                host.Children.Add(Me)
            End If
        End If
        If host IsNot Nothing Then
            host.SetPrimaryWindow(Me)
        End If
    End Sub

    Protected Overrides Sub OnPreviewMouseDown(e As MouseButtonEventArgs)
        Activate()
        MyBase.OnPreviewMouseDown(e)
    End Sub
End Class

Public Class ToolWindow
    Inherits DockingWindow
End Class

''' <summary>Holds tool windows, one under the other.</summary>
Public Class ToolWindowContainer
    Inherits UniformGrid

    Public Sub New()
        Columns = 1
    End Sub
End Class

''' <summary>Lays its children side by side (Horizontal) or one under the other (Vertical), in equal shares.</summary>
Public Class SplitContainer
    Inherits Panel

    Public Shared ReadOnly OrientationProperty As DependencyProperty =
        DependencyProperty.Register("Orientation", GetType(Orientation), GetType(SplitContainer),
                                    New FrameworkPropertyMetadata(Orientation.Horizontal, FrameworkPropertyMetadataOptions.AffectsMeasure))

    Public Property Orientation As Orientation
        Get
            Return CType(GetValue(OrientationProperty), Orientation)
        End Get
        Set(value As Orientation)
            SetValue(OrientationProperty, value)
        End Set
    End Property

    Private Function Slots(size As Size) As List(Of Rect)
        Dim result As New List(Of Rect)
        Dim count As Integer = Children.Count
        For i As Integer = 0 To count - 1
            If Orientation = Orientation.Horizontal Then
                result.Add(New Rect(size.Width * i / count, 0, size.Width / count, size.Height))
            Else
                result.Add(New Rect(0, size.Height * i / count, size.Width, size.Height / count))
            End If
        Next
        Return result
    End Function

    Protected Overrides Function MeasureOverride(availableSize As Size) As Size
        Dim finite = FiniteSize(availableSize)
        Dim rects = Slots(finite)
        For i As Integer = 0 To Children.Count - 1
            Children(i).Measure(rects(i).Size)
        Next
        Return finite
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        Dim rects = Slots(finalSize)
        For i As Integer = 0 To Children.Count - 1
            Children(i).Arrange(rects(i))
        Next
        Return finalSize
    End Function

    Friend Shared Function FiniteSize(size As Size) As Size
        Return New Size(If(Double.IsInfinity(size.Width), 0, size.Width), If(Double.IsInfinity(size.Height), 0, size.Height))
    End Function
End Class

''' <summary>The document area of a dock site; it holds the MDI host.</summary>
Public Class Workspace
    Inherits ContentControl
End Class

''' <summary>Event data for a change of the host's primary (front) window.</summary>
Public Class DockingWindowPropertyChangedRoutedEventArgs
    Inherits RoutedEventArgs

    Public Sub New(routedEvent As RoutedEvent)
        MyBase.New(routedEvent)
    End Sub

    Protected Overrides Sub InvokeEventHandler(genericHandler As [Delegate], genericTarget As Object)
        CType(genericHandler, EventHandler(Of DockingWindowPropertyChangedRoutedEventArgs))(genericTarget, Me)
    End Sub
End Class

''' <summary>
''' Shows its documents maximized (the primary one fills the host, on top), or, when not maximized,
''' tiled or cascaded as the dock site last asked. The primary window is the one last activated.
''' </summary>
Public Class StandardMdiHost
    Inherits Panel

    Friend Enum MdiLayout
        Cascade
        TileHorizontally
        TileVertically
    End Enum

    Private Const CascadeStep As Double = 24

    Public Shared ReadOnly PrimaryWindowChangedEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("PrimaryWindowChanged", RoutingStrategy.Bubble,
                                         GetType(EventHandler(Of DockingWindowPropertyChangedRoutedEventArgs)), GetType(StandardMdiHost))

    ' Documents in the order they were last activated; the last one is the primary window.
    Private ReadOnly mOrder As New List(Of DocumentWindow)
    Private mMaximized As Boolean
    Private mLayout As MdiLayout = MdiLayout.Cascade

    Public Sub New()
        Background = SystemColors.AppWorkspaceBrush
    End Sub

    Public Custom Event PrimaryWindowChanged As EventHandler(Of DockingWindowPropertyChangedRoutedEventArgs)
        AddHandler(value As EventHandler(Of DockingWindowPropertyChangedRoutedEventArgs))
            Me.AddHandler(PrimaryWindowChangedEvent, value)
        End AddHandler
        RemoveHandler(value As EventHandler(Of DockingWindowPropertyChangedRoutedEventArgs))
            Me.RemoveHandler(PrimaryWindowChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As DockingWindowPropertyChangedRoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Property AreWindowsMaximized As Boolean
        Get
            Return mMaximized
        End Get
        Set(value As Boolean)
            mMaximized = value
            InvalidateMeasure()
        End Set
    End Property

    Friend ReadOnly Property PrimaryWindow As DocumentWindow
        Get
            Return If(mOrder.Count = 0, Nothing, mOrder(mOrder.Count - 1))
        End Get
    End Property

    ''' <summary>Documents in the order they stand in the host.</summary>
    Friend ReadOnly Property Documents As List(Of DocumentWindow)
        Get
            Dim result As New List(Of DocumentWindow)
            For Each child As UIElement In Children
                If TypeOf child Is DocumentWindow Then result.Add(CType(child, DocumentWindow))
            Next
            Return result
        End Get
    End Property

    Friend Sub ArrangeDocuments(layout As MdiLayout)
        mLayout = layout
        AreWindowsMaximized = False
    End Sub

    Friend Sub SetPrimaryWindow(window As DocumentWindow)
        Dim old = PrimaryWindow
        mOrder.Remove(window)
        mOrder.Add(window)
        OnOrderChanged(old)
    End Sub

    Private Sub OnOrderChanged(oldPrimary As DocumentWindow)
        For i As Integer = 0 To mOrder.Count - 1
            Panel.SetZIndex(mOrder(i), i)
        Next
        If oldPrimary IsNot PrimaryWindow Then
            RaiseEvent PrimaryWindowChanged(Me, New DockingWindowPropertyChangedRoutedEventArgs(PrimaryWindowChangedEvent))
        End If
    End Sub

    Protected Overrides Sub OnVisualChildrenChanged(visualAdded As DependencyObject, visualRemoved As DependencyObject)
        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
        Dim old = PrimaryWindow
        Dim removed = TryCast(visualRemoved, DocumentWindow)
        If removed IsNot Nothing Then mOrder.Remove(removed)
        Dim added = TryCast(visualAdded, DocumentWindow)
        ' A document that is added without being activated goes behind the others.
        If added IsNot Nothing AndAlso Not mOrder.Contains(added) Then mOrder.Insert(0, added)
        OnOrderChanged(old)
    End Sub

    Private Function Slots(size As Size) As Dictionary(Of UIElement, Rect)
        Dim result As New Dictionary(Of UIElement, Rect)
        Dim docs = Documents
        Dim count As Integer = docs.Count
        For i As Integer = 0 To count - 1
            Dim slot As Rect
            If mMaximized Then
                slot = New Rect(size)
            ElseIf mLayout = MdiLayout.TileHorizontally Then
                slot = New Rect(0, size.Height * i / count, size.Width, size.Height / count)
            ElseIf mLayout = MdiLayout.TileVertically Then
                slot = New Rect(size.Width * i / count, 0, size.Width / count, size.Height)
            Else
                Dim shift As Double = CascadeStep * (count - 1)
                slot = New Rect(CascadeStep * i, CascadeStep * i,
                                Math.Max(size.Width - shift, size.Width / 2), Math.Max(size.Height - shift, size.Height / 2))
            End If
            result(docs(i)) = slot
        Next
        For Each child As UIElement In Children
            If Not result.ContainsKey(child) Then result(child) = New Rect(size)
        Next
        Return result
    End Function

    Protected Overrides Function MeasureOverride(availableSize As Size) As Size
        Dim finite = SplitContainer.FiniteSize(availableSize)
        Dim rects = Slots(finite)
        For Each child As UIElement In Children
            child.Measure(rects(child).Size)
        Next
        Return finite
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        Dim rects = Slots(finalSize)
        For Each child As UIElement In Children
            child.Arrange(rects(child))
        Next
        Return finalSize
    End Function
End Class

''' <summary>
''' The root of the docking layout: auto-hide containers on the left, then its content (a split
''' container or the workspace) filling the rest. Tool windows in ToolWindows are closed ones and
''' are not shown.
''' </summary>
Public Class DockSite
    Inherits DockPanel

    Private ReadOnly mToolWindows As New Collection(Of ToolWindow)
    Private ReadOnly mAutoHideLeft As New ObservableCollection(Of ToolWindowContainer)

    Public Sub New()
        AddHandler mAutoHideLeft.CollectionChanged, AddressOf AutoHideLeftChanged
    End Sub

    Public ReadOnly Property ToolWindows As Collection(Of ToolWindow)
        Get
            Return mToolWindows
        End Get
    End Property

    Public ReadOnly Property AutoHideLeftContainers As ObservableCollection(Of ToolWindowContainer)
        Get
            Return mAutoHideLeft
        End Get
    End Property

    Private Sub AutoHideLeftChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.OldItems IsNot Nothing Then
            For Each container As ToolWindowContainer In e.OldItems
                Children.Remove(container)
            Next
        End If
        If e.NewItems IsNot Nothing Then
            For Each container As ToolWindowContainer In e.NewItems
                DockPanel.SetDock(container, Dock.Left)
                Children.Insert(0, container)
            Next
        End If
    End Sub

    ''' <summary>The first MDI host in the site's layout.</summary>
    Friend ReadOnly Property MdiHost As StandardMdiHost
        Get
            Return FindHost(Me)
        End Get
    End Property

    Private Shared Function FindHost(node As DependencyObject) As StandardMdiHost
        For Each child In LogicalTreeHelper.GetChildren(node)
            Dim element = TryCast(child, DependencyObject)
            If element Is Nothing Then Continue For
            If TypeOf element Is StandardMdiHost Then Return CType(element, StandardMdiHost)
            Dim found = FindHost(element)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>The primary document of the MDI host, or Nothing when none is open.</summary>
    Public ReadOnly Property ActiveWindow As DockingWindow
        Get
            Dim host = MdiHost
            Return If(host Is Nothing, Nothing, host.PrimaryWindow)
        End Get
    End Property

    ''' <summary>The open documents.</summary>
    Public ReadOnly Property Documents As IList(Of DocumentWindow)
        Get
            Dim host = MdiHost
            Return If(host Is Nothing, New List(Of DocumentWindow), host.Documents)
        End Get
    End Property

    Public ReadOnly Property HasDocuments As Boolean
        Get
            Return Documents.Count > 0
        End Get
    End Property

    Public Sub TileDocumentsHorizontally()
        ArrangeDocuments(StandardMdiHost.MdiLayout.TileHorizontally)
    End Sub

    Public Sub TileDocumentsVertically()
        ArrangeDocuments(StandardMdiHost.MdiLayout.TileVertically)
    End Sub

    Public Sub CascadeDocuments()
        ArrangeDocuments(StandardMdiHost.MdiLayout.Cascade)
    End Sub

    Private Sub ArrangeDocuments(layout As StandardMdiHost.MdiLayout)
        Dim host = MdiHost
        If host IsNot Nothing Then host.ArrangeDocuments(layout)
    End Sub
End Class
