' Event handlers for the forms and menus of a Foxtable project that keeps 流马 templates as rows of
' Sys_TemplateParameters, each linked by LMIdentify to cell-position rows edited in the
' tblPosition grid. Handlers on different forms pass state through Host.Vars. LM_Current_Identify
' is set by the main menu before LiumaEdit or CreateReports opens, and is read when those forms
' are shown; 0 means create mode. Var_CellButton_DataSource_Value is cleared before the DataSource
' form opens and filled by that form's OK buttons, and Var_CheckText_Cn names the check column
' that CreateReports_Shown adds. Stored file paths go through getAppPath with flag 0 when a picked
' file is saved and flag 1 before a stored path is used. Option Compare Text makes string =, InStr
' and Select Case comparisons ignore case.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub 打开(ByVal e As Foxtable.ControlEventArgs)
        'MainTable=Tables[e.Sender.Text] 将捕获按钮控件上的文字, 并设置为该执行表达式的主表
        Host.MainTable=Host.Tables(e.Sender.Text)
    End Sub

    Public Sub 隐藏工具栏(ByVal e As Foxtable.ControlEventArgs)
        Host.QAT.Visible=False
        Host.TableCaptionVisible=False
    End Sub

    Public Sub 创建桌面快捷方式(ByVal e As Foxtable.ControlEventArgs)
        ' Only FileName and DeskPath are typed, both as String; objShell and oShortcut are Object,
        ' so every member call on them below is late-bound to the WScript.Shell COM object.
        Dim FileName,DeskPath As String,objShell,oShortcut
        FileName="流马.lnk"
        DeskPath=System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
        objShell=CreateObject("WScript.Shell")
        ' GetFolderPath returns the desktop folder without a trailing separator, so the backslash
        ' is added before the link name.
        FileName=DeskPath & "\" & FileName
        oShortcut=objShell.CreateShortcut(FileName)
        '目标文件或者数据库文件
        If Host.FileSys.FileExists(Host.ApplicationPath & "Liuma.exe") then
            oShortcut.TargetPath= Host.ApplicationPath & "Liuma.exe"
        Else
            oShortcut.TargetPath= Host.ApplicationPath & "Liuma-project.exe"
        End If
        ' The ",0" suffix picks the first icon in the .ico file. ProjectPath is joined to the file
        ' name directly, like ApplicationPath.
        oShortcut.IconLocation=Host.ProjectPath & "horse64.ico,0"
        oShortcut.WorkingDirectory=Host.ApplicationPath
        '清单设置启动目录
        oShortcut.Save()
        '清单保存快捷方式
        oShortcut=Nothing
        objShell = Nothing
        MessageBox.Show("已创建桌面快捷方式.","流马")
    End Sub

    Public Sub 编辑外观(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Table.ModifyProperty()
    End Sub

    Public Sub 按钮_退窗_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Opens the command window first and then closes the form whose button raised the event.
    ''' </summary>
    Public Sub 控制台(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Project.CommandWindow()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Shows the description of the chosen display model in the status bar.
    ''' </summary>
    Public Sub cboxModel_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim 主题风格描述 As String=""
        ' Find with an empty sort and index 0 takes the first row whose pa_type is Model and whose
        ' pa_value equals the selected value. Such a row must exist, because its pa_remark is read
        ' with no Nothing check.
        Dim Row As DataRow=Host.DataTables("sys_Paramters").Find("pa_type = 'Model' And pa_value = '" & e.Sender.Value & "'","",0)
        主题风格描述=Row("pa_remark")
        e.Form.Strips("stStatusBar").Items("lblInfo1").Text=主题风格描述
    End Sub

    ''' <summary>
    ''' The tree is built by the shared LiumaTree function from these event args, and only then is
    ''' Sys_TemplateParameters reloaded.
    ''' </summary>
    Public Sub 设置树(ByVal e As Foxtable.ControlEventArgs)
        Host.Functions.Execute("LiumaTree",e)
        Dim dt As DataTable
        dt=Host.DataTables("Sys_TemplateParameters")
        dt.Load(True)
    End Sub

    Public Sub 关闭_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub 设计表结构(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Table.ModiStructure()
    End Sub

    Public Sub btnOpenPathReport_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim fd As New FolderBrowserDialog
        If fd.ShowDialog = DialogResult.OK Then
            ' The backslash is appended so that later code can join a file name straight onto the
            ' chosen folder.
            e.Form.Controls("txtRptPath").text=fd.SelectedPath & "\"
        End If
    End Sub

    ''' <summary>
    ''' Refills ComboBox1 with the name of every table in the project, then selects the current
    ''' table's name so the list opens on it.
    ''' </summary>
    Public Sub 窗体_Load(ByVal e As Foxtable.FormEventArgs)
        Dim cbTablesData as Foxtable.WinForm.ComboBox
        cbTablesData = e.Form.Controls("ComboBox1")
        cbTablesData.Items.Clear()
        For Each tbl As Foxtable.Table In Host.Tables
            cbTablesData.Items.Add(tbl.Name)
        Next
        cbTablesData.Text = Host.CurrentTable.Name

    End Sub

    ''' <summary>
    ''' Fills TreeView1 through the PdfTree function, then applies the shared control and strip
    ''' styles.
    ''' </summary>
    Public Sub 窗体_加载完成(ByVal e As Foxtable.FormEventArgs)
        Host.Functions.Execute("PdfTree",e.Form.Controls("TreeView1"))

        Host.Functions.Execute("SetControlStyle",e.Form)
        Host.Functions.Execute("SetFormStripsStyle",e.Form)
        Dim Tab As Foxtable.WinForm.TabControl=e.Form.Controls("TabControl1")
        ' With the tab headers hidden, pages change only through code that sets SelectedIndex,
        ' such as btnNext_Click, btnPrev_Click and the mnuAbout menu item.
        Tab.ShowTabs =False
    End Sub

    Public Sub btnCancel_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Steps back through a three-page wizard (indexes 0 to 2). Together with btnNext_Click, it
    ''' keeps btnPrev disabled exactly when page 0 is showing, provided nothing else changes the
    ''' page.
    ''' </summary>
    Public Sub btnPrev_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim tabCreate As Foxtable.WinForm.TabControl
        Dim btnPrev as Foxtable.WinForm.Button
        tabCreate = e.Form.Controls("TabControl1")  
        btnPrev = e.Form.Controls("btnPrev")
        Select tabCreate.SelectedIndex
            ' From page 1 the wizard returns to page 0, the first page, so Prev is switched off.
            ' On page 0 no case matches and nothing happens.
            Case 1
                tabCreate.SelectedIndex =0
                btnPrev.Enabled =false
            Case 2
                tabCreate.SelectedIndex =1
        End Select
    End Sub

    Public Sub btnDataSource_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Cleared first so that a value left over from an earlier pick is not read as the new one.
        ' btnOk_Click or btnChooseDataSourceDone_Click on the DataSource form writes the new
        ' value.
        Host.Vars.Var("Var_CellButton_DataSource_Value")=""
        Host.Forms("DataSource").Open
        If Host.Vars.Var("Var_CellButton_DataSource_Value") = "" Then
            '取消了,什么也不做
        End If
        ' Reuses btnLoadDataFields_Click on this form to rebuild the FieldName choices from the
        ' data-source text boxes. This runs whatever the DataSource form returned.
        Dim btnImport as Foxtable.WinForm.Button
        btnImport=e.Form.Controls("btnLoadDataFields")
        btnImport.PerformClick()
    End Sub

    ''' <summary>
    ''' Flips the check value of every row in tblData, so checked rows become unchecked and
    ''' unchecked rows become checked. The column name comes from Var_CheckText_Cn, which
    ''' CreateReports_Shown sets.
    ''' </summary>
    Public Sub btnCheckAll_Click(ByVal e As Foxtable.ControlEventArgs)
        Try
            Dim tblData as Foxtable.WinForm.Table
            tblData = e.Form.Controls("tblData")
            Dim r as Foxtable.Row
            For Each r in tblData.Table.Rows
                ' Any exception in this loop, for example when Var_CheckText_Cn was never set, is
                ' caught and ends the loop with no message.
                r.Item(Host.Vars.Var("Var_CheckText_Cn")) = NOT r.Item(Host.Vars.Var("Var_CheckText_Cn"))
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the shared control style and hides the tab headers when the form opens, the same
    ''' steps as 窗体_加载完成 without the PDF tree.
    ''' </summary>
    Public Sub 窗体_打开(ByVal e As Foxtable.FormEventArgs)
        Host.Functions.Execute("SetControlStyle",e.Form)
        Dim Tab As Foxtable.WinForm.TabControl=e.Form.Controls("TabControl1")
        Tab.ShowTabs =False
    End Sub

    Public Sub 增加数据表_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Table.AddDataTable()
    End Sub

    ''' <summary>
    ''' Starting a Process with a web address as its file hands the address to the system's default
    ''' handler.
    ''' </summary>
    Public Sub 访问官网(ByVal e As Foxtable.ControlEventArgs)
        Dim 官网网址 As String="https://www.vendor.example/download/download4.html"
        Dim objProc As Foxtable.Process
        objProc = New Foxtable.Process()
        objProc.File=官网网址
        objProc.Start()
    End Sub

    ''' <summary>
    ''' Stamps one template id onto every position row in the grid, which links those rows to that
    ''' template.
    ''' </summary>
    Public Sub btnApplyIdentify_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim LiumaIdentify As Integer
        ' Val reads the leading number from the text, so "12abc" gives 12. Empty or non-numeric
        ' text gives 0, which selects the fallback below.
        LiumaIdentify=Val(e.Form.Controls("txtIdentify").text)
        Dim tblPosition As Foxtable.Table
        If LiumaIdentify = 0 Then
            ' Falls back to the current Sys_TemplateParameters row's _Identify and writes it back
            ' to the text box. For example, with an empty box and a current row whose _Identify is
            ' 7, every row gets 7 and the box shows 7.
            LiumaIdentify=Host.Tables("Sys_TemplateParameters").Current("_Identify")
            e.Form.Controls("txtIdentify").text=LiumaIdentify
        End If
        tblPosition=e.Form.Controls("tblPosition").Table
        ' StopRedraw and ResumeRedraw are paired so the grid repaints once after the loop instead
        ' of once for each row.
        tblPosition.StopRedraw
        Dim r as Foxtable.Row
        For Each r in tblPosition.Rows
            r("LMIdentify")=LiumaIdentify
        Next
        tblPosition.ResumeRedraw
    End Sub

    ''' <summary>
    ''' Keeps the folder text ending in a backslash. "D:\out" becomes "D:\out\", and an empty value
    ''' becomes "\".
    ''' </summary>
    Public Sub txtIdFilePath_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim f As String=e.Sender.Value
        ' Setting Value inside its own ValueChanged raises the event again. The second pass finds
        ' the trailing backslash and stops.
        If Not f.EndsWith("\") Then
            e.Sender.Value=e.Sender.Value & "\"
        End If   
    End Sub

    ''' <summary>
    ''' Dispatches every item of the main form's left menu by item name. Any exception in any case
    ''' ends at the Catch, which shows the error message in the ribbon status bar.
    ''' </summary>
    Public Sub mnuStripLeft_Click(ByVal e as Foxtable.StripItemEventArgs)
        Try
            Dim tblTemplateParameters As Table
            tblTemplateParameters = Host.Tables("Sys_TemplateParameters")
            Dim tblTemplate as Foxtable.Table
            tblTemplate = e.Form.Controls("tblTemplate").Table
            Dim CommandName As String = e.StripItem.Name
            Select Case CommandName
                Case "mnuCreateLiuma"
                    ' Id 0 tells LiumaEdit_Shown to start in create mode. It also makes mnuReport
                    ' refuse to run until a saved template is chosen again.
                    Host.Vars.Var("LM_Current_Identify") = 0                            
                    Host.Forms("LiumaEdit").Show()
                    '其它处理过程
                Case "mnuEditLiuma"
                    
                    If tblTemplate.rows.count < 1 Then
                        RibbonMenu.StatusBar.Message1 = "无记录或出错,无法操作."
                        Exit Sub
                    End If
                    ' Both the id and the data source come from the selected grid row.
                    ' LiumaEdit_Shown reads them as LM_Current_Identify and LM_Current_DataSource.
                    Dim LiumaIdentify As Integer= tblTemplate.Current("_Identify")
                    Host.Vars.Var("LM_Current_Identify")= tblTemplate.Current("_Identify")
                    Host.Vars.Var("LM_Current_DataSource") = tblTemplate.current("DataSource")
                    Dim I as Integer
                    ' A linear scan moves Sys_TemplateParameters to the row with the same
                    ' _Identify, so code that uses its Current row works on the chosen template.
                    ' That code includes btnOpenFileTemplate_Click and cmbInputFile_Click. For
                    ' example, with ids 3, 5, 9 and a chosen 5, Position becomes 1. With no match,
                    ' Position stays where it was.
                    For I = 0 to (tblTemplateParameters.Rows.Count - 1)
                        If tblTemplateParameters.Rows(I)("_Identify") = LiumaIdentify Then
                            tblTemplateParameters.Position = I
                            Exit For
                        End If
                    Next
                    Host.Forms("LiumaEdit").Show()
                Case "mnuDeleteLiuma"
                    
                    If tblTemplate.rows.count < 1 Then
                        RibbonMenu.StatusBar.Message1 = "无记录或出错,无法操作."
                        Exit Sub
                    End If
                    ' Deletion runs only after a Yes answer, and it is done by the shared
                    ' deleteLiuma function with the selected row's _Identify.
                    Dim Result As DialogResult=MessageBox.Show("确定删除【" & tblTemplate.current("LMName") & "】吗?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Exclamation)
                    If Result=DialogResult.Yes Then
                        Host.Functions.Execute("deleteLiuma",tblTemplate.Current("_Identify"))
                    End If   
                Case "mnuCompact"
                    RibbonMenu.StatusBar.Message1 = "优化系统中..."
                    Syscmd.Project.Compact()
                    RibbonMenu.StatusBar.Message1 = "优化完成."
                ' Clears the position rows and the template rows after a Yes answer, then clicks
                ' btnRefresh so the form redraws from the emptied tables.
                Case "mnuInit"
                    Dim Result As DialogResult=MessageBox.Show("确定初始化数据吗 ? 这将清除全部用户数据 !","流马",MessageBoxButtons.YesNo,MessageBoxIcon.Exclamation)
                    If Result=DialogResult.Yes Then
                        Host.DataTables("Sys_CellPosition").DataRows.Clear(True)
                        Host.DataTables("Sys_TemplateParameters").DataRows.Clear(True)
                        Dim btnRefresh as Foxtable.WinForm.Button
                        btnRefresh = e.Form.Controls("btnRefresh")
                        btnRefresh.PerformClick()
                    End If
                Case "mnuImport"
                    
                    ' Import and export both require checkOfficeComponentsExist to return True.
                    ' Otherwise the user sees a message and the handler returns.
                    If  Host.Functions.Execute("checkOfficeComponentsExist") Then
                        Host.Functions.Execute("LiumaImport")
                    Else
                        MessageBox.Show("您的系统未安装Office环境,无法继续!")
                        Return
                    End If
                Case "mnuExport"
                    
                    If tblTemplate.rows.count < 1 Then
                        RibbonMenu.StatusBar.Message1 = "无记录或出错,无法操作."
                        Exit Sub
                    End If
                    
                    If  Host.Functions.Execute("checkOfficeComponentsExist") Then
                        Dim LiumaId As Integer = tblTemplate.Current("_Identify")
                        Host.Functions.Execute("LiumaExport",LiumaId)
                    Else
                        MessageBox.Show("您的系统未安装Office环境,无法继续!")
                        Return
                    End If

                Case "mnuSetting"
                    Host.Forms("Setting").Open(Integer.MaxValue,Integer.MaxValue)
                    Host.Vars.Var("Setting_TabIndex") = 0
                Case "mnuReport"
                    ' Two guards must pass: an id must have been set by mnuEditLiuma or by the
                    ' LiumaEdit report item, and the list must not be empty. CreateReports_Shown
                    ' looks its template up by that id.
                    If Host.Vars.Var("LM_Current_Identify") = 0 Then
                        RibbonMenu.StatusBar.Message1 = "请先在列表中选择要生成的【流马】(数据记录)."
                        Exit Sub
                    End If
                    If tblTemplate.rows.count < 1 Then
                        RibbonMenu.StatusBar.Message1 = "无记录或出错,无法操作."
                        Exit Sub
                    End If 
                    Host.Forms("CreateReports").Open()
                    '输出到报表文件,如free/无需编号的一对一报表
                Case "mnuAbout"
                    Dim TabControl1 as Foxtable.WinForm.TabControl
                    TabControl1 = e.Form.Controls("TabControl1")
                    ' Page 3 is the same page that lblTabLiumaTemplates_Click selects on the
                    ' LiumaMain form.
                    TabControl1.SelectedIndex = 3
            End Select
        Catch ex As Exception
            ' The exception message is appended after the "::" separator.
            RibbonMenu.StatusBar.Message1 = "出错,操作失败. :: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Shows fixed release notes in an information box, one entry per line joined with Vbcrlf.
    ''' </summary>
    Public Sub 按钮版本记录_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim version As String = "1.0.6 增加流马配置信息的导入导出功能.(2022.12.31)" & Vbcrlf & _
        "1.0.5 一些bug和小改进.(2022.12.25)" & Vbcrlf & _
        "1.0.4 支持[自定义字段]报表文件名功能.(2022.12.24)" & Vbcrlf & _
        "1.0.3 改进算法,增加支持Word(doc,docx,docm)格式.(2022.12.08)" & Vbcrlf & _
        "1.0.2 一些改进和错误修正,并发布首个预览版.(2022.11.25)" & Vbcrlf & _
        "1.0.1 完成可按需求自动化生成多Excel文件(*.xls/xlsx/xlsm)功能,包括图片加载." & Vbcrlf
        MessageBox.Show (version, "流马 - 数据自动化处理专家", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Stores the centre splitter position as soon as it moves.
    ''' </summary>
    Public Sub MainTree_SplitterMove(ByVal e As Foxtable.ControlEventArgs)
        'SplitterDistance_main_center
        Dim paramRow as DataRow
        paramRow = Host.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_center'")
        ' The position is written and saved only when a sys_Paramters row of type
        ' SplitterDistance_main_center already exists. This handler never creates that row.
        if not paramRow is Nothing then
            paramRow("pa_value") = e.Sender.SplitterDistance
            paramRow.save
        end if
    End Sub

    ''' <summary>
    ''' Sets every row's check column to the sender's Checked state, unlike btnCheckAll_Click, which
    ''' flips each row. Errors are caught and dropped in the same way.
    ''' </summary>
    Public Sub chklstSelectQuest_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Try
            Dim tblData as Foxtable.WinForm.Table
            tblData = e.Form.Controls("tblData")
            Dim r as Foxtable.Row
            For Each r in tblData.Table.Rows
                r.Item(Host.Vars.Var("Var_CheckText_Cn")) = e.Sender.Checked
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works like cboxModel_ValueChanged but looks up rows of type PictureModel, so a matching row
    ''' must exist.
    ''' </summary>
    Public Sub cbxPicModel_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim 主题风格描述 As String=""
        Dim Row As DataRow=Host.DataTables("sys_Paramters").Find("pa_type = 'PictureModel' And pa_value = '" & e.Sender.Value & "'","",0)
        主题风格描述=Row("pa_remark")
        e.Form.Strips("stStatusBar").Items("lblInfo1").Text=主题风格描述
    End Sub

    Public Sub 重命名(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Table.Rename()
    End Sub

    ''' <summary>
    ''' Resolves the data-source path and table text with getAppPath flag 1. btnDataSource_Click and
    ''' LiumaEdit_Shown both run this through PerformClick.
    ''' </summary>
    Public Sub btnLoadDataFields_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim 数据源 As String=e.Form.Controls("txtDataSource").text
        Dim 数据表 As String=e.Form.Controls("txtDataSourceTable").text
        '处理变量
        数据源=Host.Functions.Execute("getAppPath",{数据源,1})
        数据表=Host.Functions.Execute("getAppPath",{数据表,1})

        '加载数据表信息
        Dim tblPosition As Foxtable.WinForm.Table
        tblPosition=e.Form.Controls("tblPosition")
        
        ' The field names returned by getDataSourceFields become the choice list of the FieldName
        ' column, so each position row picks its field from the current data source.
        tblPosition.Table.Cols("FieldName").comboList=Host.Functions.Execute("getDataSourceFields",{数据源,数据表})
        '根据数据源加载数据字段队列
    End Sub

    ''' <summary>
    ''' Lets the user pick a data file and stores its relative path (getAppPath flag 0) in the
    ''' current template's DataSource. It then lists the file's sheets or tables in ComboBox1.
    ''' </summary>
    Public Sub cmbInputFile_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim fdTplFile As New OpenFileDialog
        fdTplFile.Filter = "数据文件(暂时只支持Excel)|*.xls;*.xlsx"
        Dim cbTables as Foxtable.WinForm.ComboBox
        cbTables=e.Form.Controls("ComboBox1")
        ' The extension tests below use String.EndsWith, which is case-sensitive whatever Option
        ' Compare Text says. A name ending in ".XLSX" matches no branch and leaves the list
        ' unchanged.
        If fdTplFile.ShowDialog=DialogResult.OK Then
            Dim tbls as string
            Dim f As String=fdTplFile.FileName
            Dim fullpath as string = f
            Dim tblTemplateParameters As Table
            tblTemplateParameters = Host.Tables("Sys_TemplateParameters")
            f=Host.Functions.Execute("getAppPath",{f,0})
            tblTemplateParameters.current("DataSource")=f
            If fullpath.EndsWith(".xls") or fullpath.EndsWith(".xlsx") Then
                Dim xlsBook AS new Foxtable.XLS.Book(fullpath)
                Dim xlsIN As Foxtable.XLS.Sheet
                
                For each xlsIN in xlsBook.Sheets
                    ' Each name is put in front of the string, so the list comes out reversed with
                    ' a trailing bar. For sheets A then B: "A|", then "B|A|", which Left trims to
                    ' "B|A".
                    tbls = xlsIN.Name & "|" & tbls
                Next
                tbls = Left(tbls,Len(tbls)-1)
                cbTables.ComboList = tbls
            ElseIf fullpath.EndsWith(".mdb") or fullpath.EndsWith(".accdb")  Then
                ' Access files also show the user and password panel, and the provider is chosen
                ' by extension: Jet 4.0 for .mdb and ACE 12.0 for .accdb.
                Dim pnlAccessConn as Foxtable.WinForm.Panel
                pnlAccessConn = e.Form.Controls("pnlAccessUsrPwd")
                pnlAccessConn.Visible = true
                Dim strConnectionName,strConnection as string
                strConnectionName="AccessConnTest"
                If fullpath.EndsWith(".mdb") Then
                    strConnection="Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fullpath & ";Persist Security Info=False"
                Else
                    strConnection="Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fullpath & ";Persist Security Info=False"
                End If
                MessageBox.Show(strConnection)
                '连接测试
                If Host.Connections.Contains(strConnectionName) Then
                    ' Any earlier connection with the fixed name AccessConnTest is deleted first,
                    ' so choosing another database replaces the test connection instead of adding
                    ' a second one.
                    Host.Connections.Delete(strConnectionName)
                End If
                Host.Connections.Add(strConnectionName,strConnection)

                If Host.Connections.TryConnect(strConnectionName)=False Then
                    MessageBox.Show("数据源无法连通! 尝试填入用户和密码,重试看看.")
                Else
                
                    ' Table names are joined with the same reversed, bar-trimmed scheme as the
                    ' sheet names.
                    Dim arrNames as List(Of String)= Host.Connections(strConnectionName).GetTableNames()
                    MessageBox.Show(arrNames.Count)
                    For each strTableName as String in arrNames
                        tbls = strTableName & "|" & tbls
                    Next
                    MessageBox.Show(tbls)
                    tbls = Left(tbls,Len(tbls)-1)
                    cbTables.comboList=tbls
                End If
            ElseIf fullpath.EndsWith(".txt") or fullpath.EndsWith(".csv") Then
                '显示是否csv编码的选项
                Dim chkCsv as Foxtable.WinForm.CheckBox
                ' Text and CSV files only show the CSV option, and the table list is left as it
                ' was.
                chkCsv= e.Form.Controls("chkCsv")
                chkCsv.Visible =true
            End If
        End If
    End Sub

    Public Sub btnOpenPathImage_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim fd As New FolderBrowserDialog
        If fd.ShowDialog = DialogResult.OK Then
            e.Form.Controls("txtPicPath").text=fd.SelectedPath & "\"
        End If
    End Sub

    ''' <summary>
    ''' Switches the LiumaMain form's hidden-header tab control to page 3, the same page as the
    ''' mnuAbout menu item.
    ''' </summary>
    Public Sub lblTabLiumaTemplates_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim MainTabs as Foxtable.WinForm.TabControl
        MainTabs = Host.Forms("LiumaMain").Controls("TabControl1")
        MainTabs.SelectedIndex = 3
    End Sub

    Public Sub btnEncodeHide_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.Visible =false
    End Sub

    Public Sub btnEncodeShowSystable_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim btnDevOpen as Foxtable.WinForm.Button
        btnDevOpen = e.Form.Controls("btnDevOpen")
        btnDevOpen.Visible =True
    End Sub

    ''' <summary>
    ''' The filter offers Excel, Word and PowerPoint templates, including the macro formats.
    ''' </summary>
    Public Sub btnOpenFileTemplate_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim fdTplFile As New OpenFileDialog
        fdTplFile.Filter = "Excel文件|*.xls;*.xlsx;*.xlsm|Word文件|*.doc;*.docx;*.docm|PowerPoint文件|*.ppt;*.pptx;*.pptm"
        If fdTplFile.ShowDialog=DialogResult.OK Then
            Dim f As String=fdTplFile.FileName
            '形成相对路径
            f=Host.Functions.Execute("getAppPath",{f,0})
            Dim tblTemplateParameters As Table
            tblTemplateParameters = Host.Tables("Sys_TemplateParameters")
            ' The path is written to the current row of Sys_TemplateParameters, which is the row
            ' that mnuEditLiuma positioned or that create mode added.
            tblTemplateParameters.current("TemplateFileName")= f
        End If
    End Sub

    ''' <summary>
    ''' OK on the DataSource form hands TextBox1's text back through the variable that
    ''' btnDataSource_Click cleared.
    ''' </summary>
    Public Sub btnOk_Click(ByVal e As Foxtable.ControlEventArgs)
        Host.Vars.Var("Var_CellButton_DataSource_Value")=e.Form.Controls("TextBox1").text
        e.Form.Close()
    End Sub

    Public Sub 窗体_GotFocus(ByVal e As Foxtable.FormEventArgs)
        Host.Functions.Execute("SetControlStyle",e.Form)
    End Sub

    Public Sub 窗体_LostFocus(ByVal e As Foxtable.FormEventArgs)
    End Sub

    ''' <summary>
    ''' A single handler serves every grid button on the form, told apart by the sender's name.
    ''' </summary>
    Public Sub btnTable_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim BtnName As String=e.Sender.name
        
        ' InStr returns 0 when "btnTable" is absent, so other senders do nothing. Because of
        ' Option Compare Text, this test and the case names below ignore case.
        If InStr(BtnName,"btnTable")>0 Then
            Dim tblPosition As Foxtable.WinForm.Table
            tblPosition = e.Form.Controls("tblPosition")
            Dim r as Foxtable.Row
            Dim cnt As Integer                
            Select BtnName
                Case "btnTableAdd"
                    r = tblPosition.Table.AddNew
                    ' Only single-row Add links the new row to the template in txtIdentify. Rows
                    ' from the other buttons get their LMIdentify when btnApplyIdentify_Click
                    ' stamps every row.
                    r("LMIdentify") = e.Form.Controls("txtIdentify").text
                Case "btnTableAddMore"
                    ' The input box starts with 5. AddNew(cnt) runs only when InputValue returns
                    ' True, and it uses the count as the user left it.
                    cnt = 5
                    If Host.InputValue(cnt, "增加行", "请输入要增加的行数:") Then
                        tblPosition.Table.AddNew(cnt)
                    End If
                Case "btnTableInsert"
                    tblPosition.Table.InsertNew
                Case "btnTableCopy"
                    ' Position -1 means the grid has no current row, so copy and delete stop with
                    ' a message.
                    If tblPosition.Table.Position = -1 Then
                        MessageBox.Show("没有记录.")
                        Exit Sub
                    End If
                    tblPosition.Table.Current.Clone
                Case "btnTableDel"
                    If tblPosition.Table.Position = -1 Then
                        MessageBox.Show("没有记录.")
                        Exit Sub
                    End If
                    tblPosition.Table.Current.Delete
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Both tip labels share this handler. Each resolves its text box's stored path to an absolute
    ''' one and opens the file with its associated program, but only if the file exists.
    ''' </summary>
    Public Sub lblFileTip_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim LableName As String=e.Sender.Name

        Select LableName
            Case "lblFileTipTemplate"
                Dim 文件名称 As string=e.Form.Controls("txtTemplateFileName").text
                文件名称=Host.Functions.Execute("getAppPath",{文件名称,1}) '拼接路径并处理为绝对路径
                If Host.FileSys.FileExists(文件名称) Then
                    Dim p As New Foxtable.Process
                    p.File=文件名称
                    p.Start()
                Else
                    MessageBox.Show("文件无法打开或文件不存在.")
                End If
            Case "lblFileTipDataSource"
                Dim 文件名称 As string=e.Form.Controls("txtDataSource").text
                文件名称=Host.Functions.Execute("getAppPath",{文件名称,1}) '拼接路径并处理为绝对路径
                If Host.FileSys.FileExists(文件名称) Then
                    Dim p As New Foxtable.Process
                    p.File=文件名称
                    p.Start()
                Else
                    MessageBox.Show("文件无法打开或文件不存在.")
                End If
        End Select
    End Sub

    Public Sub btbCreateTest_Click(ByVal e As Foxtable.ControlEventArgs)

    End Sub

    Public Sub btnOkSelIdentify_Click(ByVal e As Foxtable.ControlEventArgs)

    End Sub

    ''' <summary>
    ''' Handles the LiumaEdit form's left menu.
    ''' </summary>
    Public Sub mnuStripLeft_Item1(ByVal e as Foxtable.StripItemEventArgs)
        Dim fake as Foxtable.WinForm.Button
        ' This runs before every command, so focus leaves whatever control was being edited before
        ' any save, create or report step.
        fake = e.Form.Controls("btnFocused")
        fake.Select
        Dim tblTemplateParameters As Table
        tblTemplateParameters = Host.Tables("Sys_TemplateParameters")

        Dim tblPosition as Foxtable.Table
        tblPosition=e.Form.Controls("tblPosition").Table

        Dim CommandName As String = e.StripItem.Name
        Dim btnSycKey as Foxtable.WinForm.Button
        Select Case CommandName
            ' Create mode adds a new template row and shows id 0. The filter then limits the grid
            ' to position rows with LMIdentify 0, which are the rows not yet tied to a saved
            ' template.
            Case "mnuCreateLiuma"
                Host.Vars.Var("LM_Current_Identify") = 0                            
                tblTemplateParameters.AddNew()
                e.Form.Controls("txtIdentify").text = 0
                tblPosition.Filter = "LMIdentify = 0"
                e.Form.Text="新建..."
            ' The template table is saved first, then btnSycKey is clicked, and only then are the
            ' position rows saved. btnSycKey's click therefore runs after the template save and
            ' before the position save.
            Case "mnuSaveLiuma"
                tblTemplateParameters.DataTable.Save()
                btnSycKey = e.Form.Controls("btnSycKey")
                btnSycKey.PerformClick
                tblPosition.DataTable.save()
                e.Form.Strips("stStatusBar").Items("lblInfo1").Text="保存完毕."
            Case "mnuReport"
                ' The text is compared with the number 0, so "0", the value that create mode
                ' writes, counts as not saved.
                If e.Form.Controls("txtIdentify").text = 0 Then
                    MessageBox.Show("未保存,无法输出报表.")
                    Return
                End If
                ' Hands the id and the template name to CreateReports through shared variables.
                Host.Vars.Var("LM_Current_Identify") = e.Form.Controls("txtIdentify").text
                Host.Vars.Var("LM_Current_LMName") = e.Form.Controls("txtLMName").text
                Host.Forms("CreateReports").Open()
        End Select 
    End Sub

    Public Sub Label57_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim 官网网址 As String="https://www.vendor.example"
        Dim objProc As Foxtable.Process        
        objProc = New Foxtable.Process()
        objProc.File=官网网址
        objProc.Start()    
    End Sub

    ''' <summary>
    ''' Stores the left splitter position in the SplitterDistance_main_left row, in the same way as
    ''' MainTree_SplitterMove, and only if that row exists.
    ''' </summary>
    Public Sub HideLeft_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim RowSDLR as DataRow
        Dim tblParamters as DataTable = Host.DataTables("sys_Paramters")
        RowSDLR=tblParamters.Find("pa_type = 'SplitterDistance_main_left'")
        If not RowSDLR is Nothing then
            RowSDLR("pa_value") = e.Sender.SplitterDistance
            RowSDLR.Save
        End If
    End Sub

    Public Sub Button1_Click(ByVal e As Foxtable.ControlEventArgs)
        MessageBox.Show(Host.Tables("Sys_TemplateParameters").Current("_Identify"))
    End Sub

    ''' <summary>
    ''' Previews the chosen sheet by importing it into a new project table and showing it read-only
    ''' in Table1.
    ''' </summary>
    Public Sub btnFetchData_Click(ByVal e As Foxtable.ControlEventArgs)
        Try
            e.Form.Controls("lblInfo").Text = "预览数据,加载中..."
            ' DoEvents lets the label repaint with the loading text before the import blocks the
            ' UI thread.
            System.Windows.Forms.Application.DoEvents()
            ' A random 12-character suffix gives each preview its own table name, so a second
            ' preview does not clash with the first.
            Dim tempTableName as string = "TempTables_" & Rand.NextString(12)
            Dim ip As New Foxtable.Importer
            Dim fullpath as String

            fullpath=e.Form.Controls("TextBox1").text
            fullpath=Host.Functions.Execute("getAppPath",{fullpath,1})

            ip.SourcePath= fullpath
            ip.SourceTableName = e.Form.Controls("ComboBox1").Value
            ip.NewTableName=tempTableName
            ip.Format="Excel"
            ip.Import()

            Dim tblTempDataFrom as Foxtable.WinForm.Table
            tblTempDataFrom = e.Form.Controls("Table1")
            tblTempDataFrom.Table.DataSource = Host.DataTables(tempTableName)
            ' The label promises the first 100 rows, which this filter gives when the imported
            ' table numbers its rows from 1.
            tblTempDataFrom.Table.Filter="[_Identify]<101"
            tblTempDataFrom.Table.AllowEdit=false
            e.Form.Controls("lblInfo").Text ="完成(默认加载前100条数据作为预览)."
        Catch ex As Exception
            MessageBox.Show("无法访问数据源,请输入密码再测试看看." & vbCrLf & ex.Message)
        End Try
    End Sub

    Public Sub btnFieldTypeModify_Click(ByVal e As Foxtable.ControlEventArgs)
        Syscmd.Column.ModifyProperty()
    End Sub

    ''' <summary>
    ''' Fills ComboBox1 in the same way as cmbInputFile_Click, but the path comes from TextBox1
    ''' instead of a file dialog, and no template row is changed.
    ''' </summary>
    Public Sub cmbInputFileExcel_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim fdTplFile As New OpenFileDialog
        fdTplFile.Filter = "数据文件(暂时只支持Excel)|*.xls;*.xlsx"
        Dim cbTables as Foxtable.WinForm.ComboBox
        cbTables=e.Form.Controls("ComboBox1")
        Dim tbls as string
        Dim fullpath as string = e.Form.Controls("TextBox1").text
        ' Flag 1 turns the stored path into an absolute one before the extension tests.
        fullpath=Host.Functions.Execute("getAppPath",{fullpath,1})

        If fullpath.EndsWith(".xls") or fullpath.EndsWith(".xlsx") Then
            Dim xlsBook AS new Foxtable.XLS.Book(fullpath)
            Dim xlsIN As Foxtable.XLS.Sheet
            
            For each xlsIN in xlsBook.Sheets
                tbls = xlsIN.Name & "|" & tbls
            Next
            tbls = Left(tbls,Len(tbls)-1)
            cbTables.ComboList = tbls
        ElseIf fullpath.EndsWith(".mdb") or fullpath.EndsWith(".accdb")  Then
            Dim pnlAccessConn as Foxtable.WinForm.Panel
            pnlAccessConn = e.Form.Controls("pnlAccessUsrPwd")
            pnlAccessConn.Visible = true
            Dim strConnectionName,strConnection as string
            strConnectionName="AccessConnTest"
            If fullpath.EndsWith(".mdb") Then
                strConnection="Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fullpath & ";Persist Security Info=False"
            Else
                strConnection="Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fullpath & ";Persist Security Info=False"
            End If
            MessageBox.Show(strConnection)
            '连接测试
            If Host.Connections.Contains(strConnectionName) Then
                Host.Connections.Delete(strConnectionName)
            End If
            Host.Connections.Add(strConnectionName,strConnection)

            If Host.Connections.TryConnect(strConnectionName)=False Then
                MessageBox.Show("数据源无法连通! 尝试填入用户和密码,重试看看.")
            Else
            
                Dim arrNames as List(Of String)= Host.Connections(strConnectionName).GetTableNames()
                MessageBox.Show(arrNames.Count)
                For each strTableName as String in arrNames
                    tbls = strTableName & "|" & tbls
                Next
                MessageBox.Show(tbls)
                tbls = Left(tbls,Len(tbls)-1)
                cbTables.comboList=tbls
            End If
        ElseIf fullpath.EndsWith(".txt") or fullpath.EndsWith(".csv") Then
            Dim chkCsv as Foxtable.WinForm.CheckBox
            chkCsv= e.Form.Controls("chkCsv")
            chkCsv.Visible =true
        End If
    End Sub

    ''' <summary>
    ''' Starts PowerPoint through Office interop, makes it visible, sets the page size and adds one
    ''' title slide to a new presentation.
    ''' </summary>
    Public Sub btbCreatePptTest_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim app as New Microsoft.Office.Interop.PowerPoint.Application
        MessageBox.Show(1)
        Dim FileName As String
        FileName = Host.ProjectPath & e.Sender.Text & ".pptx"
        Dim myPres As Microsoft.Office.Interop.PowerPoint.Presentation
        myPres = app.Presentations.Add(True)
        app.Visible = True
        Dim dtSlideWidth, dtSlideHeight As Double
        Dim dtPointsPerCM As Double
        ' 28.346 is the number of points in a centimetre (72 points per inch divided by 2.54 cm).
        dtPointsPerCM = 28.346
        ' 33.86 cm × 28.346 ≈ 959.8 points wide and 19.05 cm × 28.346 ≈ 540.0 points high, a 16:9
        ' slide.
        dtSlideWidth = 33.86 * dtPointsPerCM
        dtSlideHeight = 19.05 * dtPointsPerCM
        With app.ActivePresentation.PageSetup
            .SlideWidth = dtSlideWidth
            .SlideHeight = dtSlideHeight
            .FirstSlideNumber = 1
            .SlideOrientation = Microsoft.Office.Core.MsoOrientation.msoOrientationHorizontal
        End With
        With myPres
            .Slides.Add(1, Microsoft.Office.Interop.PowerPoint.PpSlideLayout.ppLayoutTitle)
        End With
    End Sub

    ''' <summary>
    ''' Only .mdb files are offered, and the full path is stored as picked, without getAppPath.
    ''' </summary>
    Public Sub btnOpenAccessDB_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim fdTplFile As New OpenFileDialog
        fdTplFile.Filter = "Access数据库文件|*.mdb"
        If fdTplFile.ShowDialog = DialogResult.OK Then
            e.Form.Controls("txtTplPath").text = fdTplFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' Steps forward through the same three pages as btnPrev_Click. Leaving page 0 enables Prev,
    ''' and page 2 is the last page, so no case matches there.
    ''' </summary>
    Public Sub btnNext_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim tabCreate as Foxtable.WinForm.TabControl
        tabCreate = e.Form.Controls("TabControl1") 
        Dim btnPrev as Foxtable.WinForm.Button
        btnPrev = e.Form.Controls("btnPrev")
        Select tabCreate.SelectedIndex
            Case 0
                tabCreate.SelectedIndex =1
                btnPrev.Enabled =True
            Case 1
                tabCreate.SelectedIndex =2
        End Select
    End Sub

    Public Sub txttrhFileNameRule_MouseHover(ByVal e As Foxtable.ControlEventArgs)
        Dim tips as string="输出的报表文件规则：[数据字段]+自定义文字，默认[关键字段]+data"
        
        e.Form.Strips("stStatusBar").Items("lblInfo1").Text=tips
    End Sub
    
    ''' <summary>
    ''' Builds the data-source text "[path:password]table", where each optional part appears only
    ''' when it was filled in. For example, "D:\a.mdb" with password "abc" and table "T1" gives
    ''' "[D:\a.mdb:abc]T1", and with neither it gives "[D:\a.mdb]".
    ''' </summary>
    Public Sub btnChooseDataSourceDone_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dataDBTable as String=""
        Dim txtDataSource,txtPwd as Foxtable.WinForm.TextBox
        Dim cmbTables as Foxtable.WinForm.ComboBox
        txtDataSource = e.Form.Controls("TextBox1")   
        txtPwd = e.Form.Controls("txtPwd")
        cmbTables = e.Form.Controls("ComboBox1")
        dataDBTable = txtDataSource.Text
        If txtPwd.text.Length > 0 Then
            dataDBTable = dataDBTable & ":" & txtPwd.Text
        End If
        '暂时不处理其它格式中的数据源连接信息.
        dataDBTable = "[" & dataDBTable &"]"
        If cmbTables.Text.Length > 0 Then
            dataDBTable =dataDBTable & cmbTables.Text
        End If
        ' This is the other OK path that returns a value to btnDataSource_Click through the shared
        ' variable.
        Host.Vars.Var("Var_CellButton_DataSource_Value")=dataDBTable
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Keeps a trailing backslash, exactly like txtIdFilePath_ValueChanged, and the second
    ''' ValueChanged pass stops in the same way.
    ''' </summary>
    Public Sub txtIdFilePathTplVl_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim f As String=e.Sender.Value
        If Not f.EndsWith("\") Then
            e.Sender.Value=e.Sender.Value & "\"
        End If
    End Sub

    Public Sub cbxValueKeySearchExcelFileIdFilePathTplKeyField_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        MessageBox.Show(e.Sender.SelectedValue)
    End Sub

    Public Sub btnDevOpen_Click(ByVal e As Foxtable.ControlEventArgs)
        Host.Forms("Dev").Open()
    End Sub

    ''' <summary>
    ''' Sets up the LiumaEdit form each time it is shown, using the id that the main menu left in
    ''' LM_Current_Identify.
    ''' </summary>
    Public Sub LiumaEdit_Shown(ByVal e As Foxtable.FormEventArgs)
        Dim LiumaIdentify As Integer = Host.Vars.Var("LM_Current_Identify")
        ' 0 opens the editor in create mode, through its own menu item.
        If LiumaIdentify = 0 Then
            e.Form.Strips("mnuStripLeft").Items("mnuCreateLiuma").PerformClick()
            Return
        End If
        ' An existing template shows its id, and the grid is limited to its own position rows. For
        ' example, id 12 gives the filter "LMIdentify = 12".
        e.Form.Controls("txtIdentify").text = LiumaIdentify
        Dim tblPosition As Foxtable.Table
        tblPosition = e.Form.Controls("tblPosition").Table
        tblPosition.Filter = "LMIdentify = " & LiumaIdentify
        ' The field list is loaded only when mnuEditLiuma recorded a non-empty data source for the
        ' chosen template.
        If Host.Vars.Var("LM_Current_DataSource") <> "" Then
            Dim btnImport as Foxtable.WinForm.Button
            btnImport = e.Form.Controls("btnLoadDataFields")
            btnImport.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Loads the chosen template's data into a grid where each row can be ticked for report output.
    ''' </summary>
    Public Sub CreateReports_Shown(ByVal e As Foxtable.FormEventArgs)
        ' The template row must exist for the id in LM_Current_Identify. Its fields are read below
        ' with no Nothing check, and mnuReport only opens this form when that id is not 0.
        Dim Row As DataRow = Host.DataTables("Sys_TemplateParameters").Find("_Identify = " & Host.Vars.Var("LM_Current_Identify"))
        ' The data is imported as Excel into a fresh randomly named table, like the preview in
        ' btnFetchData_Click. The stored relative path is first resolved with flag 1.
        Dim tempTableName as string = "TempTables_" & Rand.NextString(12)
        Dim ip As New Foxtable.Importer
        ip.SourcePath = Host.Functions.Execute("getAppPath",{Row("DataSource"),1})
        ip.SourceTableName = Row("DataSourceTable")
        ip.NewTableName = tempTableName
        ip.Format = "Excel"
        ip.Import()
        ' The check column that the check-all box and the invert button work on.
        Dim dt As DataTable = Host.DataTables(tempTableName)
        ' The column name is recorded before the column is added, so btnCheckAll_Click and
        ' chklstSelectQuest_ValueChanged know which column to change.
        Host.Vars.Var("Var_CheckText_Cn") = "选择"
        dt.DataCols.Add("选择", GetType(Boolean))
        Dim tblData as Foxtable.WinForm.Table
        tblData = e.Form.Controls("tblData")
        tblData.Table.DataSource = dt
        Dim cbxKey as Foxtable.WinForm.ComboBox
        cbxKey = e.Form.Controls("cbxValueKeySearchExcelFileIdFilePathTplKeyField")
        ' The key-field choices come from the same already-resolved path and sheet that were just
        ' imported.
        cbxKey.ComboList = Host.Functions.Execute("getDataSourceFields",{ip.SourcePath,ip.SourceTableName})
    End Sub
End Module
