' Stand-in for the host program that runs this project: its global object, host window, status
' bar, commands and helpers, with only the members that the program calls.
Namespace Foxtable

    Public Class Named(Of T)
        Inherits KeyedCollection(Of String, T)
        Protected Overrides Function GetKeyForItem(ByVal item As T) As String
            Return CObj(item).Name
        End Function
    End Class

    Public Class Host
        Public Shared ProjectPath, ApplicationPath As String
        Public Shared DataTables As Named(Of DataTable), Tables As Named(Of Table), Forms As Named(Of WinForm.Form)
        Public Shared Connections As Connections
        Public Shared CurrentTable As Table
        Public Shared Window As System.Windows.Forms.Form, QAT As ToolStrip
        Friend Shared Caption As Label, Grid As DataGridView, Status As ToolStripStatusLabel
        Friend Shared Code As Dictionary(Of String, MethodInfo)

        ' Handlers and global functions are the Public Shared members of codeAssembly.
        Public Shared Sub Open(ByVal projectFile As String, ByVal codeAssembly As Assembly)
            Dim project = XElement.Load(projectFile)
            ProjectPath = Path.GetDirectoryName(Path.GetFullPath(projectFile)) & Path.DirectorySeparatorChar
            ApplicationPath = Path.GetDirectoryName(codeAssembly.Location) & Path.DirectorySeparatorChar
            Code = New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
            For Each m In codeAssembly.GetTypes().SelectMany(Function(t) t.GetMethods(BindingFlags.Public Or BindingFlags.Static))
                Code(m.Name) = m
            Next
            Vars.Values.Clear()
            Connections = New Connections
            DataTables = New Named(Of DataTable) : Tables = New Named(Of Table) : Forms = New Named(Of WinForm.Form)
            For Each t In project.Elements("Table")
                Add(New DataTable(t.@Name, t))
            Next
            For Each f In project.Elements("Form")
                Forms.Add(New WinForm.Form(f))
            Next
            Window = New System.Windows.Forms.Form With {.Text = Path.GetFileNameWithoutExtension(projectFile), .Width = 900, .Height = 600}
            Grid = New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
            Caption = New Label With {.Dock = DockStyle.Top}
            QAT = New ToolStrip
            QAT.Items.Add("QAT")
            Dim bar As New StatusStrip
            Status = New ToolStripStatusLabel
            bar.Items.Add(Status)
            Window.Controls.AddRange({Grid, Caption, QAT, bar})
            MainTable = Tables(0)
        End Sub

        Friend Shared Sub Add(ByVal d As DataTable)
            DataTables.Add(d)
            Tables.Add(d.Table)
        End Sub

        Public Shared Property MainTable As Table
            Get
                Return CurrentTable
            End Get
            Set(ByVal value As Table)
                CurrentTable = value
                Grid.DataSource = value.Binding
                Caption.Text = value.Name
            End Set
        End Property

        Public Shared Property TableCaptionVisible As Boolean
            Get
                Return Caption.Visible
            End Get
            Set(ByVal value As Boolean)
                Caption.Visible = value
            End Set
        End Property

        ' Asks for a value; False when the box is cancelled.
        Public Shared Function InputValue(ByRef value As Object, ByVal title As String, ByVal prompt As String) As Boolean
            Dim s = Interaction.InputBox(prompt, title, value & "")
            If s = "" Then Return False
            value = s
            Return True
        End Function

        Public Class Vars
            Friend Shared Values As New Dictionary(Of String, Object)
            Public Shared Property Var(ByVal name As String) As Object
                Get
                    Dim v As Object = Nothing
                    Values.TryGetValue(name, v)
                    Return v
                End Get
                Set(ByVal value As Object)
                    Values(name) = value
                End Set
            End Property
        End Class

        Public Class Functions
            Public Shared Function Execute(ByVal name As String, ByVal ParamArray Args() As Object) As Object
                Try
                    Return Code(name).Invoke(Nothing, New Object() {Args})
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
            End Function
        End Class

        Public Class FileSys
            Public Shared Function FileExists(ByVal file As String) As Boolean
                Return IO.File.Exists(file)
            End Function
        End Class
    End Class

    Public Class RibbonMenu
        Public Class StatusBar
            Public Shared Property Message1 As String
                Get
                    Return Host.Status.Text
                End Get
                Set(ByVal value As String)
                    Host.Status.Text = value
                End Set
            End Property
        End Class
    End Class

    Public Class Rand
        ' Up to 32 random letters and digits.
        Public Shared Function NextString(ByVal length As Integer) As String
            ' Only the digits 0-9 and the letters a-f can occur, because they come from a GUID's
            ' hex form, and a length over 32 makes Substring throw; the host program's method has
            ' no 32-character limit.
            Return Guid.NewGuid().ToString("N").Substring(0, length)
        End Function
    End Class

    ' Opens a file or web address with the system's opener.
    Public Class Process
        Public File As String
        Public Sub Start()
            ' This always runs xdg-open, so it only works where that command exists, unlike the
            ' host program, which opens the file through the Windows shell with the program
            ' associated with it.
            System.Diagnostics.Process.Start("xdg-open", """" & File.Replace("\", "/") & """")
        End Sub
    End Class

    Public Class Connections
        Inherits Dictionary(Of String, String)
        Public Function Contains(ByVal name As String) As Boolean
            Return ContainsKey(name)
        End Function
        Public Sub Delete(ByVal name As String)
            Remove(name)
        End Sub
        Public Function TryConnect(ByVal name As String) As Boolean
            Try
                Me(name).GetTableNames()
                Return True
            Catch
                Return False
            End Try
        End Function
        Default Public Shadows ReadOnly Property Item(ByVal name As String) As Connection
            Get
                Return New Connection With {.ConnectionString = MyBase.Item(name)}
            End Get
        End Property
    End Class

    Public Class Connection
        Public ConnectionString As String
        Public Function GetTableNames() As List(Of String)
            ' Mono has no OLE DB: a connection made there ends the process when it is finalized.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New PlatformNotSupportedException("OLE DB")
            Using c As New OleDb.OleDbConnection(ConnectionString)
                c.Open()
                Return c.GetSchema("Tables").Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r("TABLE_NAME"))).ToList()
            End Using
        End Function
    End Class

    Public Class ControlEventArgs
        Public Sender As Object, Form As WinForm.Form
    End Class

    Public Class FormEventArgs
        Inherits ControlEventArgs
    End Class

    Public Class StripItemEventArgs
        Inherits ControlEventArgs
        Public ReadOnly Property StripItem As ToolStripItem
            Get
                Return Sender
            End Get
        End Property
    End Class

    Public Class Syscmd
        Private Shared Sub ShowTool(ByVal title As String, ByVal c As Control)
            Dim f As New System.Windows.Forms.Form With {.Text = title}
            c.Dock = DockStyle.Fill
            f.Controls.Add(c)
            f.Show()
        End Sub

        Public Class Table
            Public Shared Sub ModifyProperty()
                ShowTool("Table", New PropertyGrid With {.SelectedObject = Host.Grid})
            End Sub
            Public Shared Sub ModiStructure()
                ShowTool("Structure", New DataGridView With {.DataSource = Host.CurrentTable.DataTable.DataCols.Cast(Of DataColumn).Select(Function(c) New With {c.ColumnName, .DataType = c.DataType.Name}).ToList()})
            End Sub
            Public Shared Sub AddDataTable()
                Dim name As Object = ""
                If Host.InputValue(name, "AddDataTable", "Name:") Then Host.Add(New Foxtable.DataTable(name, New XElement("Table")))
            End Sub
            Public Shared Sub Rename()
                Dim t = Host.CurrentTable, name As Object = t.Name
                If Not Host.InputValue(name, "Rename", "Name:") Then Return
                Host.DataTables.Remove(t.DataTable)
                Host.Tables.Remove(t)
                t.DataTable.Inner.TableName = name
                Host.Add(t.DataTable)
                Host.MainTable = t
            End Sub
        End Class

        Public Class Column
            Public Shared Sub ModifyProperty()
                ShowTool("Column", New PropertyGrid With {.SelectedObject = If(Host.Grid.CurrentCell?.OwningColumn, Host.Grid.Columns(0))})
            End Sub
        End Class

        Public Class Project
            Public Shared Sub CommandWindow()
                ' The box only takes text and runs nothing, unlike the host program's command
                ' window, which executes the code typed into it.
                ShowTool("Command", New TextBox With {.Multiline = True})
            End Sub
            Public Shared Sub Compact()
                ' This only rewrites each table's store from its saved rows, whereas the host
                ' program's command compacts the project's database file.
                For Each d In Host.DataTables
                    d.Write()
                Next
            End Sub
        End Class
    End Class
End Namespace
