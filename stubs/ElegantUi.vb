' Stand-in for Elegant.Ui (with Elegant and Elegant.Ui.Common), themed WinForms controls that can't be had: thin subclasses of the WinForms controls, only the members the program calls.
Imports System.ComponentModel

Namespace Elegant.Ui

    ''' <summary>What every themed control answers to: an identifier and its font.</summary>
    Public Interface Control
        Property Id As String
        Property Font As System.Drawing.Font
    End Interface

    ''' <summary>A themed button-like control.</summary>
    Public Interface ButtonBase
        Inherits Control
        Property WordWrap As Boolean
    End Interface

    ''' <summary>A themed control that stays pressed; controls that share a RadioGroupName release one another.</summary>
    Public Interface ToggleButtonBase
        Inherits ButtonBase
        Property RadioGroupName As String
    End Interface

    Public Enum PopupPlacementMode
        Bottom = 0
        LeftOrRight = 3
    End Enum

    Public Enum GalleryPopupResizeMode
        None = 0
        Stretched = 1
    End Enum

    ''' <summary>A list that tells its owner when it changes.</summary>
    Public Class ListWithEvents(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Public Event Changed As EventHandler

        Public Sub AddRange(range As IEnumerable(Of T))
            If range Is Nothing Then Return
            For Each it As T In range
                Items.Add(it)
            Next
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>An image for one state of a control ("Normal" is the one shown).</summary>
    Public Class ControlImage
        Public Sub New(stateName As String, image As System.Drawing.Image)
            Me.StateName = stateName
            Me.Image = image
        End Sub
        Public ReadOnly Property StateName As String
        Public ReadOnly Property Image As System.Drawing.Image
    End Class

    ''' <summary>The images of a control, one per state.</summary>
    Public Class ControlImageSet
        Public ReadOnly Property Images As New ListWithEvents(Of ControlImage)

        ''' <summary>The "Normal" image, else the first one, else Nothing.</summary>
        Friend Function NormalImage() As System.Drawing.Image
            For Each ci As ControlImage In Images
                If ci IsNot Nothing AndAlso String.Equals(ci.StateName, "Normal", StringComparison.OrdinalIgnoreCase) Then Return ci.Image
            Next
            If Images.Count > 0 AndAlso Images(0) IsNot Nothing Then Return Images(0).Image
            Return Nothing
        End Function
    End Class

    ''' <summary>Caption and text shown as a tooltip over a control.</summary>
    Public Class ScreenTip
        Private ReadOnly owner As System.Windows.Forms.Control
        Private tip As System.Windows.Forms.ToolTip
        Private _caption As String = ""
        Private _text As String = ""

        Friend Sub New(owner As System.Windows.Forms.Control)
            Me.owner = owner
        End Sub

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                Apply()
            End Set
        End Property

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                Apply()
            End Set
        End Property

        ''' <summary>
        ''' The tip is a plain WinForms ToolTip, with the caption as its title, rather than
        ''' Elegant.Ui's own screen-tip window. With Text empty the caption is also used as the
        ''' body, because a WinForms ToolTip with empty text is not shown.
        ''' </summary>
        Private Sub Apply()
            If tip Is Nothing Then tip = New System.Windows.Forms.ToolTip()
            tip.ToolTipTitle = _caption
            tip.SetToolTip(owner, If(_text = "", _caption, _text))
        End Sub
    End Class

    ''' <summary>Shows the small and large images of a button-like control, and its default images.</summary>
    Friend Class ButtonImageBinder
        Private ReadOnly owner As System.Windows.Forms.ButtonBase
        Friend ReadOnly SmallImages As New ControlImageSet
        Friend ReadOnly LargeImages As New ControlImageSet
        Friend DefaultSmall As System.Drawing.Image
        Friend DefaultLarge As System.Drawing.Image
        Friend MinimumLevel As String = ""

        Friend Sub New(owner As System.Windows.Forms.ButtonBase)
            Me.owner = owner
            AddHandler SmallImages.Images.Changed, AddressOf Changed
            AddHandler LargeImages.Images.Changed, AddressOf Changed
        End Sub

        Friend Function Small() As System.Drawing.Image
            Return If(DefaultSmall, SmallImages.NormalImage())
        End Function

        Friend Function Large() As System.Drawing.Image
            Return If(DefaultLarge, LargeImages.NormalImage())
        End Function

        Private Sub Changed(sender As Object, e As EventArgs)
            Update()
        End Sub

        ''' <summary>The large image where the minimum level asks for it (or no small one exists), else the small one.</summary>
        Friend Sub Update()
            Dim wantLarge As Boolean = MinimumLevel.EndsWith("LargeImage", StringComparison.OrdinalIgnoreCase)
            Dim img As System.Drawing.Image = If(wantLarge, If(Large(), Small()), If(Small(), Large()))
            If img Is Nothing Then Return
            owner.Image = img
            If owner.Text <> "" Then
                owner.TextImageRelation = If(wantLarge, System.Windows.Forms.TextImageRelation.ImageAboveText, System.Windows.Forms.TextImageRelation.ImageBeforeText)
            End If
        End Sub
    End Class

    Public Class Label
        Inherits System.Windows.Forms.Label
        Implements Control

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        Public Property TextAlignment As System.Drawing.ContentAlignment
            Get
                Return TextAlign
            End Get
            Set(value As System.Drawing.ContentAlignment)
                TextAlign = value
            End Set
        End Property
    End Class

    ''' <summary>The base of the text-editing controls: here the WinForms text box that edits the text.</summary>
    Public Class TextEditorBasedControl(Of TEditor As System.Windows.Forms.Control)
        Inherits System.Windows.Forms.TextBox
    End Class

    ''' <summary>A text box; with LabelText set, the label fills the left part and the editor the right TextEditorWidth pixels.</summary>
    Public Class TextBox
        Inherits TextEditorBasedControl(Of System.Windows.Forms.TextBox)
        Implements Control

        Private _labelText As String = ""
        Private _editorWidth As Integer
        Private _screenTip As ScreenTip
        Private caption As System.Windows.Forms.Label
        Private outer As Rectangle

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        Public ReadOnly Property ScreenTip As ScreenTip
            Get
                If _screenTip Is Nothing Then _screenTip = New ScreenTip(Me)
                Return _screenTip
            End Get
        End Property

        Public Property LabelText As String
            Get
                Return _labelText
            End Get
            Set(value As String)
                _labelText = If(value, "")
                If _labelText <> "" AndAlso caption Is Nothing Then
                    outer = Bounds
                    caption = New System.Windows.Forms.Label With {.AutoSize = False, .TextAlign = System.Drawing.ContentAlignment.MiddleLeft}
                    If Parent IsNot Nothing Then Parent.Controls.Add(caption)
                End If
                If caption IsNot Nothing Then caption.Text = _labelText
                Relayout()
            End Set
        End Property

        Public Property TextEditorWidth As Integer
            Get
                Return _editorWidth
            End Get
            Set(value As Integer)
                _editorWidth = value
                Relayout()
            End Set
        End Property

        Private ReadOnly Property HasCaption As Boolean
            Get
                Return caption IsNot Nothing AndAlso _labelText <> ""
            End Get
        End Property

        Private Sub Relayout()
            If caption Is Nothing Then Return
            caption.Visible = HasCaption AndAlso Visible
            SetBoundsCore(outer.X, outer.Y, outer.Width, outer.Height, System.Windows.Forms.BoundsSpecified.All)
        End Sub

        ''' <summary>Bounds given by the form are those of label and editor together.</summary>
        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As System.Windows.Forms.BoundsSpecified)
            If caption Is Nothing OrElse specified = System.Windows.Forms.BoundsSpecified.None Then
                MyBase.SetBoundsCore(x, y, width, height, specified)
                Return
            End If
            If (specified And System.Windows.Forms.BoundsSpecified.X) = 0 Then x = outer.X
            If (specified And System.Windows.Forms.BoundsSpecified.Y) = 0 Then y = outer.Y
            If (specified And System.Windows.Forms.BoundsSpecified.Width) = 0 Then width = outer.Width
            If (specified And System.Windows.Forms.BoundsSpecified.Height) = 0 Then height = outer.Height
            outer = New Rectangle(x, y, width, height)
            Dim editor As Integer = width
            If HasCaption AndAlso _editorWidth > 0 AndAlso _editorWidth < width Then editor = _editorWidth
            MyBase.SetBoundsCore(x + width - editor, y, editor, height, System.Windows.Forms.BoundsSpecified.All)
            caption.SetBounds(x, y, width - editor, Math.Max(height, Me.Height))
        End Sub

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If caption Is Nothing Then Return
            If caption.Parent IsNot Nothing Then caption.Parent.Controls.Remove(caption)
            If Parent IsNot Nothing Then Parent.Controls.Add(caption)
        End Sub

        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If caption IsNot Nothing Then caption.Visible = HasCaption AndAlso Visible
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            If caption IsNot Nothing Then caption.Enabled = Enabled
        End Sub
    End Class

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox
        Implements Control

        Private _screenTip As ScreenTip

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        ''' <summary>Width of the editor part; with no label beside it the editor takes the whole control.</summary>
        Public Property TextEditorWidth As Integer

        ''' <summary>True lets the user type a value; False only picks from the list.</summary>
        Public Property Editable As Boolean
            Get
                Return DropDownStyle <> System.Windows.Forms.ComboBoxStyle.DropDownList
            End Get
            Set(value As Boolean)
                DropDownStyle = If(value, System.Windows.Forms.ComboBoxStyle.DropDown, System.Windows.Forms.ComboBoxStyle.DropDownList)
            End Set
        End Property

        Public ReadOnly Property ScreenTip As ScreenTip
            Get
                If _screenTip Is Nothing Then _screenTip = New ScreenTip(Me)
                Return _screenTip
            End Get
        End Property
    End Class

    Public Class Button
        Inherits System.Windows.Forms.Button
        Implements ButtonBase

        Private ReadOnly binder As ButtonImageBinder

        Public Sub New()
            binder = New ButtonImageBinder(Me)
        End Sub

        Public Property Id As String Implements Control.Id
        ''' <summary>True lets long text break onto more lines; False keeps one line, cut with an ellipsis.</summary>
        Public Property WordWrap As Boolean Implements ButtonBase.WordWrap
            Get
                Return Not AutoEllipsis
            End Get
            Set(value As Boolean)
                AutoEllipsis = Not value
            End Set
        End Property

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        Public ReadOnly Property SmallImages As ControlImageSet
            Get
                Return binder.SmallImages
            End Get
        End Property

        Public ReadOnly Property LargeImages As ControlImageSet
            Get
                Return binder.LargeImages
            End Get
        End Property

        Public Property DefaultSmallImage As System.Drawing.Image
            Get
                Return binder.Small()
            End Get
            Set(value As System.Drawing.Image)
                binder.DefaultSmall = value
                binder.Update()
            End Set
        End Property

        Public Property DefaultLargeImage As System.Drawing.Image
            Get
                Return binder.Large()
            End Get
            Set(value As System.Drawing.Image)
                binder.DefaultLarge = value
                binder.Update()
            End Set
        End Property

        ''' <summary>"...:LargeImage" shows the large image; otherwise the small one.</summary>
        Public Property InformativenessMinimumLevel As String
            Get
                Return binder.MinimumLevel
            End Get
            Set(value As String)
                binder.MinimumLevel = If(value, "")
                binder.Update()
            End Set
        End Property
    End Class

    ''' <summary>A button that opens its Popup below itself when clicked.</summary>
    Public Class DropDown
        Inherits Button

        Public Property Popup As Popup

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            If Popup IsNot Nothing Then Popup.Show(Me)
        End Sub
    End Class

    Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox
        Implements ButtonBase

        Private ReadOnly binder As ButtonImageBinder

        Public Sub New()
            binder = New ButtonImageBinder(Me)
        End Sub

        Public Property Id As String Implements Control.Id
        ''' <summary>True lets long text break onto more lines; False keeps one line, cut with an ellipsis.</summary>
        Public Property WordWrap As Boolean Implements ButtonBase.WordWrap
            Get
                Return Not AutoEllipsis
            End Get
            Set(value As Boolean)
                AutoEllipsis = Not value
            End Set
        End Property

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        Public ReadOnly Property SmallImages As ControlImageSet
            Get
                Return binder.SmallImages
            End Get
        End Property

        Public ReadOnly Property LargeImages As ControlImageSet
            Get
                Return binder.LargeImages
            End Get
        End Property
    End Class

    ''' <summary>Finds the themed toggles of one radio group and releases all but the pressed one.</summary>
    Friend Module RadioGroups
        ''' <summary>Controls of the same named group anywhere on the form; with no name, the unnamed ones beside it.</summary>
        Friend Sub ReleaseOthers(pressed As System.Windows.Forms.Control, groupName As String)
            Dim root As System.Windows.Forms.Control = pressed.Parent
            If root Is Nothing Then Return
            If groupName <> "" Then
                Dim top As System.Windows.Forms.Control = pressed.TopLevelControl
                If top IsNot Nothing Then root = top
            End If
            Release(root, pressed, groupName, groupName <> "")
        End Sub

        Private Sub Release(container As System.Windows.Forms.Control, pressed As System.Windows.Forms.Control, groupName As String, deep As Boolean)
            For Each c As System.Windows.Forms.Control In container.Controls
                If c IsNot pressed Then
                    Dim t = TryCast(c, ToggleButtonBase)
                    If t IsNot Nothing AndAlso If(t.RadioGroupName, "") = groupName Then
                        If TypeOf c Is RadioButton Then DirectCast(c, RadioButton).Checked = False
                        If TypeOf c Is ToggleButton Then DirectCast(c, ToggleButton).Pressed = False
                    End If
                End If
                If deep AndAlso c.HasChildren Then Release(c, pressed, groupName, deep)
            Next
        End Sub
    End Module

    ''' <summary>A radio button grouped by RadioGroupName (across the form) rather than by its container.</summary>
    Public Class RadioButton
        Inherits System.Windows.Forms.RadioButton
        Implements ToggleButtonBase

        Public Sub New()
            AutoCheck = False
        End Sub

        Public Property Id As String Implements Control.Id
        ''' <summary>True lets long text break onto more lines; False keeps one line, cut with an ellipsis.</summary>
        Public Property WordWrap As Boolean Implements ButtonBase.WordWrap
            Get
                Return Not AutoEllipsis
            End Get
            Set(value As Boolean)
                AutoEllipsis = Not value
            End Set
        End Property
        Public Property RadioGroupName As String = "" Implements ToggleButtonBase.RadioGroupName

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        ''' <summary>A click presses the button (the base class does it only with AutoCheck, which would also release the other groups beside it).</summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            AutoCheck = True
            Try
                MyBase.OnClick(e)
            Finally
                AutoCheck = False
            End Try
        End Sub

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If Checked Then ReleaseOthers(Me, If(RadioGroupName, ""))
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class

    ''' <summary>A button that stays down when pressed and comes up on the next click.</summary>
    Public Class ToggleButton
        Inherits System.Windows.Forms.CheckBox
        Implements ToggleButtonBase

        Public Event PressedChanged As EventHandler

        Public Sub New()
            Appearance = System.Windows.Forms.Appearance.Button
            TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End Sub

        Public Property Id As String Implements Control.Id
        ''' <summary>True lets long text break onto more lines; False keeps one line, cut with an ellipsis.</summary>
        Public Property WordWrap As Boolean Implements ButtonBase.WordWrap
            Get
                Return Not AutoEllipsis
            End Get
            Set(value As Boolean)
                AutoEllipsis = Not value
            End Set
        End Property
        Public Property RadioGroupName As String = "" Implements ToggleButtonBase.RadioGroupName

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        Public Property Pressed As Boolean
            Get
                Return Checked
            End Get
            Set(value As Boolean)
                Checked = value
            End Set
        End Property

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If Checked AndAlso RadioGroupName <> "" Then ReleaseOthers(Me, RadioGroupName)
            MyBase.OnCheckedChanged(e)
            RaiseEvent PressedChanged(Me, e)
        End Sub
    End Class

    Public Class Panel
        Inherits System.Windows.Forms.Panel
        Implements Control

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property
    End Class

    Public Class GroupBox
        Inherits System.Windows.Forms.GroupBox
        Implements Control

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property
    End Class

    Public Class ListBox
        Inherits System.Windows.Forms.ListBox
        Implements Control, ISupportInitialize

        Public Event SelectionChanged As EventHandler

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        ''' <summary>True shows scroll bars only when the items need them.</summary>
        Public Property AutoScroll As Boolean
            Get
                Return Not ScrollAlwaysVisible
            End Get
            Set(value As Boolean)
                ScrollAlwaysVisible = Not value
                HorizontalScrollbar = value
            End Set
        End Property

        Public Property SelectedItemIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectionChanged(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub
    End Class

    ''' <summary>Keeps the form's own frame; the themed frame is not drawn here.</summary>
    Public Class FormFrameSkinner
        Inherits System.ComponentModel.Component

        Public Property Form As System.Windows.Forms.Form
        ''' <summary>
        ''' Only stored: nothing here reads it, and the form keeps its standard frame. In Elegant.Ui
        ''' it lets the skinned frame use glass where the system offers it.
        ''' </summary>
        Public Property AllowGlass As Boolean = True
    End Class

    ''' <summary>A floating panel shown beside or below a control; it closes when the user clicks elsewhere.</summary>
    Public Class Popup
        Inherits System.ComponentModel.Component
        Implements ISupportInitialize

        Protected ReadOnly Content As New System.Windows.Forms.FlowLayoutPanel With {
            .FlowDirection = System.Windows.Forms.FlowDirection.TopDown, .WrapContents = False,
            .AutoSize = True, .AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink, .Padding = New System.Windows.Forms.Padding(2)}
        Private dropDown As System.Windows.Forms.ToolStripDropDown

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Font As System.Drawing.Font
            Get
                Return Content.Font
            End Get
            Set(value As System.Drawing.Font)
                Content.Font = value
            End Set
        End Property

        Public Property PlacementMode As PopupPlacementMode = PopupPlacementMode.Bottom

        ''' <summary>True moves a popup placed beside its owner back inside the screen.</summary>
        Public Property KeepPopupsWithOffsetPlacementWithinPlacementArea As Boolean = True

        ''' <summary>
        ''' Here Size only sets the minimum size of the auto-sizing content, so the popup grows past
        ''' it when its controls need more room. In Elegant.Ui, Size is the popup's size.
        ''' </summary>
        Public Property Size As System.Drawing.Size
            Get
                Return Content.MinimumSize
            End Get
            Set(value As System.Drawing.Size)
                Content.MinimumSize = value
            End Set
        End Property

        Public Sub Show(owner As System.Windows.Forms.Control)
            If dropDown Is Nothing Then
                dropDown = New System.Windows.Forms.ToolStripDropDown With {.Padding = System.Windows.Forms.Padding.Empty, .AutoClose = True}
                Dim host As New System.Windows.Forms.ToolStripControlHost(Content) With {.Margin = System.Windows.Forms.Padding.Empty, .Padding = System.Windows.Forms.Padding.Empty, .AutoSize = True}
                dropDown.Items.Add(host)
                ' Mono's finalizer of a never-disposed host disposes its control off the UI thread and aborts; Dispose below frees both
                GC.SuppressFinalize(host)
                GC.SuppressFinalize(dropDown)
            End If
            Content.PerformLayout()
            Dim where As System.Drawing.Point
            If PlacementMode = PopupPlacementMode.LeftOrRight Then
                where = owner.PointToScreen(New System.Drawing.Point(owner.Width, 0))
                Dim area = System.Windows.Forms.Screen.FromControl(owner).WorkingArea
                If where.X + Content.PreferredSize.Width > area.Right Then where = owner.PointToScreen(New System.Drawing.Point(-Content.PreferredSize.Width, 0))
                If KeepPopupsWithOffsetPlacementWithinPlacementArea Then
                    where.X = Math.Max(area.Left, Math.Min(where.X, area.Right - Content.PreferredSize.Width))
                    where.Y = Math.Max(area.Top, Math.Min(where.Y, area.Bottom - Content.PreferredSize.Height))
                End If
            Else
                where = owner.PointToScreen(New System.Drawing.Point(0, owner.Height))
            End If
            dropDown.Show(where)
        End Sub

        Public Sub Hide()
            If dropDown IsNot Nothing Then dropDown.Close()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Content.SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Content.ResumeLayout()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If dropDown IsNot Nothing Then dropDown.Dispose()
                Content.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A popup that lists controls (buttons) one under the other and closes when one is clicked.</summary>
    Public Class PopupMenu
        Inherits Popup

        Public ReadOnly Property Items As New ListWithEvents(Of System.Windows.Forms.Control)

        Public Sub New()
            AddHandler Items.Changed, AddressOf ItemsChanged
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
            AddHandler Items.Changed, AddressOf ItemsChanged
        End Sub

        Private Sub ItemsChanged(sender As Object, e As EventArgs)
            For Each c As System.Windows.Forms.Control In Content.Controls
                RemoveHandler c.Click, AddressOf ItemClicked
            Next
            Content.Controls.Clear()
            For Each c As System.Windows.Forms.Control In Items
                If c Is Nothing Then Continue For
                Content.Controls.Add(c)
                AddHandler c.Click, AddressOf ItemClicked
            Next
        End Sub

        Private Sub ItemClicked(sender As Object, e As EventArgs)
            Hide()
        End Sub
    End Class

    Public Class GalleryItemCategory
        Public Sub New(name As String, text As String, visible As Boolean, showCaption As Boolean, description As String, tag As Object)
            Me.Name = name
            Me.Text = text
            Me.Visible = visible
            Me.ShowCaption = showCaption
            Me.Description = description
            Me.Tag = tag
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property Visible As Boolean
        Public ReadOnly Property ShowCaption As Boolean
        Public ReadOnly Property Description As String
        Public ReadOnly Property Tag As Object
    End Class

    Public Class GalleryItem
        Public Sub New(image As System.Drawing.Image, smallImage As System.Drawing.Image, tooltipText As String, categoryName As String)
            Me.Image = image
            Me.SmallImage = smallImage
            Me.TooltipText = If(tooltipText, "")
            Me.CategoryName = If(categoryName, "")
        End Sub
        Public ReadOnly Property Image As System.Drawing.Image
        Public ReadOnly Property SmallImage As System.Drawing.Image
        Public ReadOnly Property TooltipText As String
        Public ReadOnly Property CategoryName As String
    End Class

    Public Class GallerySelectedItemChangedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Shows its items as tiles grouped under their categories; a click selects one.</summary>
    Public Class Gallery
        Inherits System.Windows.Forms.Panel
        Implements Control, ISupportInitialize

        Public Event SelectedItemChanged(sender As Object, e As GallerySelectedItemChangedEventArgs)

        Private _selected As Object
        Private _hot As Object
        Private _itemWidth As Integer = 64
        Private _itemHeight As Integer = 64
        Private _minInRow As Integer = 1
        Private _maxInRow As Integer
        Private initializing As Boolean
        Private ReadOnly cells As New List(Of KeyValuePair(Of Rectangle, Object))
        Private ReadOnly captions As New List(Of KeyValuePair(Of Rectangle, String))
        Private ReadOnly tip As New System.Windows.Forms.ToolTip()

        Public Sub New()
            DoubleBuffered = True
            AutoScroll = True
            BackColor = SystemColors.Window
            AddHandler Items.Changed, AddressOf ContentChanged
            AddHandler ItemCategories.Changed, AddressOf ContentChanged
        End Sub

        Public Property Id As String Implements Control.Id

        Private Property ControlFont As System.Drawing.Font Implements Control.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        Public ReadOnly Property Items As New ListWithEvents(Of Object)
        Public ReadOnly Property ItemCategories As New ListWithEvents(Of GalleryItemCategory)
        Public ReadOnly Property Popup As New Popup()
        ''' <summary>
        ''' Only stored: nothing in this stub reads it. In Elegant.Ui it sets how the gallery's
        ''' popup is sized.
        ''' </summary>
        Public Property PopupResizeMode As GalleryPopupResizeMode

        Public Property ItemWidth As Integer
            Get
                Return _itemWidth
            End Get
            Set(value As Integer)
                _itemWidth = Math.Max(1, value)
                Arrange()
            End Set
        End Property

        Public Property ItemHeight As Integer
            Get
                Return _itemHeight
            End Get
            Set(value As Integer)
                _itemHeight = Math.Max(1, value)
                Arrange()
            End Set
        End Property

        Public Property MinimumItemsInRowCount As Integer
            Get
                Return _minInRow
            End Get
            Set(value As Integer)
                _minInRow = Math.Max(1, value)
                Arrange()
            End Set
        End Property

        ''' <summary>Zero puts no upper limit on the tiles in a row.</summary>
        Public Property MaximumItemsInRowCount As Integer
            Get
                Return _maxInRow
            End Get
            Set(value As Integer)
                _maxInRow = Math.Max(0, value)
                Arrange()
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Return _selected
            End Get
            Set(value As Object)
                If value IsNot Nothing AndAlso Not Items.Contains(value) Then value = Nothing
                If value Is _selected Then Return
                _selected = value
                Invalidate()
                RaiseEvent SelectedItemChanged(Me, New GallerySelectedItemChangedEventArgs())
            End Set
        End Property

        Private Sub ContentChanged(sender As Object, e As EventArgs)
            If _selected IsNot Nothing AndAlso Not Items.Contains(_selected) Then SelectedItem = Nothing
            Arrange()
        End Sub

        Private Function CategoryOf(item As Object) As String
            Dim gi = TryCast(item, GalleryItem)
            Return If(gi Is Nothing, "", gi.CategoryName)
        End Function

        ''' <summary>Lays the tiles out in rows under each visible category, then those of no known category.</summary>
        Private Sub Arrange()
            If initializing Then Return
            cells.Clear()
            captions.Clear()
            Dim pad As Integer = 2
            Dim perRow As Integer = Math.Max(1, (ClientSize.Width - pad) \ (_itemWidth + pad))
            If _maxInRow > 0 Then perRow = Math.Min(perRow, _maxInRow)
            perRow = Math.Max(perRow, _minInRow)
            Dim y As Integer = pad
            Dim known As New HashSet(Of String)
            Dim groups As New List(Of KeyValuePair(Of GalleryItemCategory, List(Of Object)))
            For Each cat As GalleryItemCategory In ItemCategories
                If cat Is Nothing Then Continue For
                known.Add(If(cat.Name, ""))
                If Not cat.Visible Then Continue For
                groups.Add(New KeyValuePair(Of GalleryItemCategory, List(Of Object))(cat, Items.Where(Function(it) CategoryOf(it) = cat.Name).ToList()))
            Next
            groups.Add(New KeyValuePair(Of GalleryItemCategory, List(Of Object))(Nothing, Items.Where(Function(it) Not known.Contains(CategoryOf(it))).ToList()))
            Dim captionHeight As Integer = Font.Height + 6
            For Each g In groups
                If g.Value.Count = 0 Then Continue For
                If g.Key IsNot Nothing AndAlso g.Key.ShowCaption AndAlso Not String.IsNullOrEmpty(g.Key.Text) Then
                    captions.Add(New KeyValuePair(Of Rectangle, String)(New Rectangle(0, y, perRow * (_itemWidth + pad) + pad, captionHeight), g.Key.Text))
                    y += captionHeight + pad
                End If
                For i As Integer = 0 To g.Value.Count - 1
                    Dim col As Integer = i Mod perRow
                    If i > 0 AndAlso col = 0 Then y += _itemHeight + pad
                    cells.Add(New KeyValuePair(Of Rectangle, Object)(New Rectangle(pad + col * (_itemWidth + pad), y, _itemWidth, _itemHeight), g.Value(i)))
                Next
                y += _itemHeight + pad
            Next
            AutoScrollMinSize = New System.Drawing.Size(perRow * (_itemWidth + pad) + pad, y)
            Invalidate()
        End Sub

        Private Function ItemAt(p As System.Drawing.Point) As Object
            Dim q As New System.Drawing.Point(p.X - AutoScrollPosition.X, p.Y - AutoScrollPosition.Y)
            For Each c In cells
                If c.Key.Contains(q) Then Return c.Value
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnResize(eventargs As EventArgs)
            MyBase.OnResize(eventargs)
            Arrange()
        End Sub

        Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            Using captionBrush As New SolidBrush(SystemColors.Control), textBrush As New SolidBrush(ForeColor),
                  bold As New System.Drawing.Font(Font, FontStyle.Bold),
                  selBrush As New SolidBrush(Color.FromArgb(90, SystemColors.Highlight)), hotBrush As New SolidBrush(Color.FromArgb(40, SystemColors.Highlight)),
                  selPen As New Pen(SystemColors.Highlight, 2),
                  centred As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisWord}
                For Each c In captions
                    g.FillRectangle(captionBrush, c.Key)
                    g.DrawString(c.Value, bold, textBrush, c.Key.X + 4, c.Key.Y + 3)
                Next
                For Each c In cells
                    Dim r = c.Key
                    If c.Value Is _selected Then
                        g.FillRectangle(selBrush, r)
                    ElseIf c.Value Is _hot Then
                        g.FillRectangle(hotBrush, r)
                    End If
                    Dim gi = TryCast(c.Value, GalleryItem)
                    Dim img = If(gi Is Nothing, Nothing, If(gi.Image, gi.SmallImage))
                    Dim text As String = If(gi Is Nothing, If(c.Value Is Nothing, "", c.Value.ToString()), gi.TooltipText)
                    Dim inner = Rectangle.Inflate(r, -3, -3)
                    g.DrawRectangle(SystemPens.ControlDark, inner)
                    ' the tooltip text is written under the image, or fills the tile where there is no image
                    Dim textArea As Rectangle = inner
                    If img IsNot Nothing AndAlso img.Width > 0 AndAlso img.Height > 0 AndAlso inner.Height > 2 * Font.Height Then
                        textArea = New Rectangle(inner.X, inner.Bottom - Font.Height - 2, inner.Width, Font.Height + 2)
                        Dim pic As New Rectangle(inner.X + 1, inner.Y + 1, inner.Width - 2, inner.Height - textArea.Height - 2)
                        Dim k As Double = Math.Min(pic.Width / img.Width, pic.Height / img.Height)
                        Dim w As Integer = CInt(img.Width * k), h As Integer = CInt(img.Height * k)
                        g.DrawImage(img, pic.X + (pic.Width - w) \ 2, pic.Y + (pic.Height - h) \ 2, w, h)
                    End If
                    g.DrawString(text, Font, textBrush, textArea, centred)
                    If c.Value Is _selected Then g.DrawRectangle(selPen, r)
                Next
            End Using
        End Sub

        Protected Overrides Sub OnMouseMove(e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim it = ItemAt(e.Location)
            If it Is _hot Then Return
            _hot = it
            Dim gi = TryCast(it, GalleryItem)
            tip.SetToolTip(Me, If(gi Is Nothing, "", gi.TooltipText))
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            _hot = Nothing
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return
            Dim it = ItemAt(e.Location)
            If it IsNot Nothing Then SelectedItem = it
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            initializing = False
            Arrange()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                tip.Dispose()
                Popup.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
