' Stand-in for the host program's forms and controls: a form is built from its element in the
' project file each time it is opened while closed, with its bindings and event handlers.
Namespace Foxtable.WinForm

    Public Class Form
        Private ReadOnly Def As XElement
        Public Window As System.Windows.Forms.Form

        Public Sub New(ByVal def As XElement)
            Me.Def = def
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Def.@Name
            End Get
        End Property

        Private Sub Build()
            If Window IsNot Nothing Then Return
            Window = New System.Windows.Forms.Form
            Apply(Window, Def)
            AddHandler Window.FormClosed, Sub() Window = Nothing
        End Sub

        Public Sub Open()
            Build()
            If Def.@Modal = "True" Then Window.ShowDialog() Else Window.Show()
        End Sub

        Public Sub Open(ByVal x As Integer, ByVal y As Integer)
            Build()
            Dim a = Screen.PrimaryScreen.WorkingArea
            Window.StartPosition = FormStartPosition.Manual
            Window.Location = New Point(Math.Max(a.Left, Math.Min(x, a.Right - Window.Width)), Math.Max(a.Top, Math.Min(y, a.Bottom - Window.Height)))
            Open()
        End Sub

        Public Sub Show()
            Build()
            Window.Show()
        End Sub

        Public Sub Close()
            Window.Close()
        End Sub

        Public Property Text As String
            Get
                Return Window.Text
            End Get
            Set(ByVal value As String)
                Window.Text = value
            End Set
        End Property

        Public Function Controls(ByVal name As String) As Object
            Return Window.Controls.Find(name, True).FirstOrDefault()
        End Function

        Public Function Strips(ByVal name As String) As ToolStrip
            Return Controls(name)
        End Function

        ' Attributes: Binding binds, an event's name hooks that handler, any other sets a property.
        ' Children go into the control (a split container's panels, a strip's items) in order.
        Private Sub Apply(ByVal c As Object, ByVal e As XElement)
            For Each a In e.Attributes
                Dim n = a.Name.LocalName
                Dim ev = c.GetType().GetEvent(n), p = c.GetType().GetProperty(n)
                If n = "Binding" AndAlso TypeOf c Is Table Then
                    c.Table = Host.Tables(a.Value)
                ElseIf n = "Binding" Then
                    ' The box shows the current row's value; an edit is written to the row at once.
                    Dim b = a.Value.Split("."c), t = Host.Tables(b(0))
                    c.DataBindings.Add("Text", t.Binding, b(1), False, DataSourceUpdateMode.Never)
                    AddHandler CType(c, Control).TextChanged, Sub(s, x) If t.Current IsNot Nothing AndAlso t.Current(b(1)) & "" <> s.Text Then t.Current(b(1)) = s.Text
                ElseIf ev IsNot Nothing Then
                    ev.AddEventHandler(c, [Delegate].CreateDelegate(ev.EventHandlerType, New Hook(Host.Code(a.Value), Me), GetType(Hook).GetMethod("Fire")))
                ElseIf p IsNot Nothing AndAlso p.CanWrite Then
                    p.SetValue(c, TypeDescriptor.GetConverter(p.PropertyType).ConvertFromInvariantString(a.Value))
                End If
            Next
            Dim i = 0
            For Each x In e.Elements
                Dim n = x.Name.LocalName
                Dim child = Activator.CreateInstance(If(GetType(Form).Assembly.GetType("Foxtable.WinForm." & n), GetType(Control).Assembly.GetType("System.Windows.Forms." & n)))
                If TypeOf child Is ButtonBase Then child.AutoSize = True
                Apply(child, x)
                If TypeOf c Is ToolStrip Then
                    c.Items.Add(child)
                ElseIf TypeOf c Is SplitContainer Then
                    CallByName(c, "Panel" & (i + 1), CallType.Get).Controls.Add(child)
                Else
                    c.Controls.Add(child)
                End If
                i += 1
            Next
        End Sub
    End Class

    ' Runs a handler of the program for an event; an error is printed and shown in the status bar.
    Friend Class Hook
        Private ReadOnly Method As MethodInfo, Form As Form
        Public Sub New(ByVal method As MethodInfo, ByVal form As Form)
            Me.Method = method
            Me.Form = form
        End Sub
        Public Sub Fire(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim a As ControlEventArgs = Activator.CreateInstance(Method.GetParameters()(0).ParameterType)
                a.Sender = sender
                a.Form = Form
                Method.Invoke(Nothing, {a})
            Catch ex As Exception
                ' Nothing here interrupts the user, unlike the host program, which shows an error
                ' from event code in a dialog.
                Dim cause = If(ex.InnerException, ex)
                Console.Error.WriteLine(cause)
                RibbonMenu.StatusBar.Message1 = cause.Message
            End Try
        End Sub
    End Class

    Public Class TextBox
        Inherits System.Windows.Forms.TextBox
        ' Raised when an edited value is committed: on leaving the box, or when Value is set.
        Public Event ValueChanged As EventHandler
        Private Entered As String
        Public Property Value As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            Entered = Text
        End Sub
        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            If Text <> Entered Then RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox
        Public Event ValueChanged As EventHandler
        Public WriteOnly Property ComboList As String
            Set(ByVal value As String)
                Items.Clear()
                Items.AddRange(value.Split("|"c))
            End Set
        End Property
        Public ReadOnly Property Value As String
            Get
                Return Text
            End Get
        End Property
        Public Shadows ReadOnly Property SelectedValue As Object
            Get
                Return SelectedItem
            End Get
        End Property
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

    Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox
        Public Event ValueChanged As EventHandler
        Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
            MyBase.OnCheckedChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

    Public Class TabControl
        Inherits System.Windows.Forms.TabControl
        ' False hides the tab headers; pages then change through SelectedIndex alone.
        Public Property ShowTabs As Boolean
            Get
                Return SizeMode <> TabSizeMode.Fixed
            End Get
            Set(ByVal value As Boolean)
                Appearance = If(value, TabAppearance.Normal, TabAppearance.FlatButtons)
                ItemSize = If(value, New Size(60, 20), New Size(0, 1))
                SizeMode = If(value, TabSizeMode.Normal, TabSizeMode.Fixed)
            End Set
        End Property
    End Class

    Public Class Table
        Inherits DataGridView
        Private View As Foxtable.Table
        Public Sub New()
            AddHandler DataError, Sub(s, e) e.ThrowException = False
            AllowUserToAddRows = False
            Table = New Foxtable.Table(Nothing)
        End Sub
        Public Property Table As Foxtable.Table
            Get
                Return View
            End Get
            Set(ByVal value As Foxtable.Table)
                View = value
                value.Grids.Add(Me)
                DataSource = value.Binding
            End Set
        End Property
        Friend Sub ShowCombos()
            For Each kv In View.Combos
                Dim old = Columns(kv.Key)
                If old Is Nothing Then Continue For
                Dim c = TryCast(old, DataGridViewComboBoxColumn)
                If c Is Nothing Then
                    c = New DataGridViewComboBoxColumn With {.Name = old.Name, .DataPropertyName = old.DataPropertyName, .HeaderText = old.HeaderText}
                    Columns.Insert(old.Index, c)
                    Columns.Remove(old)
                End If
                c.Items.Clear()
                c.Items.AddRange(kv.Value.Split("|"c))
            Next
        End Sub
    End Class

    Public Class Button
        Inherits System.Windows.Forms.Button
    End Class

    Public Class Panel
        Inherits System.Windows.Forms.Panel
    End Class
End Namespace
