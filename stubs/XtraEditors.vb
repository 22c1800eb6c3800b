' Stand-in for the DevExpress controls (DevExpress.XtraEditors): only the types and members that
' ObneTra's forms use, built on System.Windows.Forms. No registry serves the real library.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default]
        None
        Vertical
    End Enum

    Public Enum LineLocation
        [Default]
        Center
    End Enum

    Public Enum ImageLocation
        [Default]
        MiddleCenter
        MiddleLeft
    End Enum

    Public Class XtraForm
        Inherits Form

        Public ReadOnly Property IconOptions As New FormIconOptions(Me)
    End Class

    Public Class FormIconOptions
        Private ReadOnly owner As Form

        Public Sub New(owner As Form)
            Me.owner = owner
        End Sub

        Public Property Icon As Icon
            Get
                Return owner.Icon
            End Get
            Set(value As Icon)
                owner.Icon = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The image of a button, shown before its text.
    ''' </summary>
    Public Class ButtonImageOptions
        Private ReadOnly owner As ButtonBase

        Public Sub New(owner As ButtonBase)
            Me.owner = owner
            owner.TextImageRelation = TextImageRelation.ImageBeforeText
        End Sub

        Public Property Image As Image
            Get
                Return owner.Image
            End Get
            Set(value As Image)
                owner.Image = value
            End Set
        End Property

        Public WriteOnly Property Location As ImageLocation
            Set(value As ImageLocation)
                owner.ImageAlign = If(value = ImageLocation.MiddleLeft, ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter)
            End Set
        End Property
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        ''' <summary>
        ''' In this stub the Font is set on the whole GroupBox, so child controls that take the
        ''' ambient font change with it; in DevExpress, AppearanceCaption styles only the caption.
        ''' </summary>
        Public ReadOnly Property AppearanceCaption As New AppearanceObject(Me)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A label that grows to fit its text unless its AutoSizeMode is set.
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Private ReadOnly tip As New ToolTip
        Private sizeMode As LabelAutoSizeMode

        Public Sub New()
            AutoSize = True
        End Sub

        ''' <summary>
        ''' Appearance.TextOptions.HAlignment is stored but never applied to this label in the stub;
        ''' DevExpress aligns the text by it when the appearance uses its text options.
        ''' </summary>
        Public ReadOnly Property Appearance As New AppearanceObject(Me)

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return sizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                sizeMode = value
                ' Vertical only turns AutoSize off here, so the label keeps its set size; in
                ' DevExpress, Vertical wraps the text and grows the label's height to fit.
                AutoSize = value = LabelAutoSizeMode.Default
            End Set
        End Property

        ''' <summary>
        ''' Both are only stored in this stub, while DevExpress draws a line beside the label text
        ''' when LineVisible is True.
        ''' </summary>
        Public Property LineVisible As Boolean
        Public Property LineLocation As LineLocation

        Public Property ToolTip As String
            Get
                Return tip.GetToolTip(Me)
            End Get
            Set(value As String)
                tip.SetToolTip(Me, value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A panel that shows its ContentImage centred.
    ''' </summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private border As BorderStyles

        Public Sub New()
            MyBase.BorderStyle = Global.System.Windows.Forms.BorderStyle.FixedSingle
            BackgroundImageLayout = ImageLayout.Center
        End Sub

        Public Property ContentImage As Image
            Get
                Return BackgroundImage
            End Get
            Set(value As Image)
                BackgroundImage = value
            End Set
        End Property

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return border
            End Get
            Set(value As BorderStyles)
                border = value
                MyBase.BorderStyle = If(value = BorderStyles.NoBorder, Global.System.Windows.Forms.BorderStyle.None, Global.System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button

        Public ReadOnly Property Appearance As New AppearanceObject(Me)
        Public ReadOnly Property ImageOptions As New ButtonImageOptions(Me)
    End Class

    ''' <summary>
    ''' A push button that stays down while checked. Buttons with the same GroupIndex (0 or more) in
    ''' one parent are checked one at a time; CheckedChanged is raised on check and on uncheck.
    ''' </summary>
    Public Class CheckButton
        Inherits CheckBox

        Public Sub New()
            MyBase.Appearance = Global.System.Windows.Forms.Appearance.Button
            AutoCheck = False
        End Sub

        Public Property GroupIndex As Integer = -1
        Public ReadOnly Property ImageOptions As New ButtonImageOptions(Me)

        Protected Overrides Sub OnClick(e As EventArgs)
            Checked = GroupIndex >= 0 OrElse Not Checked
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If Checked AndAlso GroupIndex >= 0 AndAlso Parent IsNot Nothing Then
                For Each other As CheckButton In Parent.Controls.OfType(Of CheckButton)()
                    If other IsNot Me AndAlso other.GroupIndex = GroupIndex Then other.Checked = False
                Next
            End If
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class

    ''' <summary>
    ''' A drop-down list. EditValue keeps a value that is not in the list, and selects it once it is.
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Private value As Object

        Public Sub New()
            ' The list is always a drop-down list here, and Properties.TextEditStyle is ignored; a
            ' DevExpress ComboBoxEdit with the Standard style lets the user type a value.
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties = New RepositoryItemComboBox(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox

        Public Overridable Property EditValue As Object
            Get
                Return If(SelectedIndex >= 0, MyBase.SelectedItem, value)
            End Get
            Set(newValue As Object)
                value = newValue
                SelectedIndex = Items.IndexOf(newValue)
            End Set
        End Property

        Public Shadows Property SelectedItem As Object
            Get
                Return EditValue
            End Get
            Set(newValue As Object)
                EditValue = newValue
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A drop-down list of ImageComboBoxItem: EditValue is the Value of the selected item, and setting
    ''' it selects the item with that Value (compared as text, since items hold "0" as well as 1).
    ''' </summary>
    Public Class ImageComboBoxEdit
        Inherits ComboBoxEdit

        Public Overrides Property EditValue As Object
            Get
                Return If(SelectedIndex >= 0, DirectCast(Items(SelectedIndex), ImageComboBoxItem).Value, Nothing)
            End Get
            Set(newValue As Object)
                Dim index As Integer = -1
                For i As Integer = 0 To Items.Count - 1
                    If CStr(DirectCast(Items(i), ImageComboBoxItem).Value) = CStr(newValue) Then index = i : Exit For
                Next
                SelectedIndex = index
            End Set
        End Property
    End Class

    Public Class ToggleSwitch
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemToggleSwitch(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemToggleSwitch

        Public Property IsOn As Boolean
            Get
                Return Checked
            End Get
            Set(value As Boolean)
                Checked = value
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Text = If(Checked, Properties.OnText, Properties.OffText)
        End Sub

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            Text = If(Checked, Properties.OnText, Properties.OffText)
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemCheckEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
    End Class

    ''' <summary>
    ''' A horizontal line across the middle of the control.
    ''' </summary>
    Public Class SeparatorControl
        Inherits Control
        Implements ISupportInitialize

        Public Property AutoSizeMode As Boolean
        Public Property LineThickness As Integer = 1

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using pen As New Pen(SystemColors.ControlDark, LineThickness)
                e.Graphics.DrawLine(pen, 0, Height \ 2, Width, Height \ 2)
            End Using
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public NotInheritable Class XtraMessageBox
        Public Shared Function Show(text As String) As DialogResult
            Return MessageBox.Show(text)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default]
        NoBorder
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
    End Class

    ''' <summary>
    ''' An entry of an ImageComboBoxEdit: the list shows its Description.
    ''' </summary>
    Public Class ImageComboBoxItem
        Public Sub New()
        End Sub

        Public Sub New(description As String, value As Object, imageIndex As Integer)
            Me.Description = description
            Me.Value = value
            Me.ImageIndex = imageIndex
        End Sub

        Public Property Description As String
        Public Property Value As Object
        Public Property ImageIndex As Integer

        ''' <summary>
        ''' The list shows only this text; ImageIndex and the editor's LargeImages are never drawn
        ''' in this stub, where DevExpress draws the item's image beside it.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' The Properties of an editor: its appearance, shown on the editor itself.
    ''' </summary>
    Public Class RepositoryItem
        Implements ISupportInitialize

        Protected ReadOnly Owner As Control

        Public Sub New(owner As Control)
            Me.Owner = owner
            Appearance = New AppearanceObject(owner)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem

        Public Sub New(owner As ComboBox)
            MyBase.New(owner)
            Items = New ComboBoxItemCollection(owner.Items)
        End Sub

        Public ReadOnly Property Items As ComboBoxItemCollection
        Public ReadOnly Property Buttons As New List(Of EditorButton)
        Public Property TextEditStyle As TextEditStyles
        Public Property LargeImages As ImageCollection
    End Class

    ''' <summary>
    ''' The list of an editor's drop-down.
    ''' </summary>
    Public Class ComboBoxItemCollection
        Private ReadOnly list As ComboBox.ObjectCollection

        Public Sub New(list As ComboBox.ObjectCollection)
            Me.list = list
        End Sub

        Public Sub Add(item As Object)
            list.Add(item)
        End Sub

        Public Sub AddRange(items As IEnumerable)
            For Each item As Object In items
                list.Add(item)
            Next
        End Sub

        Public Sub Clear()
            list.Clear()
        End Sub
    End Class

    Public Class RepositoryItemToggleSwitch
        Inherits RepositoryItem

        Public Sub New(owner As Control)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Ignored here: the stub is a plain check box whose text becomes OnText or OffText, where
        ''' DevExpress draws a switch glyph placed by this alignment.
        ''' </summary>
        Public Property GlyphAlignment As HorzAlignment
        Public Property OnText As String = ""
        Public Property OffText As String = ""
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Public Sub New(owner As Control)
            MyBase.New(owner)
        End Sub

        Public Property Caption As String
            Get
                Return owner.Text
            End Get
            Set(value As String)
                owner.Text = value
            End Set
        End Property
    End Class

End Namespace
