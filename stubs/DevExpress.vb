' Stand-in for the DevExpress XtraBars ribbon and XtraEditors repository items that Form1 draws
' its ribbon with. DevExpress can't be had here, so these classes hold only the members Form1 and
' its designer call, and show them with plain WinForms controls: the ribbon is a panel docked at
' the top with a tab per page and a box per group.

Namespace DevExpress.XtraBars

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Enum CheckBoxVisibility
        BeforeText
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs
    End Class

    Public Class BarItem
        Public Property Id As Integer
        Public Property Name As String
        Public Property Caption As String

        Public Event ItemClick As ItemClickEventHandler

        ''' <summary>The control a ribbon group shows for this item: a button that raises ItemClick.</summary>
        Friend Overridable Function CreateControl() As Control
            Dim button As New Button With {.Text = Caption, .AutoSize = True}
            AddHandler button.Click, Sub() RaiseEvent ItemClick(Me, New ItemClickEventArgs())
            Return button
        End Function
    End Class

    Public Class BarButtonItem
        Inherits BarItem

        Public ReadOnly Property ImageOptions As New BarItemImageOptions

        Friend Overrides Function CreateControl() As Control
            Dim button = CType(MyBase.CreateControl(), Button)
            button.Image = ImageOptions.LargeImage
            button.TextImageRelation = TextImageRelation.ImageAboveText
            Return button
        End Function
    End Class

    Public Class BarItemImageOptions
        Public Property Image As Image
        Public Property LargeImage As Image
    End Class

    Public Class BarCheckItem
        Inherits BarItem

        Private isChecked As Boolean
        Private box As CheckBox

        Public Property CheckBoxVisibility As CheckBoxVisibility

        ''' <summary>Raised whenever Checked changes, set by code or by a click on the box.</summary>
        Public Event CheckedChanged As ItemClickEventHandler

        Public Property Checked As Boolean
            Get
                Return isChecked
            End Get
            Set(value As Boolean)
                If value = isChecked Then Return
                isChecked = value
                If box IsNot Nothing Then box.Checked = value
                RaiseEvent CheckedChanged(Me, New ItemClickEventArgs())
            End Set
        End Property

        Public Property BindableChecked As Boolean
            Get
                Return Checked
            End Get
            Set(value As Boolean)
                Checked = value
            End Set
        End Property

        Friend Overrides Function CreateControl() As Control
            box = New CheckBox With {.Text = Caption, .Checked = isChecked, .AutoSize = True}
            AddHandler box.CheckedChanged, Sub() Checked = box.Checked
            Return box
        End Function
    End Class

    Public Class BarEditItem
        Inherits BarItem

        Private value As Object
        Private editor As Control

        Public Property Edit As XtraEditors.Repository.RepositoryItem
        Public Property EditWidth As Integer

        ''' <summary>Raised whenever EditValue changes, set by code or by the user in the editor.</summary>
        Public Event EditValueChanged As EventHandler

        Public Property EditValue As Object
            Get
                Return value
            End Get
            Set(newValue As Object)
                If Object.Equals(newValue, value) Then Return
                value = newValue
                ShowValue()
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub ShowValue()
            If TypeOf editor Is ComboBox Then
                Dim combo = CType(editor, ComboBox)
                combo.SelectedIndex = combo.Items.IndexOf(value)
            ElseIf TypeOf editor Is DateTimePicker AndAlso TypeOf value Is Date Then
                CType(editor, DateTimePicker).Value = value
            End If
        End Sub

        ''' <summary>The caption beside a combo box or a date picker, as Edit says.</summary>
        Friend Overrides Function CreateControl() As Control
            ' Any Edit that is not a RepositoryItemComboBox, even Nothing, gets a short-format
            ' date picker here. DevExpress shows the editor of the repository item's own kind.
            If TypeOf Edit Is XtraEditors.Repository.RepositoryItemComboBox Then
                Dim combo = CType(Edit, XtraEditors.Repository.RepositoryItemComboBox).ComboBox
                AddHandler combo.SelectedIndexChanged, Sub() If combo.SelectedItem IsNot Nothing Then EditValue = combo.SelectedItem.ToString()
                editor = combo
            Else
                Dim picker As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
                AddHandler picker.ValueChanged, Sub() EditValue = picker.Value.Date
                editor = picker
            End If
            editor.Width = EditWidth
            Dim row As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
            row.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
            row.Controls.Add(editor)
            Return row
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraBars.Ribbon

    Public Class RibbonControl
        Inherits Panel
        Implements ISupportInitialize

        Public ReadOnly Property ExpandCollapseItem As New BarItem
        Public ReadOnly Property SearchEditItem As New BarItem
        Public ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property Pages As New List(Of RibbonPage)
        Public ReadOnly Property RepositoryItems As New List(Of XtraEditors.Repository.RepositoryItem)
        Public Property MaxItemId As Integer

        Public Sub New()
            Dock = DockStyle.Top
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>Builds a tab for each page, holding a box for each group with its items' controls.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
            For Each page In Pages
                Dim tab As New TabPage(page.Text)
                Dim groups As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
                For Each group In page.Groups
                    Dim box As New GroupBox With {.Text = group.Text, .AutoSize = True}
                    Dim links As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True, .FlowDirection = FlowDirection.TopDown}
                    For Each item In group.ItemLinks
                        links.Controls.Add(item.CreateControl())
                    Next
                    box.Controls.Add(links)
                    groups.Controls.Add(box)
                Next
                tab.Controls.Add(groups)
                tabs.TabPages.Add(tab)
            Next
            Controls.Add(tabs)
        End Sub
    End Class

    Public Class RibbonPage
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Groups As New List(Of RibbonPageGroup)
    End Class

    Public Class RibbonPageGroup
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property ItemLinks As New List(Of BarItem)
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Public Class RepositoryItem
        Implements ISupportInitialize

        Public Property AutoHeight As Boolean
        Public Property Name As String
        Public ReadOnly Property Buttons As New List(Of Controls.EditorButton)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem

        ''' <summary>The combo box the ribbon shows; Items are its items.</summary>
        Friend ReadOnly ComboBox As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return ComboBox.Items
            End Get
        End Property
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItem

        Public ReadOnly Property CalendarTimeProperties As New RepositoryItem
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        ''' <summary>
        ''' The kind is dropped here, while the DevExpress EditorButton keeps it as its Kind.
        ''' </summary>
        Public Sub New(kind As ButtonPredefines)
        End Sub
    End Class

End Namespace
