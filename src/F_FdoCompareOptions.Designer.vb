<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_FdoCompareOptions
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_FdoCompareOptions))
        Me.PAN_YesNoHelp = New System.Windows.Forms.Panel
        Me.CMD_Help = New System.Windows.Forms.Button
        Me.CMD_Cancel = New System.Windows.Forms.Button
        Me.CMD_OK = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CMD_UncheckAll = New System.Windows.Forms.Button
        Me.CMD_CheckAll = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.LST_FilesToHandle = New System.Windows.Forms.CheckedListBox
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.CHK_DrawLines = New System.Windows.Forms.CheckBox
        Me.TXT_GeomTolerance = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_ExtentsMinX = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_ExtentsMaxX = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_ExtentsMaxY = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_ExtentsMinY = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_DistY = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_DistX = New System.Windows.Forms.TextBox
        Me.TXT_CompareRaster_ExtentsShow = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TAB_CompareOptions = New System.Windows.Forms.TabControl
        Me.TAB_CompareByVector = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.TAB_CompareByRaster = New System.Windows.Forms.TabPage
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.CMD_UncheckAll2 = New System.Windows.Forms.Button
        Me.CMD_CheckAll2 = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.LST_IDFieldNames = New System.Windows.Forms.CheckedListBox
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.TXT_GeomToleranceExtents = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.PAN_YesNoHelp.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TAB_CompareOptions.SuspendLayout()
        Me.TAB_CompareByVector.SuspendLayout()
        Me.TAB_CompareByRaster.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_YesNoHelp
        '
        Me.PAN_YesNoHelp.Controls.Add(Me.CMD_Help)
        Me.PAN_YesNoHelp.Controls.Add(Me.CMD_Cancel)
        Me.PAN_YesNoHelp.Controls.Add(Me.CMD_OK)
        Me.PAN_YesNoHelp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_YesNoHelp.Location = New System.Drawing.Point(0, 557)
        Me.PAN_YesNoHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_YesNoHelp.Name = "PAN_YesNoHelp"
        Me.PAN_YesNoHelp.Size = New System.Drawing.Size(423, 24)
        Me.PAN_YesNoHelp.TabIndex = 5
        '
        'CMD_Help
        '
        Me.CMD_Help.Enabled = False
        Me.CMD_Help.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Help.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Help.Location = New System.Drawing.Point(1, 2)
        Me.CMD_Help.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Help.Name = "CMD_Help"
        Me.CMD_Help.Size = New System.Drawing.Size(60, 22)
        Me.CMD_Help.TabIndex = 2
        Me.CMD_Help.Text = "Hilfe"
        Me.CMD_Help.UseVisualStyleBackColor = True
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(63, 2)
        Me.CMD_Cancel.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(60, 22)
        Me.CMD_Cancel.TabIndex = 1
        Me.CMD_Cancel.Text = "Abbruch"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OK.Location = New System.Drawing.Point(125, 2)
        Me.CMD_OK.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(297, 22)
        Me.CMD_OK.TabIndex = 0
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.CMD_UncheckAll)
        Me.Panel1.Controls.Add(Me.CMD_CheckAll)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.LST_FilesToHandle)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.MinimumSize = New System.Drawing.Size(2, 150)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(423, 150)
        Me.Panel1.TabIndex = 6
        '
        'CMD_UncheckAll
        '
        Me.CMD_UncheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_UncheckAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_UncheckAll.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_UncheckAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_UncheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_UncheckAll.Image = CType(resources.GetObject("CMD_UncheckAll.Image"), System.Drawing.Image)
        Me.CMD_UncheckAll.Location = New System.Drawing.Point(396, 43)
        Me.CMD_UncheckAll.Name = "CMD_UncheckAll"
        Me.CMD_UncheckAll.Size = New System.Drawing.Size(24, 20)
        Me.CMD_UncheckAll.TabIndex = 30
        '
        'CMD_CheckAll
        '
        Me.CMD_CheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_CheckAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_CheckAll.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_CheckAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_CheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_CheckAll.Image = CType(resources.GetObject("CMD_CheckAll.Image"), System.Drawing.Image)
        Me.CMD_CheckAll.Location = New System.Drawing.Point(396, 21)
        Me.CMD_CheckAll.Name = "CMD_CheckAll"
        Me.CMD_CheckAll.Size = New System.Drawing.Size(24, 20)
        Me.CMD_CheckAll.TabIndex = 29
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(421, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Shape-Datei Auswahl:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LST_FilesToHandle
        '
        Me.LST_FilesToHandle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LST_FilesToHandle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LST_FilesToHandle.CheckOnClick = True
        Me.LST_FilesToHandle.FormattingEnabled = True
        Me.LST_FilesToHandle.IntegralHeight = False
        Me.LST_FilesToHandle.Location = New System.Drawing.Point(-1, 19)
        Me.LST_FilesToHandle.Name = "LST_FilesToHandle"
        Me.LST_FilesToHandle.Size = New System.Drawing.Size(396, 130)
        Me.LST_FilesToHandle.TabIndex = 2
        '
        'CHK_DrawLines
        '
        Me.CHK_DrawLines.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_DrawLines.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_DrawLines.Location = New System.Drawing.Point(147, 4)
        Me.CHK_DrawLines.Name = "CHK_DrawLines"
        Me.CHK_DrawLines.Size = New System.Drawing.Size(266, 17)
        Me.CHK_DrawLines.TabIndex = 17
        Me.CHK_DrawLines.Text = "Linien bei Überschreitung einzeichnen"
        Me.TTMain.SetToolTip(Me.CHK_DrawLines, resources.GetString("CHK_DrawLines.ToolTip"))
        Me.CHK_DrawLines.UseVisualStyleBackColor = True
        '
        'TXT_GeomTolerance
        '
        Me.TXT_GeomTolerance.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_GeomTolerance.Location = New System.Drawing.Point(85, 2)
        Me.TXT_GeomTolerance.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_GeomTolerance.Name = "TXT_GeomTolerance"
        Me.TXT_GeomTolerance.Size = New System.Drawing.Size(58, 20)
        Me.TXT_GeomTolerance.TabIndex = 16
        Me.TXT_GeomTolerance.Text = "0,00"
        Me.TXT_GeomTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_GeomTolerance, "Toleranz, bis zu welchem Abstand Punkte als gleich angesehen werden")
        '
        'TXT_CompareRaster_ExtentsMinX
        '
        Me.TXT_CompareRaster_ExtentsMinX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CompareRaster_ExtentsMinX.Location = New System.Drawing.Point(180, 2)
        Me.TXT_CompareRaster_ExtentsMinX.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_CompareRaster_ExtentsMinX.Name = "TXT_CompareRaster_ExtentsMinX"
        Me.TXT_CompareRaster_ExtentsMinX.Size = New System.Drawing.Size(76, 20)
        Me.TXT_CompareRaster_ExtentsMinX.TabIndex = 18
        Me.TXT_CompareRaster_ExtentsMinX.Text = "0,00"
        Me.TXT_CompareRaster_ExtentsMinX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_ExtentsMinX, "Grenzbereich für Vergleich")
        '
        'TXT_CompareRaster_ExtentsMaxX
        '
        Me.TXT_CompareRaster_ExtentsMaxX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CompareRaster_ExtentsMaxX.Location = New System.Drawing.Point(287, 2)
        Me.TXT_CompareRaster_ExtentsMaxX.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_CompareRaster_ExtentsMaxX.Name = "TXT_CompareRaster_ExtentsMaxX"
        Me.TXT_CompareRaster_ExtentsMaxX.Size = New System.Drawing.Size(76, 20)
        Me.TXT_CompareRaster_ExtentsMaxX.TabIndex = 21
        Me.TXT_CompareRaster_ExtentsMaxX.Text = "0,00"
        Me.TXT_CompareRaster_ExtentsMaxX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_ExtentsMaxX, "Grenzbereich für Vergleich")
        '
        'TXT_CompareRaster_ExtentsMaxY
        '
        Me.TXT_CompareRaster_ExtentsMaxY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CompareRaster_ExtentsMaxY.Location = New System.Drawing.Point(287, 23)
        Me.TXT_CompareRaster_ExtentsMaxY.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_CompareRaster_ExtentsMaxY.Name = "TXT_CompareRaster_ExtentsMaxY"
        Me.TXT_CompareRaster_ExtentsMaxY.Size = New System.Drawing.Size(76, 20)
        Me.TXT_CompareRaster_ExtentsMaxY.TabIndex = 25
        Me.TXT_CompareRaster_ExtentsMaxY.Text = "0,00"
        Me.TXT_CompareRaster_ExtentsMaxY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_ExtentsMaxY, "Grenzbereich für Vergleich")
        '
        'TXT_CompareRaster_ExtentsMinY
        '
        Me.TXT_CompareRaster_ExtentsMinY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CompareRaster_ExtentsMinY.Location = New System.Drawing.Point(180, 23)
        Me.TXT_CompareRaster_ExtentsMinY.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_CompareRaster_ExtentsMinY.Name = "TXT_CompareRaster_ExtentsMinY"
        Me.TXT_CompareRaster_ExtentsMinY.Size = New System.Drawing.Size(76, 20)
        Me.TXT_CompareRaster_ExtentsMinY.TabIndex = 23
        Me.TXT_CompareRaster_ExtentsMinY.Text = "0,00"
        Me.TXT_CompareRaster_ExtentsMinY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_ExtentsMinY, "Grenzbereich für Vergleich")
        '
        'TXT_CompareRaster_DistY
        '
        Me.TXT_CompareRaster_DistY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CompareRaster_DistY.Location = New System.Drawing.Point(180, 68)
        Me.TXT_CompareRaster_DistY.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_CompareRaster_DistY.Name = "TXT_CompareRaster_DistY"
        Me.TXT_CompareRaster_DistY.Size = New System.Drawing.Size(76, 20)
        Me.TXT_CompareRaster_DistY.TabIndex = 30
        Me.TXT_CompareRaster_DistY.Text = "25,00"
        Me.TXT_CompareRaster_DistY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_DistY, "Rasterabstand für Vergleich")
        '
        'TXT_CompareRaster_DistX
        '
        Me.TXT_CompareRaster_DistX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CompareRaster_DistX.Location = New System.Drawing.Point(180, 47)
        Me.TXT_CompareRaster_DistX.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_CompareRaster_DistX.Name = "TXT_CompareRaster_DistX"
        Me.TXT_CompareRaster_DistX.Size = New System.Drawing.Size(76, 20)
        Me.TXT_CompareRaster_DistX.TabIndex = 27
        Me.TXT_CompareRaster_DistX.Text = "25,00"
        Me.TXT_CompareRaster_DistX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_DistX, "Rasterabstand für Vergleich")
        '
        'TXT_CompareRaster_ExtentsShow
        '
        Me.TXT_CompareRaster_ExtentsShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_CompareRaster_ExtentsShow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TXT_CompareRaster_ExtentsShow.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.TXT_CompareRaster_ExtentsShow.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.TXT_CompareRaster_ExtentsShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TXT_CompareRaster_ExtentsShow.Image = CType(resources.GetObject("TXT_CompareRaster_ExtentsShow.Image"), System.Drawing.Image)
        Me.TXT_CompareRaster_ExtentsShow.Location = New System.Drawing.Point(367, 2)
        Me.TXT_CompareRaster_ExtentsShow.Name = "TXT_CompareRaster_ExtentsShow"
        Me.TXT_CompareRaster_ExtentsShow.Size = New System.Drawing.Size(24, 41)
        Me.TXT_CompareRaster_ExtentsShow.TabIndex = 31
        Me.TTMain.SetToolTip(Me.TXT_CompareRaster_ExtentsShow, "Grenzbereich für Vergleich zeigen")
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.TAB_CompareOptions)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 417)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(423, 140)
        Me.Panel2.TabIndex = 7
        '
        'TAB_CompareOptions
        '
        Me.TAB_CompareOptions.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TAB_CompareOptions.Controls.Add(Me.TAB_CompareByVector)
        Me.TAB_CompareOptions.Controls.Add(Me.TAB_CompareByRaster)
        Me.TAB_CompareOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TAB_CompareOptions.Location = New System.Drawing.Point(0, 20)
        Me.TAB_CompareOptions.Name = "TAB_CompareOptions"
        Me.TAB_CompareOptions.SelectedIndex = 0
        Me.TAB_CompareOptions.Size = New System.Drawing.Size(421, 118)
        Me.TAB_CompareOptions.TabIndex = 6
        '
        'TAB_CompareByVector
        '
        Me.TAB_CompareByVector.Controls.Add(Me.TXT_GeomToleranceExtents)
        Me.TAB_CompareByVector.Controls.Add(Me.Label13)
        Me.TAB_CompareByVector.Controls.Add(Me.CHK_DrawLines)
        Me.TAB_CompareByVector.Controls.Add(Me.TXT_GeomTolerance)
        Me.TAB_CompareByVector.Controls.Add(Me.Label1)
        Me.TAB_CompareByVector.Location = New System.Drawing.Point(4, 25)
        Me.TAB_CompareByVector.Margin = New System.Windows.Forms.Padding(0)
        Me.TAB_CompareByVector.Name = "TAB_CompareByVector"
        Me.TAB_CompareByVector.Size = New System.Drawing.Size(413, 89)
        Me.TAB_CompareByVector.TabIndex = 0
        Me.TAB_CompareByVector.Text = "Vektor/Punkt"
        Me.TAB_CompareByVector.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(-4, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 15)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Toleranz:"
        '
        'TAB_CompareByRaster
        '
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_ExtentsShow)
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_DistY)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label10)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label11)
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_DistX)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label12)
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_ExtentsMaxY)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label8)
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_ExtentsMinY)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label9)
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_ExtentsMaxX)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label7)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label6)
        Me.TAB_CompareByRaster.Controls.Add(Me.TXT_CompareRaster_ExtentsMinX)
        Me.TAB_CompareByRaster.Controls.Add(Me.Label5)
        Me.TAB_CompareByRaster.Location = New System.Drawing.Point(4, 25)
        Me.TAB_CompareByRaster.Margin = New System.Windows.Forms.Padding(0)
        Me.TAB_CompareByRaster.Name = "TAB_CompareByRaster"
        Me.TAB_CompareByRaster.Size = New System.Drawing.Size(413, 89)
        Me.TAB_CompareByRaster.TabIndex = 1
        Me.TAB_CompareByRaster.Text = "Raster"
        Me.TAB_CompareByRaster.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(140, 70)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 15)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Y:"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(-4, 49)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(133, 15)
        Me.Label11.TabIndex = 28
        Me.Label11.Text = "Rasterschrittweite:"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(140, 49)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 15)
        Me.Label12.TabIndex = 26
        Me.Label12.Text = "X:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(261, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(27, 15)
        Me.Label8.TabIndex = 24
        Me.Label8.Text = "bis:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(140, 25)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 15)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Y von:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(261, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(27, 15)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "bis:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(-4, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(133, 15)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Grenzen des Prüfbereichs:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(140, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 15)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "X von:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(421, 20)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Vergleich durch:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 413)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(423, 4)
        Me.Panel3.TabIndex = 8
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.CMD_UncheckAll2)
        Me.Panel4.Controls.Add(Me.CMD_CheckAll2)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.LST_IDFieldNames)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 150)
        Me.Panel4.MinimumSize = New System.Drawing.Size(2, 150)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(423, 263)
        Me.Panel4.TabIndex = 9
        '
        'CMD_UncheckAll2
        '
        Me.CMD_UncheckAll2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_UncheckAll2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_UncheckAll2.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_UncheckAll2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_UncheckAll2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_UncheckAll2.Image = CType(resources.GetObject("CMD_UncheckAll2.Image"), System.Drawing.Image)
        Me.CMD_UncheckAll2.Location = New System.Drawing.Point(396, 43)
        Me.CMD_UncheckAll2.Name = "CMD_UncheckAll2"
        Me.CMD_UncheckAll2.Size = New System.Drawing.Size(24, 20)
        Me.CMD_UncheckAll2.TabIndex = 30
        '
        'CMD_CheckAll2
        '
        Me.CMD_CheckAll2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_CheckAll2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_CheckAll2.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_CheckAll2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_CheckAll2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_CheckAll2.Image = CType(resources.GetObject("CMD_CheckAll2.Image"), System.Drawing.Image)
        Me.CMD_CheckAll2.Location = New System.Drawing.Point(396, 21)
        Me.CMD_CheckAll2.Name = "CMD_CheckAll2"
        Me.CMD_CheckAll2.Size = New System.Drawing.Size(24, 20)
        Me.CMD_CheckAll2.TabIndex = 29
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(421, 20)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Shp-DatenbankFeldnamen für Identifikation von Geometrieelementen"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LST_IDFieldNames
        '
        Me.LST_IDFieldNames.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LST_IDFieldNames.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LST_IDFieldNames.CheckOnClick = True
        Me.LST_IDFieldNames.FormattingEnabled = True
        Me.LST_IDFieldNames.IntegralHeight = False
        Me.LST_IDFieldNames.Location = New System.Drawing.Point(-1, 19)
        Me.LST_IDFieldNames.Name = "LST_IDFieldNames"
        Me.LST_IDFieldNames.Size = New System.Drawing.Size(396, 243)
        Me.LST_IDFieldNames.TabIndex = 2
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 150)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(423, 4)
        Me.Splitter1.TabIndex = 10
        Me.Splitter1.TabStop = False
        '
        'TXT_GeomToleranceExtents
        '
        Me.TXT_GeomToleranceExtents.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_GeomToleranceExtents.Location = New System.Drawing.Point(85, 24)
        Me.TXT_GeomToleranceExtents.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_GeomToleranceExtents.Name = "TXT_GeomToleranceExtents"
        Me.TXT_GeomToleranceExtents.Size = New System.Drawing.Size(58, 20)
        Me.TXT_GeomToleranceExtents.TabIndex = 19
        Me.TXT_GeomToleranceExtents.Text = "0,00"
        Me.TXT_GeomToleranceExtents.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_GeomToleranceExtents, "Toleranz, bis zu welchen Extents-Unterschieden Flächen als gleich" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "angesehen werden (empfohl" & _
                "ener Wert ca. 10* bis 100*Toleranz")
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(-4, 26)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(91, 15)
        Me.Label13.TabIndex = 18
        Me.Label13.Text = "Toleranz-Extents:"
        '
        'F_FdoCompareOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(423, 581)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PAN_YesNoHelp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(8, 380)
        Me.Name = "F_FdoCompareOptions"
        Me.ShowInTaskbar = False
        Me.Text = "TORTERIO FdoCompareOptions"
        Me.PAN_YesNoHelp.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TAB_CompareOptions.ResumeLayout(False)
        Me.TAB_CompareByVector.ResumeLayout(False)
        Me.TAB_CompareByVector.PerformLayout()
        Me.TAB_CompareByRaster.ResumeLayout(False)
        Me.TAB_CompareByRaster.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PAN_YesNoHelp As System.Windows.Forms.Panel
    Friend WithEvents CMD_Help As System.Windows.Forms.Button
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_UncheckAll As System.Windows.Forms.Button
    Friend WithEvents CMD_CheckAll As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LST_FilesToHandle As System.Windows.Forms.CheckedListBox
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents CMD_UncheckAll2 As System.Windows.Forms.Button
    Friend WithEvents CMD_CheckAll2 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LST_IDFieldNames As System.Windows.Forms.CheckedListBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents TAB_CompareOptions As System.Windows.Forms.TabControl
    Friend WithEvents TAB_CompareByVector As System.Windows.Forms.TabPage
    Friend WithEvents TAB_CompareByRaster As System.Windows.Forms.TabPage
    Friend WithEvents CHK_DrawLines As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_GeomTolerance As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_CompareRaster_ExtentsMaxX As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TXT_CompareRaster_ExtentsMinX As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_CompareRaster_ExtentsShow As System.Windows.Forms.Button
    Friend WithEvents TXT_CompareRaster_DistY As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TXT_CompareRaster_DistX As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TXT_CompareRaster_ExtentsMaxY As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_CompareRaster_ExtentsMinY As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TXT_GeomToleranceExtents As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
End Class
