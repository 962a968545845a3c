<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_CarpetToCart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_CarpetToCart))
        Me.LB_EmptyVerts = New System.Windows.Forms.ListBox()
        Me.DGV_Result = New System.Windows.Forms.DataGridView()
        Me.B_BrowseImport = New System.Windows.Forms.Button()
        Me.TXT_SheetPath = New System.Windows.Forms.TextBox()
        Me.LB_Lines = New System.Windows.Forms.ListBox()
        Me.B_DrawLine = New System.Windows.Forms.Button()
        Me.B_Refresh = New System.Windows.Forms.Button()
        Me.B_ZoomCarp = New System.Windows.Forms.Button()
        Me.B_ZoomPt = New System.Windows.Forms.Button()
        Me.B_ZoomLine = New System.Windows.Forms.Button()
        Me.B_Export = New System.Windows.Forms.Button()
        Me.TXT_ExportPath = New System.Windows.Forms.TextBox()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.Check_External = New System.Windows.Forms.CheckBox()
        Me.Check_Overwrite = New System.Windows.Forms.CheckBox()
        Me.B_InsertBlock = New System.Windows.Forms.Button()
        Me.PG_Settings = New System.Windows.Forms.PropertyGrid()
        Me.B_BrowseExport = New System.Windows.Forms.Button()
        Me.LSTV_Carpets = New System.Windows.Forms.ListView()
        Me.CHK_CarpNotInCart = New System.Windows.Forms.CheckBox()
        Me.CHK_CarpInCart = New System.Windows.Forms.CheckBox()
        Me.B_HatchReload = New System.Windows.Forms.Button()
        Me.B_DeleteHatch = New System.Windows.Forms.Button()
        Me.B_CreateSymbols = New System.Windows.Forms.Button()
        Me.L_Settings = New System.Windows.Forms.Label()
        Me.PAN_Settings = New System.Windows.Forms.Panel()
        Me.PAN_GridResult = New System.Windows.Forms.Panel()
        Me.L_ExportPath = New System.Windows.Forms.Label()
        Me.L_ReferencePath = New System.Windows.Forms.Label()
        Me.L_Overview = New System.Windows.Forms.Label()
        Me.PAN_Cart = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.L_Carts = New System.Windows.Forms.Label()
        Me.PAN_Carp = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.L_Carpets = New System.Windows.Forms.Label()
        Me.PAN_PointWarning = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.L_Points = New System.Windows.Forms.Label()
        CType(Me.DGV_Result, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_Settings.SuspendLayout()
        Me.PAN_GridResult.SuspendLayout()
        Me.PAN_Cart.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PAN_Carp.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PAN_PointWarning.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'LB_EmptyVerts
        '
        Me.LB_EmptyVerts.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LB_EmptyVerts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LB_EmptyVerts.FormattingEnabled = True
        Me.LB_EmptyVerts.IntegralHeight = False
        Me.LB_EmptyVerts.Location = New System.Drawing.Point(0, 20)
        Me.LB_EmptyVerts.Name = "LB_EmptyVerts"
        Me.LB_EmptyVerts.Size = New System.Drawing.Size(328, 63)
        Me.LB_EmptyVerts.TabIndex = 21
        '
        'DGV_Result
        '
        Me.DGV_Result.AllowUserToAddRows = False
        Me.DGV_Result.AllowUserToDeleteRows = False
        Me.DGV_Result.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.DGV_Result.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Result.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Result.Location = New System.Drawing.Point(2, 44)
        Me.DGV_Result.Name = "DGV_Result"
        Me.DGV_Result.ReadOnly = True
        Me.DGV_Result.Size = New System.Drawing.Size(600, 514)
        Me.DGV_Result.TabIndex = 22
        Me.TTMain.SetToolTip(Me.DGV_Result, "Zusammenfassung aller Wagen auf denen mindestens ein Teppich liegt.")
        '
        'B_BrowseImport
        '
        Me.B_BrowseImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_BrowseImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_BrowseImport.Image = CType(resources.GetObject("B_BrowseImport.Image"), System.Drawing.Image)
        Me.B_BrowseImport.Location = New System.Drawing.Point(603, 22)
        Me.B_BrowseImport.Name = "B_BrowseImport"
        Me.B_BrowseImport.Size = New System.Drawing.Size(31, 20)
        Me.B_BrowseImport.TabIndex = 23
        Me.TTMain.SetToolTip(Me.B_BrowseImport, "Grundwerte-Datei auswählen.")
        Me.B_BrowseImport.UseVisualStyleBackColor = True
        '
        'TXT_SheetPath
        '
        Me.TXT_SheetPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_SheetPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_SheetPath.Location = New System.Drawing.Point(100, 22)
        Me.TXT_SheetPath.Name = "TXT_SheetPath"
        Me.TXT_SheetPath.Size = New System.Drawing.Size(502, 20)
        Me.TXT_SheetPath.TabIndex = 24
        Me.TTMain.SetToolTip(Me.TXT_SheetPath, "Datei welche Grundwerte (z.B.: Teppichdicke) enthält," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mit de" &
        "nen gerechnet werden soll.")
        '
        'LB_Lines
        '
        Me.LB_Lines.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LB_Lines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LB_Lines.FormattingEnabled = True
        Me.LB_Lines.IntegralHeight = False
        Me.LB_Lines.Location = New System.Drawing.Point(0, 20)
        Me.LB_Lines.Name = "LB_Lines"
        Me.LB_Lines.Size = New System.Drawing.Size(162, 427)
        Me.LB_Lines.TabIndex = 27
        Me.TTMain.SetToolTip(Me.LB_Lines, "Liste aller Wagen in DWG.")
        '
        'B_DrawLine
        '
        Me.B_DrawLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_DrawLine.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_DrawLine.Location = New System.Drawing.Point(156, 515)
        Me.B_DrawLine.Name = "B_DrawLine"
        Me.B_DrawLine.Size = New System.Drawing.Size(150, 23)
        Me.B_DrawLine.TabIndex = 34
        Me.B_DrawLine.Text = "Neue Linie"
        Me.TTMain.SetToolTip(Me.B_DrawLine, "Starten einer neuen Polylinie von Wagenblock zu Teppichen.")
        Me.B_DrawLine.UseVisualStyleBackColor = True
        '
        'B_Refresh
        '
        Me.B_Refresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_Refresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_Refresh.Location = New System.Drawing.Point(2, 540)
        Me.B_Refresh.Name = "B_Refresh"
        Me.B_Refresh.Size = New System.Drawing.Size(150, 23)
        Me.B_Refresh.TabIndex = 35
        Me.B_Refresh.Text = "Zeichnung Neu Laden"
        Me.TTMain.SetToolTip(Me.B_Refresh, "Aktualisieren der Inhalte für die aktuelle DWG")
        Me.B_Refresh.UseVisualStyleBackColor = True
        '
        'B_ZoomCarp
        '
        Me.B_ZoomCarp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_ZoomCarp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_ZoomCarp.Image = CType(resources.GetObject("B_ZoomCarp.Image"), System.Drawing.Image)
        Me.B_ZoomCarp.Location = New System.Drawing.Point(2, 3)
        Me.B_ZoomCarp.Name = "B_ZoomCarp"
        Me.B_ZoomCarp.Size = New System.Drawing.Size(32, 20)
        Me.B_ZoomCarp.TabIndex = 36
        Me.TTMain.SetToolTip(Me.B_ZoomCarp, "Zeigt ausgewählten Teppich an.")
        Me.B_ZoomCarp.UseVisualStyleBackColor = True
        '
        'B_ZoomPt
        '
        Me.B_ZoomPt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_ZoomPt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_ZoomPt.Image = CType(resources.GetObject("B_ZoomPt.Image"), System.Drawing.Image)
        Me.B_ZoomPt.Location = New System.Drawing.Point(1, 2)
        Me.B_ZoomPt.Name = "B_ZoomPt"
        Me.B_ZoomPt.Size = New System.Drawing.Size(32, 20)
        Me.B_ZoomPt.TabIndex = 37
        Me.TTMain.SetToolTip(Me.B_ZoomPt, "Zeigt ausgewählten Punkt an.")
        Me.B_ZoomPt.UseVisualStyleBackColor = True
        '
        'B_ZoomLine
        '
        Me.B_ZoomLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_ZoomLine.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_ZoomLine.Image = CType(resources.GetObject("B_ZoomLine.Image"), System.Drawing.Image)
        Me.B_ZoomLine.Location = New System.Drawing.Point(2, 3)
        Me.B_ZoomLine.Name = "B_ZoomLine"
        Me.B_ZoomLine.Size = New System.Drawing.Size(32, 20)
        Me.B_ZoomLine.TabIndex = 38
        Me.TTMain.SetToolTip(Me.B_ZoomLine, "Zeigt ausgewählten Wagen an.")
        Me.B_ZoomLine.UseVisualStyleBackColor = True
        '
        'B_Export
        '
        Me.B_Export.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_Export.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_Export.Location = New System.Drawing.Point(471, 561)
        Me.B_Export.Name = "B_Export"
        Me.B_Export.Size = New System.Drawing.Size(67, 23)
        Me.B_Export.TabIndex = 51
        Me.B_Export.Text = "Export"
        Me.TTMain.SetToolTip(Me.B_Export, "Exportieren obiger Tabelle in angegebene Datei.")
        Me.B_Export.UseVisualStyleBackColor = True
        '
        'TXT_ExportPath
        '
        Me.TXT_ExportPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_ExportPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_ExportPath.Location = New System.Drawing.Point(130, 562)
        Me.TXT_ExportPath.Name = "TXT_ExportPath"
        Me.TXT_ExportPath.Size = New System.Drawing.Size(315, 20)
        Me.TXT_ExportPath.TabIndex = 52
        Me.TTMain.SetToolTip(Me.TXT_ExportPath, "Zieldatei in die obige Tabelle exportiert werden soll.")
        '
        'Check_External
        '
        Me.Check_External.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Check_External.Checked = True
        Me.Check_External.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Check_External.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Check_External.ForeColor = System.Drawing.Color.Red
        Me.Check_External.Location = New System.Drawing.Point(12, 493)
        Me.Check_External.Name = "Check_External"
        Me.Check_External.Size = New System.Drawing.Size(56, 19)
        Me.Check_External.TabIndex = 61
        Me.Check_External.Text = "Extern"
        Me.TTMain.SetToolTip(Me.Check_External, "Block befindet sich in externer DWG")
        Me.Check_External.UseVisualStyleBackColor = True
        Me.Check_External.Visible = False
        '
        'Check_Overwrite
        '
        Me.Check_Overwrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Check_Overwrite.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Check_Overwrite.Location = New System.Drawing.Point(541, 561)
        Me.Check_Overwrite.Name = "Check_Overwrite"
        Me.Check_Overwrite.Size = New System.Drawing.Size(99, 24)
        Me.Check_Overwrite.TabIndex = 62
        Me.Check_Overwrite.Text = "Überschreiben"
        Me.TTMain.SetToolTip(Me.Check_Overwrite, "Wenn bereits ein Datenblatt vorhanden ist wird dieses überschrieben.")
        Me.Check_Overwrite.UseVisualStyleBackColor = True
        '
        'B_InsertBlock
        '
        Me.B_InsertBlock.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_InsertBlock.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_InsertBlock.Location = New System.Drawing.Point(2, 515)
        Me.B_InsertBlock.Name = "B_InsertBlock"
        Me.B_InsertBlock.Size = New System.Drawing.Size(150, 23)
        Me.B_InsertBlock.TabIndex = 60
        Me.B_InsertBlock.Text = "Neuer Wagen"
        Me.TTMain.SetToolTip(Me.B_InsertBlock, "Einfügen eines neuen Wagenblocks als Startpunkt für Polylinie zu den Teppichen")
        Me.B_InsertBlock.UseVisualStyleBackColor = True
        '
        'PG_Settings
        '
        Me.PG_Settings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PG_Settings.Location = New System.Drawing.Point(0, 20)
        Me.PG_Settings.Name = "PG_Settings"
        Me.PG_Settings.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_Settings.Size = New System.Drawing.Size(303, 462)
        Me.PG_Settings.TabIndex = 53
        Me.PG_Settings.ToolbarVisible = False
        Me.TTMain.SetToolTip(Me.PG_Settings, "Grundeinstellungen notwendige Variablen.")
        '
        'B_BrowseExport
        '
        Me.B_BrowseExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.B_BrowseExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_BrowseExport.Image = CType(resources.GetObject("B_BrowseExport.Image"), System.Drawing.Image)
        Me.B_BrowseExport.Location = New System.Drawing.Point(446, 562)
        Me.B_BrowseExport.Name = "B_BrowseExport"
        Me.B_BrowseExport.Size = New System.Drawing.Size(24, 20)
        Me.B_BrowseExport.TabIndex = 58
        Me.TTMain.SetToolTip(Me.B_BrowseExport, "Zieldatei auswählen.")
        Me.B_BrowseExport.UseVisualStyleBackColor = True
        '
        'LSTV_Carpets
        '
        Me.LSTV_Carpets.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LSTV_Carpets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LSTV_Carpets.FullRowSelect = True
        Me.LSTV_Carpets.GridLines = True
        Me.LSTV_Carpets.HideSelection = False
        Me.LSTV_Carpets.Location = New System.Drawing.Point(0, 20)
        Me.LSTV_Carpets.Name = "LSTV_Carpets"
        Me.LSTV_Carpets.Size = New System.Drawing.Size(162, 427)
        Me.LSTV_Carpets.TabIndex = 58
        Me.TTMain.SetToolTip(Me.LSTV_Carpets, "Liste aller gefundenen Teppichen in DWG." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Rot: " &
        "Teppich liegt auf keinem Wagen." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Weiß: Teppich liegt auf ei" &
        "nem Wagen." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Blau: Teppich liegt auf links ausgewähltem Wag" &
        "en.")
        Me.LSTV_Carpets.UseCompatibleStateImageBehavior = False
        Me.LSTV_Carpets.View = System.Windows.Forms.View.Details
        '
        'CHK_CarpNotInCart
        '
        Me.CHK_CarpNotInCart.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.CHK_CarpNotInCart.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CHK_CarpNotInCart.Checked = True
        Me.CHK_CarpNotInCart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_CarpNotInCart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_CarpNotInCart.Location = New System.Drawing.Point(38, 4)
        Me.CHK_CarpNotInCart.Name = "CHK_CarpNotInCart"
        Me.CHK_CarpNotInCart.Size = New System.Drawing.Size(18, 18)
        Me.CHK_CarpNotInCart.TabIndex = 37
        Me.CHK_CarpNotInCart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTMain.SetToolTip(Me.CHK_CarpNotInCart, "Nicht in Wagen")
        Me.CHK_CarpNotInCart.UseVisualStyleBackColor = False
        '
        'CHK_CarpInCart
        '
        Me.CHK_CarpInCart.BackColor = System.Drawing.Color.LightGray
        Me.CHK_CarpInCart.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CHK_CarpInCart.Checked = True
        Me.CHK_CarpInCart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_CarpInCart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_CarpInCart.Location = New System.Drawing.Point(60, 4)
        Me.CHK_CarpInCart.Name = "CHK_CarpInCart"
        Me.CHK_CarpInCart.Size = New System.Drawing.Size(18, 18)
        Me.CHK_CarpInCart.TabIndex = 38
        Me.CHK_CarpInCart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTMain.SetToolTip(Me.CHK_CarpInCart, "In Wagen")
        Me.CHK_CarpInCart.UseVisualStyleBackColor = False
        '
        'B_HatchReload
        '
        Me.B_HatchReload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_HatchReload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_HatchReload.Location = New System.Drawing.Point(156, 540)
        Me.B_HatchReload.Name = "B_HatchReload"
        Me.B_HatchReload.Size = New System.Drawing.Size(151, 23)
        Me.B_HatchReload.TabIndex = 62
        Me.B_HatchReload.Text = "Markierungen Neu Laden"
        Me.TTMain.SetToolTip(Me.B_HatchReload, "Aktualisieren der Markierungen für doppelt und nicht auf Wagen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ge" &
        "ladene Teppiche.")
        Me.B_HatchReload.UseVisualStyleBackColor = True
        '
        'B_DeleteHatch
        '
        Me.B_DeleteHatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_DeleteHatch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_DeleteHatch.Location = New System.Drawing.Point(156, 565)
        Me.B_DeleteHatch.Name = "B_DeleteHatch"
        Me.B_DeleteHatch.Size = New System.Drawing.Size(151, 23)
        Me.B_DeleteHatch.TabIndex = 63
        Me.B_DeleteHatch.Text = "Markierungen Löschen"
        Me.TTMain.SetToolTip(Me.B_DeleteHatch, "Löschen der Markierungen für doppelt und nicht auf Wagen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "geladen" &
        "e Teppiche.")
        Me.B_DeleteHatch.UseVisualStyleBackColor = True
        '
        'B_CreateSymbols
        '
        Me.B_CreateSymbols.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.B_CreateSymbols.BackColor = System.Drawing.Color.Red
        Me.B_CreateSymbols.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_CreateSymbols.Location = New System.Drawing.Point(2, 565)
        Me.B_CreateSymbols.Name = "B_CreateSymbols"
        Me.B_CreateSymbols.Size = New System.Drawing.Size(151, 23)
        Me.B_CreateSymbols.TabIndex = 64
        Me.B_CreateSymbols.Text = "Markierungen Erstellen"
        Me.TTMain.SetToolTip(Me.B_CreateSymbols, "Erstellt Markierungen für doppelt und nicht auf Wagen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "g" &
        "eladene Teppiche.")
        Me.B_CreateSymbols.UseVisualStyleBackColor = False
        Me.B_CreateSymbols.Visible = False
        '
        'L_Settings
        '
        Me.L_Settings.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_Settings.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Settings.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.L_Settings.Location = New System.Drawing.Point(0, 0)
        Me.L_Settings.Name = "L_Settings"
        Me.L_Settings.Size = New System.Drawing.Size(303, 20)
        Me.L_Settings.TabIndex = 54
        Me.L_Settings.Text = "Grundeinstellungen:"
        Me.L_Settings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_Settings
        '
        Me.PAN_Settings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PAN_Settings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_Settings.Controls.Add(Me.PG_Settings)
        Me.PAN_Settings.Controls.Add(Me.L_Settings)
        Me.PAN_Settings.Location = New System.Drawing.Point(2, 3)
        Me.PAN_Settings.Name = "PAN_Settings"
        Me.PAN_Settings.Size = New System.Drawing.Size(305, 484)
        Me.PAN_Settings.TabIndex = 55
        '
        'PAN_GridResult
        '
        Me.PAN_GridResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_GridResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_GridResult.Controls.Add(Me.Check_Overwrite)
        Me.PAN_GridResult.Controls.Add(Me.B_BrowseExport)
        Me.PAN_GridResult.Controls.Add(Me.TXT_ExportPath)
        Me.PAN_GridResult.Controls.Add(Me.L_ExportPath)
        Me.PAN_GridResult.Controls.Add(Me.TXT_SheetPath)
        Me.PAN_GridResult.Controls.Add(Me.L_ReferencePath)
        Me.PAN_GridResult.Controls.Add(Me.L_Overview)
        Me.PAN_GridResult.Controls.Add(Me.B_Export)
        Me.PAN_GridResult.Controls.Add(Me.B_BrowseImport)
        Me.PAN_GridResult.Controls.Add(Me.DGV_Result)
        Me.PAN_GridResult.Location = New System.Drawing.Point(663, 2)
        Me.PAN_GridResult.Name = "PAN_GridResult"
        Me.PAN_GridResult.Size = New System.Drawing.Size(637, 587)
        Me.PAN_GridResult.TabIndex = 56
        '
        'L_ExportPath
        '
        Me.L_ExportPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.L_ExportPath.Location = New System.Drawing.Point(0, 562)
        Me.L_ExportPath.Name = "L_ExportPath"
        Me.L_ExportPath.Size = New System.Drawing.Size(135, 20)
        Me.L_ExportPath.TabIndex = 57
        Me.L_ExportPath.Text = "XLS-Export Dateiname:"
        Me.L_ExportPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'L_ReferencePath
        '
        Me.L_ReferencePath.Location = New System.Drawing.Point(0, 20)
        Me.L_ReferencePath.Name = "L_ReferencePath"
        Me.L_ReferencePath.Size = New System.Drawing.Size(118, 20)
        Me.L_ReferencePath.TabIndex = 56
        Me.L_ReferencePath.Text = "Teppichgrundwerte:"
        Me.L_ReferencePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'L_Overview
        '
        Me.L_Overview.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_Overview.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Overview.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.L_Overview.Location = New System.Drawing.Point(0, 0)
        Me.L_Overview.Name = "L_Overview"
        Me.L_Overview.Size = New System.Drawing.Size(635, 20)
        Me.L_Overview.TabIndex = 55
        Me.L_Overview.Text = "Übersicht:"
        Me.L_Overview.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_Cart
        '
        Me.PAN_Cart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PAN_Cart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_Cart.Controls.Add(Me.LB_Lines)
        Me.PAN_Cart.Controls.Add(Me.Panel1)
        Me.PAN_Cart.Controls.Add(Me.L_Carts)
        Me.PAN_Cart.Location = New System.Drawing.Point(319, 3)
        Me.PAN_Cart.Name = "PAN_Cart"
        Me.PAN_Cart.Size = New System.Drawing.Size(164, 474)
        Me.PAN_Cart.TabIndex = 57
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.B_ZoomLine)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 447)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(162, 25)
        Me.Panel1.TabIndex = 56
        '
        'L_Carts
        '
        Me.L_Carts.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_Carts.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Carts.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.L_Carts.Location = New System.Drawing.Point(0, 0)
        Me.L_Carts.Name = "L_Carts"
        Me.L_Carts.Size = New System.Drawing.Size(162, 20)
        Me.L_Carts.TabIndex = 55
        Me.L_Carts.Text = "Wagen"
        Me.L_Carts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_Carp
        '
        Me.PAN_Carp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PAN_Carp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_Carp.Controls.Add(Me.LSTV_Carpets)
        Me.PAN_Carp.Controls.Add(Me.Panel2)
        Me.PAN_Carp.Controls.Add(Me.L_Carpets)
        Me.PAN_Carp.Location = New System.Drawing.Point(485, 3)
        Me.PAN_Carp.Name = "PAN_Carp"
        Me.PAN_Carp.Size = New System.Drawing.Size(164, 474)
        Me.PAN_Carp.TabIndex = 58
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CHK_CarpInCart)
        Me.Panel2.Controls.Add(Me.CHK_CarpNotInCart)
        Me.Panel2.Controls.Add(Me.B_ZoomCarp)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 447)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(162, 25)
        Me.Panel2.TabIndex = 57
        '
        'L_Carpets
        '
        Me.L_Carpets.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_Carpets.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Carpets.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.L_Carpets.Location = New System.Drawing.Point(0, 0)
        Me.L_Carpets.Name = "L_Carpets"
        Me.L_Carpets.Size = New System.Drawing.Size(162, 20)
        Me.L_Carpets.TabIndex = 56
        Me.L_Carpets.Text = "Teppich"
        Me.L_Carpets.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_PointWarning
        '
        Me.PAN_PointWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PAN_PointWarning.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_PointWarning.Controls.Add(Me.LB_EmptyVerts)
        Me.PAN_PointWarning.Controls.Add(Me.Panel3)
        Me.PAN_PointWarning.Controls.Add(Me.L_Points)
        Me.PAN_PointWarning.Location = New System.Drawing.Point(319, 479)
        Me.PAN_PointWarning.Name = "PAN_PointWarning"
        Me.PAN_PointWarning.Size = New System.Drawing.Size(330, 110)
        Me.PAN_PointWarning.TabIndex = 59
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.B_ZoomPt)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 83)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(328, 25)
        Me.Panel3.TabIndex = 57
        '
        'L_Points
        '
        Me.L_Points.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_Points.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Points.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.L_Points.Location = New System.Drawing.Point(0, 0)
        Me.L_Points.Name = "L_Points"
        Me.L_Points.Size = New System.Drawing.Size(328, 20)
        Me.L_Points.TabIndex = 56
        Me.L_Points.Text = "Punkte ohne Teppich"
        Me.L_Points.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'F_CarpetToCart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1306, 592)
        Me.Controls.Add(Me.B_CreateSymbols)
        Me.Controls.Add(Me.B_Refresh)
        Me.Controls.Add(Me.B_DrawLine)
        Me.Controls.Add(Me.B_DeleteHatch)
        Me.Controls.Add(Me.B_HatchReload)
        Me.Controls.Add(Me.Check_External)
        Me.Controls.Add(Me.B_InsertBlock)
        Me.Controls.Add(Me.PAN_PointWarning)
        Me.Controls.Add(Me.PAN_Carp)
        Me.Controls.Add(Me.PAN_Cart)
        Me.Controls.Add(Me.PAN_GridResult)
        Me.Controls.Add(Me.PAN_Settings)
        Me.Name = "F_CarpetToCart"
        Me.Text = "RalsaRen"
        CType(Me.DGV_Result, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_Settings.ResumeLayout(False)
        Me.PAN_GridResult.ResumeLayout(False)
        Me.PAN_GridResult.PerformLayout()
        Me.PAN_Cart.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.PAN_Carp.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.PAN_PointWarning.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LB_EmptyVerts As ListBox
    Friend WithEvents DGV_Result As DataGridView
    Friend WithEvents B_BrowseImport As Button
    Friend WithEvents TXT_SheetPath As TextBox
    Friend WithEvents LB_Lines As ListBox
    Friend WithEvents B_DrawLine As Button
    Friend WithEvents B_Refresh As Button
    Friend WithEvents B_ZoomCarp As Button
    Friend WithEvents B_ZoomPt As Button
    Friend WithEvents B_ZoomLine As Button
    Friend WithEvents B_Export As Button
    Friend WithEvents TXT_ExportPath As TextBox
    Friend WithEvents TTMain As ToolTip
    Friend WithEvents PG_Settings As PropertyGrid
    Friend WithEvents L_Settings As Label
    Friend WithEvents PAN_Settings As Panel
    Friend WithEvents PAN_GridResult As Panel
    Friend WithEvents L_Overview As Label
    Friend WithEvents L_ReferencePath As Label
    Friend WithEvents L_ExportPath As Label
    Friend WithEvents PAN_Cart As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents L_Carts As Label
    Friend WithEvents PAN_Carp As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents L_Carpets As Label
    Friend WithEvents PAN_PointWarning As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents L_Points As Label
    Friend WithEvents B_BrowseExport As Button
    Friend WithEvents B_InsertBlock As Button
    Friend WithEvents Check_External As CheckBox
    Friend WithEvents LSTV_Carpets As ListView
    Friend WithEvents Check_Overwrite As CheckBox
    Friend WithEvents CHK_CarpInCart As CheckBox
    Friend WithEvents CHK_CarpNotInCart As CheckBox
    Friend WithEvents B_HatchReload As Button
    Friend WithEvents B_DeleteHatch As Button
    Friend WithEvents B_CreateSymbols As Button
End Class
