' Stand-in for the host program's data: tables on ADO.NET, each stored as one XML file under the
' project's Data folder, the views that grids and boxes show, the Excel importer and book.
Namespace Foxtable

    Public Class DataTable
        Public ReadOnly Inner As New System.Data.DataTable, DataCols As System.Data.DataColumnCollection = Inner.Columns
        Public ReadOnly Table As Table, DataRows As DataTable = Me
        Private ReadOnly Def As XElement

        ' def: Columns="Name[:Type],..." and Row elements.
        Public Sub New(ByVal name As String, ByVal def As XElement)
            Inner.TableName = name
            Me.Def = def
            With Inner.Columns.Add("_Identify", GetType(Integer))
                .AutoIncrement = True
                .AutoIncrementSeed = 1
            End With
            For Each c In (def.@Columns & "").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim p = c.Split(":"c)
                Inner.Columns.Add(p(0), If(p.Length > 1, Type.GetType("System." & p(1)), GetType(String)))
            Next
            Load(True)
            Table = New Table(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Inner.TableName
            End Get
        End Property

        Private ReadOnly Property Store As String
            Get
                Return Path.Combine(Host.ProjectPath, "Data", Name & ".xml")
            End Get
        End Property

        ' Drops unsaved changes and reads the store again (the project file's rows when unsaved).
        Public Sub Load(ByVal all As Boolean)
            Inner.Rows.Clear()
            If File.Exists(Store) Then
                Inner.ReadXml(Store)
            Else
                For Each r In Def.Elements("Row")
                    Dim n = Inner.NewRow()
                    For Each a In r.Attributes
                        n(a.Name.LocalName) = a.Value
                    Next
                    Inner.Rows.Add(n)
                Next
            End If
            Inner.AcceptChanges()
        End Sub

        Public Sub Save()
            Table.Binding.EndEdit()
            Inner.AcceptChanges()
            Write()
        End Sub

        ' Writes the saved state of every row, leaving out changes not saved yet.
        Friend Sub Write()
            Directory.CreateDirectory(Path.GetDirectoryName(Store))
            Dim saved = Inner.Copy()
            saved.RejectChanges()
            saved.WriteXml(Store, System.Data.XmlWriteMode.WriteSchema)
        End Sub

        Public Function Find(ByVal filter As String, Optional ByVal sort As String = "", Optional ByVal index As Integer = 0) As DataRow
            Dim rows = Inner.Select(filter, sort)
            Return If(index < rows.Length, New DataRow(rows(index)), Nothing)
        End Function

        Public Function [Select](ByVal filter As String) As List(Of DataRow)
            Return Inner.Select(filter).Select(Function(r) New DataRow(r)).ToList()
        End Function

        ' DataRows.Clear(True) empties the table and its store.
        Public Sub Clear(ByVal store As Boolean)
            Inner.Rows.Clear()
            If store Then Save()
        End Sub

        Public Function AddNew() As DataRow
            Dim r = Inner.NewRow()
            Inner.Rows.Add(r)
            Return New DataRow(r)
        End Function
    End Class

    Public Class DataRow
        Public ReadOnly Inner As System.Data.DataRow
        Public Sub New(ByVal inner As System.Data.DataRow)
            Me.Inner = inner
        End Sub
        ' An empty value reads as Nothing.
        Default Public Property Item(ByVal col As String) As Object
            Get
                Return If(IsDBNull(Inner(col)), Nothing, Inner(col))
            End Get
            Set(ByVal value As Object)
                Inner.EndEdit()
                Inner(col) = If(value, DBNull.Value)
                For Each t In Host.Tables.Where(Function(x) x.DataTable.Inner Is Inner.Table)
                    t.Binding.ResetBindings(False)
                Next
            End Set
        End Property
        Public Sub Save()
            Inner.AcceptChanges()
            Host.DataTables(Inner.Table.TableName).Write()
        End Sub
        Public Sub Delete()
            Inner.Delete()
        End Sub
    End Class

    Public Class Row
        Inherits DataRow
        Private ReadOnly Owner As Table
        Public Sub New(ByVal inner As System.Data.DataRow, ByVal owner As Table)
            MyBase.New(inner)
            Me.Owner = owner
        End Sub
        Public Function Clone() As Row
            Dim r = Inner.Table.NewRow()
            For Each c As DataColumn In Inner.Table.Columns
                If Not c.AutoIncrement Then r(c) = Inner(c)
            Next
            Return Owner.Add(r, -1)
        End Function
    End Class

    ' A view of a data table, shared by every grid and box bound to it.
    Public Class Table
        Public ReadOnly Binding As New BindingSource
        Friend ReadOnly Grids As New List(Of WinForm.Table)
        Friend ReadOnly Combos As New Dictionary(Of String, String)
        Public DataTable As DataTable
        Private FilterText As String = "", Shown As List(Of Object)

        Public Sub New(ByVal data As DataTable)
            If data IsNot Nothing Then DataSource = data
        End Sub

        Public Property DataSource As DataTable
            Get
                Return DataTable
            End Get
            Set(ByVal value As DataTable)
                DataTable = value
                Binding.DataSource = value.Inner
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return DataTable.Name
            End Get
        End Property

        ' Shows the rows that fit when set; rows added later stay in view until it is set again.
        Public Property Filter As String
            Get
                Return FilterText
            End Get
            Set(ByVal value As String)
                FilterText = value
                Shown = DataTable.Inner.Select(value).Select(Function(r) r("_Identify")).ToList()
                Show()
            End Set
        End Property

        Private Sub Show()
            Binding.Filter = If(FilterText = "", Nothing, "[_Identify] IN (0" & String.Concat(Shown.Select(Function(i) "," & i)) & ")")
        End Sub

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return Binding.List.Cast(Of DataRowView).Select(Function(v) New Row(v.Row, Me)).ToList()
            End Get
        End Property

        Public ReadOnly Property Current As Row
            Get
                Return If(Binding.Current Is Nothing, Nothing, New Row(Binding.Current.Row, Me))
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return Binding.Position
            End Get
            Set(ByVal value As Integer)
                Binding.Position = value
            End Set
        End Property

        Public Function AddNew(Optional ByVal count As Integer = 1) As Row
            Dim r As Row = Nothing
            For i = 1 To count
                r = Add(DataTable.Inner.NewRow(), -1)
            Next
            Return r
        End Function

        Public Sub InsertNew()
            Add(DataTable.Inner.NewRow(), If(Current Is Nothing, 0, DataTable.Inner.Rows.IndexOf(Current.Inner)))
        End Sub

        Friend Function Add(ByVal r As System.Data.DataRow, ByVal index As Integer) As Row
            If index < 0 Then DataTable.Inner.Rows.Add(r) Else DataTable.Inner.Rows.InsertAt(r, index)
            If Shown IsNot Nothing Then Shown.Add(r("_Identify")) : Show()
            Binding.Position = Rows.FindIndex(Function(x) x.Inner Is r)
            Return New Row(r, Me)
        End Function

        Public Function Cols(ByVal name As String) As Col
            Return New Col(Me, name)
        End Function

        Public WriteOnly Property AllowEdit As Boolean
            Set(ByVal value As Boolean)
                For Each g In Grids
                    g.ReadOnly = Not value
                Next
            End Set
        End Property

        Public Sub StopRedraw()
            Binding.RaiseListChangedEvents = False
        End Sub

        Public Sub ResumeRedraw()
            Binding.RaiseListChangedEvents = True
            Binding.ResetBindings(False)
        End Sub
    End Class

    Public Class Col
        Private ReadOnly Owner As Table, Name As String
        Public Sub New(ByVal owner As Table, ByVal name As String)
            Me.Owner = owner
            Me.Name = name
        End Sub
        Public Property ComboList As String
            Get
                Return Owner.Combos(Name)
            End Get
            Set(ByVal value As String)
                Owner.Combos(Name) = value
                For Each g In Owner.Grids.Where(Function(x) Not x.IsDisposed)
                    g.ShowCombos()
                Next
            End Set
        End Property
    End Class

    Public Class Importer
        Public SourcePath, SourceTableName, NewTableName, Format As String
        ''' <summary>
        ''' The Format field is never read: the source is always opened as an Excel book, every new
        ''' column is text, and the table is added in memory without being written to its store. The
        ''' host program's importer reads the format it is given and keeps the new table in the
        ''' project.
        ''' </summary>
        Public Sub Import()
            Dim sheet = New XLS.Book(SourcePath).Sheets(SourceTableName)
            Dim d As New DataTable(NewTableName, New XElement("Table"))
            For c = 0 To sheet.ColCount - 1
                d.DataCols.Add(sheet(0, c))
            Next
            For r = 1 To sheet.RowCount - 1
                Dim n = d.AddNew()
                For c = 0 To sheet.ColCount - 1
                    n(sheet(0, c)) = sheet(r, c)
                Next
            Next
            d.Inner.AcceptChanges()
            Host.Add(d)
        End Sub
    End Class
