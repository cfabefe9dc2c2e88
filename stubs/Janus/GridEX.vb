' Stand-in for the Janus GridEX grid (not the commercial library): a WinForms ListView in
' details view that shows the visible columns and the rows that pass the filter condition.
Namespace Janus.Windows.GridEX

    ''' <summary>
    ''' Each enum here has only the one member the forms set, where the library's enums have
    ''' several; InheritableBoolean, for one, also has True and Default in the library.
    ''' </summary>
    Public Enum BoundMode
        Bound
    End Enum

    Public Enum InheritableBoolean
        [False]
    End Enum

    Public Enum EnterKeyBehavior
        TabToNextControl
    End Enum

    Public Enum FilterRowButtonStyle
        ConditionOperatorDropDown
    End Enum

    Public Enum FilterRowUpdateMode
        WhileTyping
    End Enum

    Public Enum VisualStyle
        Office2007
    End Enum

    Public Enum ConditionOperator
        Contains
    End Enum

    Public Class GridEXLayout
        ''' <summary>Kept as given; the stand-in does not parse it.</summary>
        Public Property LayoutString As String
    End Class

    Public Class GridEX
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly Lista As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
                                                     .MultiSelect = False, .HideSelection = False, .GridLines = True}
        Private ReadOnly Righe As New List(Of GridEXRow)

        Public ReadOnly Property RootTable As GridEXTable
        ''' <summary>
        ''' These settings are only stored: apart from ColumnAutoResize, which Refetch reads,
        ''' nothing in this stub uses them, whereas in the library they change how the grid looks,
        ''' groups, filters, edits and moves between rows.
        ''' </summary>
        Public Property BoundMode As BoundMode
        Public Property AllowColumnDrag As Boolean
        Public Property AllowEdit As InheritableBoolean
        Public Property AlternatingColors As Boolean
        Public Property ColumnAutoResize As Boolean
        Public Property DesignTimeLayout As GridEXLayout
        Public Property DynamicFiltering As Boolean
        Public Property EnterKeyBehavior As EnterKeyBehavior
        Public Property FilterRowButtonStyle As FilterRowButtonStyle
        Public Property FilterRowUpdateMode As FilterRowUpdateMode
        Public Property GroupByBoxVisible As Boolean
        Public Property RecordNavigator As Boolean
        Public Property SettingsKey As String
        Public Property UseCompatibleTextRendering As Boolean
        Public Property VisualStyle As VisualStyle

        Public Event RowDoubleClick As RowActionEventHandler

        Public Sub New()
            RootTable = New GridEXTable(Me)
            Controls.Add(Lista)
            AddHandler Lista.DoubleClick, Sub()
                                              If Lista.SelectedItems.Count > 0 Then
                                                  RaiseEvent RowDoubleClick(Me, New RowActionEventArgs(Lista.SelectedItems(0).Tag))
                                              End If
                                          End Sub
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Adds an empty row; it is shown when EndEdit is called on it.</summary>
        Public Function AddItem() As GridEXRow
            Dim riga As New GridEXRow(Me)
            Righe.Add(riga)
            Return riga
        End Function

        Public Sub ClearItems()
            Righe.Clear()
            Lista.Items.Clear()
        End Sub

        ''' <summary>Number of rows shown, that is, of rows that pass the filter.</summary>
        Public ReadOnly Property RowCount As Integer
            Get
                Return Lista.Items.Count
            End Get
        End Property

        ''' <summary>Index of the current row among the rows shown, -1 when there is none.</summary>
        Public Property Row As Integer
            Get
                Return If(Lista.SelectedIndices.Count > 0, Lista.SelectedIndices(0), -1)
            End Get
            Set(ByVal value As Integer)
                Lista.Items(value).Selected = True
                Lista.Items(value).Focused = True
            End Set
        End Property

        Public ReadOnly Property SelectedItems As List(Of GridEXSelectedItem)
            Get
                Return (From elemento As ListViewItem In Lista.SelectedItems Select New GridEXSelectedItem(elemento.Tag)).ToList()
            End Get
        End Property

        ''' <summary>The rows shown, in order.</summary>
        Public Function GetRows() As GridEXRow()
            Return (From elemento As ListViewItem In Lista.Items Select DirectCast(elemento.Tag, GridEXRow)).ToArray()
        End Function

        ''' <summary>Shows the columns and the rows again, after the columns or the filter changed.</summary>
        Public Sub Refetch()
            Lista.BeginUpdate()
            Lista.Items.Clear()
            Lista.Columns.Clear()
            ' With ColumnAutoResize the widths are scaled so that the columns fill the grid.
            Dim larghezze As Integer() = RootTable.Columns.Visibili.Select(Function(c) If(c.Width > 0, c.Width, 100)).ToArray()
            Dim scala As Double = If(ColumnAutoResize AndAlso larghezze.Length > 0, (Lista.ClientSize.Width - 4) / larghezze.Sum(), 1)
            For Each colonna As GridEXColumn In RootTable.Columns.Visibili
                Lista.Columns.Add(colonna.Caption, CInt(If(colonna.Width > 0, colonna.Width, 100) * scala))
            Next
            For Each riga As GridEXRow In Righe
                Mostra(riga)
            Next
            Lista.EndUpdate()
        End Sub

        Friend Sub Mostra(ByVal riga As GridEXRow)
            Dim filtro As GridEXFilterCondition = RootTable.FilterCondition
            ' Only one condition is kept, and it always matches by contained text, ignoring case,
            ' whatever its ConditionOperator; the library's filter conditions can also compare by
            ' its other operators.
            If filtro IsNot Nothing AndAlso CStr(riga.Cells(filtro.Column.Index).Value & "").IndexOf(CStr(filtro.Value & ""), StringComparison.CurrentCultureIgnoreCase) < 0 Then Exit Sub
            Dim valori = (From colonna As GridEXColumn In RootTable.Columns.Visibili Select CStr(riga.Cells(colonna.Index).Value & "")).ToArray()
            If valori.Length = 0 Then Exit Sub
            Lista.Items.Add(New ListViewItem(valori) With {.Tag = riga})
        End Sub
    End Class

    Public Class GridEXTable
        Private ReadOnly Griglia As GridEX
        Private Filtro As GridEXFilterCondition

        Public ReadOnly Property Columns As GridEXColumnCollection
        Public Property HeaderLines As Integer

        Friend Sub New(ByVal griglia As GridEX)
            Me.Griglia = griglia
            Columns = New GridEXColumnCollection(griglia)
        End Sub

        ''' <summary>Shows only the rows whose text in the condition's column contains its value, ignoring case.</summary>
        Public Property FilterCondition As GridEXFilterCondition
            Get
                Return Filtro
            End Get
            Set(ByVal value As GridEXFilterCondition)
                Filtro = value
                Griglia.Refetch()
            End Set
        End Property
    End Class

    Public Class GridEXColumnCollection
        Private ReadOnly Griglia As GridEX
        Private ReadOnly Colonne As New List(Of GridEXColumn)

        Friend Sub New(ByVal griglia As GridEX)
            Me.Griglia = griglia
        End Sub

        Default Public ReadOnly Property Item(ByVal indice As Integer) As GridEXColumn
            Get
                Return Colonne(indice)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal caption As String) As GridEXColumn
            Get
                Return Colonne.Find(Function(c) c.Caption = caption)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Colonne.Count
            End Get
        End Property

        Friend ReadOnly Property Visibili As IEnumerable(Of GridEXColumn)
            Get
                Return Colonne.Where(Function(c) c.Visible)
            End Get
        End Property

        Public Function Add(ByVal caption As String) As GridEXColumn
            Dim colonna As New GridEXColumn(Griglia, caption, Colonne.Count)
            Colonne.Add(colonna)
            Griglia.Refetch()
            Return colonna
        End Function

        Public Sub Clear()
            Colonne.Clear()
            Griglia.Refetch()
        End Sub
    End Class

    Public Class GridEXColumn
        Private ReadOnly Griglia As GridEX
        Private Larghezza As Integer
        Private Visibile As Boolean = True

        Public ReadOnly Property Caption As String
        Public ReadOnly Property Index As Integer

        Friend Sub New(ByVal griglia As GridEX, ByVal caption As String, ByVal index As Integer)
            Me.Griglia = griglia
            Me.Caption = caption
            Me.Index = index
        End Sub

        Public Property Width As Integer
            Get
                Return Larghezza
            End Get
            Set(ByVal value As Integer)
                Larghezza = value
                Griglia.Refetch()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Visibile
            End Get
            Set(ByVal value As Boolean)
                Visibile = value
                Griglia.Refetch()
            End Set
        End Property
    End Class

    Public Class GridEXFilterCondition
        Public ReadOnly Property Column As GridEXColumn
        Public ReadOnly Property ConditionOperator As ConditionOperator
        Public ReadOnly Property Value As Object

        Public Sub New(ByVal column As GridEXColumn, ByVal conditionOperator As ConditionOperator, ByVal value As Object)
            Me.Column = column
            Me.ConditionOperator = conditionOperator
            Me.Value = value
        End Sub
    End Class

    Public Class GridEXRow
        Private ReadOnly Griglia As GridEX
        Private ReadOnly Celle As New List(Of GridEXCell)

        Friend Sub New(ByVal griglia As GridEX)
            Me.Griglia = griglia
        End Sub

        Public ReadOnly Property Cells(ByVal indice As Integer) As GridEXCell
            Get
                While Celle.Count <= indice
                    Celle.Add(New GridEXCell)
                End While
                Return Celle(indice)
            End Get
        End Property

        Public Sub BeginEdit()
        End Sub

        ''' <summary>Shows the row in the grid with the values set since AddItem.</summary>
        Public Sub EndEdit()
            Griglia.Mostra(Me)
        End Sub
    End Class

    Public Class GridEXCell
        Public Property Value As Object
    End Class

    Public Class GridEXSelectedItem
        Private ReadOnly Riga As GridEXRow

        Friend Sub New(ByVal riga As GridEXRow)
            Me.Riga = riga
        End Sub

        Public Function GetRow() As GridEXRow
            Return Riga
        End Function
    End Class

    Public Class RowActionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Row As GridEXRow

        Public Sub New(ByVal row As GridEXRow)
            Me.Row = row
        End Sub
    End Class

    Public Delegate Sub RowActionEventHandler(ByVal sender As Object, ByVal e As RowActionEventArgs)

End Namespace