End Namespace

Namespace Foxtable.XLS

    Public Class Book
        Private ReadOnly Wb As IWorkbook
        Public ReadOnly Sheets As New Named(Of Sheet)
        Public Sub New(ByVal file As String)
            Using s = IO.File.OpenRead(file)
                Wb = WorkbookFactory.Create(s)
            End Using
            For i = 0 To Wb.NumberOfSheets - 1
                Sheets.Add(New Sheet(Wb.GetSheetAt(i)))
            Next
        End Sub
        Public Sub New()
            Wb = New NPOI.HSSF.UserModel.HSSFWorkbook
        End Sub
        Public Function NewSheet(ByVal name As String) As Sheet
            Dim s As New Sheet(Wb.CreateSheet(name))
            Sheets.Add(s)
            Return s
        End Function
        Public Sub Save(ByVal file As String)
            Using s = IO.File.Create(file)
                Wb.Write(s)
            End Using
        End Sub
    End Class

    Public Class Sheet
        Private ReadOnly S As ISheet
        Public ReadOnly Name As String
        Public Sub New(ByVal s As ISheet)
            Me.S = s
            Name = s.SheetName
        End Sub
        Public ReadOnly Property RowCount As Integer
            Get
                Return S.LastRowNum + 1
            End Get
        End Property
        Public ReadOnly Property ColCount As Integer
            Get
                Return Math.Max(0, If(S.GetRow(0)?.LastCellNum, 0))
            End Get
        End Property
        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As String
            Get
                Dim c = S.GetRow(row)?.GetCell(col)
                Return If(c Is Nothing, "", New DataFormatter().FormatCellValue(c))
            End Get
            Set(ByVal value As String)
                Dim r = If(S.GetRow(row), S.CreateRow(row))
                r.CreateCell(col).SetCellValue(value)
            End Set
        End Property
    End Class
End Namespace
