Imports App.Holders

Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.tabMain = New DevExpress.XtraTab.XtraTabControl()
        Me.btnLookUp = New System.Windows.Forms.Button()
        Me.labelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.label1 = New System.Windows.Forms.Label()
        Me.button2 = New System.Windows.Forms.Button()
        Me.label2 = New System.Windows.Forms.Label()
        Me.xtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.button3 = New System.Windows.Forms.Button()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.label7 = New System.Windows.Forms.Label()
        Me.label8 = New System.Windows.Forms.Label()
        Me.label9 = New System.Windows.Forms.Label()
        Me.label10 = New System.Windows.Forms.Label()
        Me.label11 = New System.Windows.Forms.Label()
        Me.label12 = New System.Windows.Forms.Label()
        Me.label13 = New System.Windows.Forms.Label()
        Me.label14 = New System.Windows.Forms.Label()
        Me.label15 = New System.Windows.Forms.Label()
        Me.label16 = New System.Windows.Forms.Label()
        Me.tabBarcode = New DevExpress.XtraTab.XtraTabPage()
        Me.label17 = New System.Windows.Forms.Label()
        Me.tabDisplayRecord = New DevExpress.XtraTab.XtraTabPage()
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.statusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.label18 = New System.Windows.Forms.Label()
        Me.label19 = New System.Windows.Forms.Label()
        Me.label20 = New System.Windows.Forms.Label()
        Me.label21 = New System.Windows.Forms.Label()
        Me.label22 = New System.Windows.Forms.Label()
        Me.xtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        Me.timer1 = New System.Windows.Forms.Timer(Me._components)
        Me.toolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.toolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.toolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.tableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.userControl1 = New NorthernApex.NorthernApexRFIDLogo225x133()
        Me.lblBarcodeStatusMessage = New System.Windows.Forms.Label()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.lblJobOrder = New System.Windows.Forms.Label()
        Me.lblPartNumber = New System.Windows.Forms.Label()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.lblNextTagIdValue = New System.Windows.Forms.Label()
        Me.lblLastTagIdValue = New System.Windows.Forms.Label()
        Me.lblCountStatus = New System.Windows.Forms.Label()
        Me.lblTagStatus = New System.Windows.Forms.Label()
        Me.lblTagData = New System.Windows.Forms.Label()
        Me.lblTagDisplayStatusMsg = New System.Windows.Forms.Label()
        Me.lblMessageValue = New System.Windows.Forms.Label()
        Me.lblDetail = New System.Windows.Forms.Label()
        Me.btnWriteTag = New System.Windows.Forms.Button()
        Me.btnStopScan = New System.Windows.Forms.Button()
        Me.btnResetTag = New System.Windows.Forms.Button()
        Me.btnExportToFile = New System.Windows.Forms.Button()
        Me.ProgressPanel1 = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblReaderStatus = New System.Windows.Forms.Label()
        Me.lblBarcodeStatus = New System.Windows.Forms.Label()
        Me.lblGalaxyTrackDBStatus = New System.Windows.Forms.Label()
        Me.lblBanjoDBStatus = New System.Windows.Forms.Label()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrPolling = New System.Windows.Forms.Timer(Me._components)
        Me.tmrStatus = New System.Windows.Forms.Timer(Me._components)
        Me.tabBarcode.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblInstructions, Me.lblBarcodeStatusMessage})
        Me.tabDisplayRecord.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblJobOrder, Me.lblPartNumber, Me.lblQuantity, Me.lblNextTagIdValue, Me.lblLastTagIdValue, Me.lblCountStatus, Me.lblTagStatus, Me.lblTagData, Me.lblTagDisplayStatusMsg, Me.lblMessageValue, Me.lblDetail, Me.btnWriteTag, Me.btnStopScan, Me.btnResetTag, Me.btnExportToFile, Me.ProgressPanel1})
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.mnuExit})
        Me.AcceptButton = Me.btnLookUp
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.xtraTabPage1.SuspendLayout()
        Me.tabBarcode.SuspendLayout()
        Me.tabDisplayRecord.SuspendLayout()
        Me.tableLayoutPanel1.SuspendLayout()
        Me.statusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'picLogo
        '
        Me.picLogo.Image = Global.Banjo.TagInitializer.My.Resources.Resources.mxRFID
        Me.picLogo.Location = New System.Drawing.Point(ResourceReader.ReadInt(684), ResourceReader.ReadInt(688))
        Me.picLogo.Name = StringResources.GetString(4023)
        Me.picLogo.Size = New System.Drawing.Size(ResourceReader.ReadInt(692), ResourceReader.ReadInt(696))
        Me.picLogo.SizeMode = CType(ResourceReader.ReadInt(700), System.Windows.Forms.PictureBoxSizeMode)
        Me.picLogo.TabIndex = ResourceReader.ReadInt(704)
        Me.picLogo.TabStop = ResourceReader.ReadInt(708) <> 0
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType(ResourceReader.ReadInt(712), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Appearance.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(716), CType(ResourceReader.ReadInt(720), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(724), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(728)))
        Me.tabMain.Appearance.Options.UseFont = ResourceReader.ReadInt(732) <> 0
        Me.tabMain.BorderStyle = CType(ResourceReader.ReadInt(736), DevExpress.XtraEditors.Controls.BorderStyles)
        Me.tabMain.Location = New System.Drawing.Point(ResourceReader.ReadInt(740), ResourceReader.ReadInt(744))
        Me.tabMain.Name = StringResources.GetString(4057)
        Me.tabMain.PaintStyleName = StringResources.GetString(4078)
        Me.tabMain.SelectedTabPage = Me.xtraTabPage1
        Me.tabMain.Size = New System.Drawing.Size(ResourceReader.ReadInt(748), ResourceReader.ReadInt(752))
        Me.tabMain.TabIndex = ResourceReader.ReadInt(756)
        Me.tabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.xtraTabPage1, Me.tabBarcode, Me.tabDisplayRecord, Me.xtraTabPage4})
        '
        'xtraTabPage1
        '
        Me.xtraTabPage1.Controls.Add(Me.labelControl1)
        Me.xtraTabPage1.Controls.Add(Me.label1)
        Me.xtraTabPage1.Name = StringResources.GetString(4087)
        Me.xtraTabPage1.Size = New System.Drawing.Size(ResourceReader.ReadInt(780), ResourceReader.ReadInt(784))
        Me.xtraTabPage1.Text = StringResources.GetString(4108)
        '
        'labelControl1
        '
        Me.labelControl1.Anchor = CType(ResourceReader.ReadInt(788), System.Windows.Forms.AnchorStyles)
        Me.labelControl1.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.labelControl1.Appearance.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(792), CType(ResourceReader.ReadInt(796), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(800), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(804)))
        Me.labelControl1.Appearance.Options.UseBackColor = ResourceReader.ReadInt(808) <> 0
        Me.labelControl1.Appearance.Options.UseFont = ResourceReader.ReadInt(812) <> 0
        Me.labelControl1.AppearanceDisabled.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(816), CType(ResourceReader.ReadInt(820), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(824), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(828)))
        Me.labelControl1.AppearanceDisabled.Options.UseFont = ResourceReader.ReadInt(832) <> 0
        Me.labelControl1.AppearanceDisabled.Options.UseTextOptions = ResourceReader.ReadInt(836) <> 0
        Me.labelControl1.AppearanceDisabled.TextOptions.HAlignment = CType(ResourceReader.ReadInt(840), DevExpress.Utils.HorzAlignment)
        Me.labelControl1.AppearanceDisabled.TextOptions.VAlignment = CType(ResourceReader.ReadInt(844), DevExpress.Utils.VertAlignment)
        Me.labelControl1.AppearanceHovered.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(848), CType(ResourceReader.ReadInt(852), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(856), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(860)))
        Me.labelControl1.AppearanceHovered.Options.UseFont = ResourceReader.ReadInt(864) <> 0
        Me.labelControl1.ImageIndex = ResourceReader.ReadInt(868)
        Me.labelControl1.ImageAlignment = CType(ResourceReader.ReadInt(872), System.Drawing.ContentAlignment)
        Me.labelControl1.Location = New System.Drawing.Point(ResourceReader.ReadInt(876), ResourceReader.ReadInt(880))
        Me.labelControl1.Name = StringResources.GetString(4131)
        Me.labelControl1.ShowLineShadow = ResourceReader.ReadInt(884) <> 0
        Me.labelControl1.Size = New System.Drawing.Size(ResourceReader.ReadInt(888), ResourceReader.ReadInt(892))
        Me.labelControl1.TabIndex = ResourceReader.ReadInt(896)
        Me.labelControl1.Text = StringResources.GetString(4131)
        '
        'label1
        '
        Me.label1.Anchor = CType(ResourceReader.ReadInt(900), System.Windows.Forms.AnchorStyles)
        Me.label1.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(904), CType(ResourceReader.ReadInt(908), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(912), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(916)))
        Me.label1.Location = New System.Drawing.Point(ResourceReader.ReadInt(920), ResourceReader.ReadInt(924))
        Me.label1.Name = StringResources.GetString(4160)
        Me.label1.Size = New System.Drawing.Size(ResourceReader.ReadInt(928), ResourceReader.ReadInt(932))
        Me.label1.TabIndex = ResourceReader.ReadInt(936)
        Me.label1.Text = StringResources.GetString(4203)
        Me.label1.TextAlign = CType(ResourceReader.ReadInt(940), System.Drawing.ContentAlignment)
        '
        'tabBarcode
        '
        Me.tabBarcode.Controls.Add(Me.label2)
        Me.tabBarcode.Controls.Add(Me.btnLookUp)
        Me.tabBarcode.Controls.Add(Me.txtBarcode)
        Me.tabBarcode.Controls.Add(Me.label3)
        Me.tabBarcode.Name = StringResources.GetString(4242)
        Me.tabBarcode.Size = New System.Drawing.Size(ResourceReader.ReadInt(944), ResourceReader.ReadInt(948))
        Me.tabBarcode.Text = StringResources.GetString(4263)
        '
        'label2
        '
        Me.label2.Anchor = CType(ResourceReader.ReadInt(952), System.Windows.Forms.AnchorStyles)
        Me.label2.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(956), CType(ResourceReader.ReadInt(960), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(964), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(968)))
        Me.label2.Location = New System.Drawing.Point(ResourceReader.ReadInt(972), ResourceReader.ReadInt(976))
        Me.label2.Name = StringResources.GetString(4286)
        Me.label2.Size = New System.Drawing.Size(ResourceReader.ReadInt(980), ResourceReader.ReadInt(984))
        Me.label2.TabIndex = ResourceReader.ReadInt(988)
        Me.label2.Text = StringResources.GetString(4203)
        Me.label2.TextAlign = CType(ResourceReader.ReadInt(992), System.Drawing.ContentAlignment)
        '
        'btnLookUp
        '
        Me.btnLookUp.Anchor = CType(ResourceReader.ReadInt(996), System.Windows.Forms.AnchorStyles)
        Me.btnLookUp.Enabled = ResourceReader.ReadInt(1000) <> 0
        Me.btnLookUp.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(1004), CType(ResourceReader.ReadInt(1008), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1012), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1016)))
        Me.btnLookUp.Location = New System.Drawing.Point(ResourceReader.ReadInt(1020), ResourceReader.ReadInt(1024))
        Me.btnLookUp.Name = StringResources.GetString(4333)
        Me.btnLookUp.Size = New System.Drawing.Size(ResourceReader.ReadInt(1028), ResourceReader.ReadInt(1032))
        Me.btnLookUp.TabIndex = ResourceReader.ReadInt(1036)
        Me.btnLookUp.Tag = StringResources.GetString(4352)
        Me.btnLookUp.Text = StringResources.GetString(4375)
        Me.btnLookUp.UseVisualStyleBackColor = ResourceReader.ReadInt(1040) <> 0
        '
        'txtBarcode
        '
        Me.txtBarcode.Anchor = CType(ResourceReader.ReadInt(1044), System.Windows.Forms.AnchorStyles)
        Me.txtBarcode.CharacterCasing = CType(ResourceReader.ReadInt(1048), System.Windows.Forms.CharacterCasing)
        Me.txtBarcode.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(1052), CType(ResourceReader.ReadInt(1056), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1060), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1064)))
        Me.txtBarcode.Location = New System.Drawing.Point(ResourceReader.ReadInt(1068), ResourceReader.ReadInt(1072))
        Me.txtBarcode.Name = StringResources.GetString(4390)
        Me.txtBarcode.Size = New System.Drawing.Size(ResourceReader.ReadInt(1076), ResourceReader.ReadInt(1080))
        Me.txtBarcode.TabIndex = ResourceReader.ReadInt(1084)
        Me.txtBarcode.Text = StringResources.GetString(4411)
        Me.txtBarcode.TextAlign = CType(ResourceReader.ReadInt(1088), System.Windows.Forms.HorizontalAlignment)
        '
        'label3
        '
        Me.label3.Anchor = CType(ResourceReader.ReadInt(1092), System.Windows.Forms.AnchorStyles)
        Me.label3.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(1096), CType(ResourceReader.ReadInt(1100), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1104), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1108)))
        Me.label3.Location = New System.Drawing.Point(ResourceReader.ReadInt(1112), ResourceReader.ReadInt(1116))
        Me.label3.Name = StringResources.GetString(4432)
        Me.label3.Size = New System.Drawing.Size(ResourceReader.ReadInt(1120), ResourceReader.ReadInt(1124))
        Me.label3.TabIndex = ResourceReader.ReadInt(1128)
        Me.label3.Tag = StringResources.GetString(4445)
        Me.label3.Text = StringResources.GetString(4470)
        Me.label3.TextAlign = CType(ResourceReader.ReadInt(1132), System.Drawing.ContentAlignment)
        '
        'tabDisplayRecord
        '
        Me.tabDisplayRecord.Controls.Add(Me.label4)
        Me.tabDisplayRecord.Controls.Add(Me.label5)
        Me.tabDisplayRecord.Controls.Add(Me.label6)
        Me.tabDisplayRecord.Controls.Add(Me.label7)
        Me.tabDisplayRecord.Controls.Add(Me.label8)
        Me.tabDisplayRecord.Controls.Add(Me.label9)
        Me.tabDisplayRecord.Controls.Add(Me.label10)
        Me.tabDisplayRecord.Controls.Add(Me.label11)
        Me.tabDisplayRecord.Controls.Add(Me.label12)
        Me.tabDisplayRecord.Controls.Add(Me.label13)
        Me.tabDisplayRecord.Controls.Add(Me.label14)
        Me.tabDisplayRecord.Controls.Add(Me.label15)
        Me.tabDisplayRecord.Controls.Add(Me.label16)
        Me.tabDisplayRecord.Controls.Add(Me.button2)
        Me.tabDisplayRecord.Controls.Add(Me.label17)
        Me.tabDisplayRecord.Controls.Add(Me.button3)
        Me.tabDisplayRecord.Name = StringResources.GetString(4521)
        Me.tabDisplayRecord.Size = New System.Drawing.Size(ResourceReader.ReadInt(1136), ResourceReader.ReadInt(1140))
        Me.tabDisplayRecord.Text = StringResources.GetString(4554)
        '
        'label4
        '
        Me.label4.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(1144), CType(ResourceReader.ReadInt(1148), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1152), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1156)))
        Me.label4.Location = New System.Drawing.Point(ResourceReader.ReadInt(1160), ResourceReader.ReadInt(1164))
        Me.label4.Name = StringResources.GetString(4577)
        Me.label4.Size = New System.Drawing.Size(ResourceReader.ReadInt(1168), ResourceReader.ReadInt(1172))
        Me.label4.TabIndex = ResourceReader.ReadInt(1176)
        Me.label4.Text = StringResources.GetString(4608)
        '
        'label5
        '
        Me.label5.AutoSize = ResourceReader.ReadInt(1180) <> 0
        Me.label5.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1184), CType(ResourceReader.ReadInt(1188), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1192), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1196)))
        Me.label5.Location = New System.Drawing.Point(ResourceReader.ReadInt(1200), ResourceReader.ReadInt(1204))
        Me.label5.Name = StringResources.GetString(4627)
        Me.label5.Size = New System.Drawing.Size(ResourceReader.ReadInt(1208), ResourceReader.ReadInt(1212))
        Me.label5.TabIndex = ResourceReader.ReadInt(1216)
        Me.label5.Text = StringResources.GetString(4662)
        '
        'label6
        '
        Me.label6.AutoSize = ResourceReader.ReadInt(1220) <> 0
        Me.label6.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1224), CType(ResourceReader.ReadInt(1228), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1232), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1236)))
        Me.label6.Location = New System.Drawing.Point(ResourceReader.ReadInt(1240), ResourceReader.ReadInt(1244))
        Me.label6.Name = StringResources.GetString(4677)
        Me.label6.Size = New System.Drawing.Size(ResourceReader.ReadInt(1248), ResourceReader.ReadInt(1252))
        Me.label6.TabIndex = ResourceReader.ReadInt(1256)
        Me.label6.Text = StringResources.GetString(4702)
        '
        'label7
        '
        Me.label7.AutoSize = ResourceReader.ReadInt(1260) <> 0
        Me.label7.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1264), CType(ResourceReader.ReadInt(1268), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1272), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1276)))
        Me.label7.Location = New System.Drawing.Point(ResourceReader.ReadInt(1280), ResourceReader.ReadInt(1284))
        Me.label7.Name = StringResources.GetString(4727)
        Me.label7.Size = New System.Drawing.Size(ResourceReader.ReadInt(1288), ResourceReader.ReadInt(1292))
        Me.label7.TabIndex = ResourceReader.ReadInt(1296)
        Me.label7.Text = StringResources.GetString(4662)
        '
        'label8
        '
        Me.label8.AutoSize = ResourceReader.ReadInt(1300) <> 0
        Me.label8.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1304), CType(ResourceReader.ReadInt(1308), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1312), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1316)))
        Me.label8.Location = New System.Drawing.Point(ResourceReader.ReadInt(1320), ResourceReader.ReadInt(1324))
        Me.label8.Name = StringResources.GetString(4762)
        Me.label8.Size = New System.Drawing.Size(ResourceReader.ReadInt(1328), ResourceReader.ReadInt(1332))
        Me.label8.TabIndex = ResourceReader.ReadInt(1336)
        Me.label8.Text = StringResources.GetString(4791)
        '
        'label9
        '
        Me.label9.AutoSize = ResourceReader.ReadInt(1340) <> 0
        Me.label9.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1344), CType(ResourceReader.ReadInt(1348), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1352), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1356)))
        Me.label9.Location = New System.Drawing.Point(ResourceReader.ReadInt(1360), ResourceReader.ReadInt(1364))
        Me.label9.Name = StringResources.GetString(4820)
        Me.label9.Size = New System.Drawing.Size(ResourceReader.ReadInt(1368), ResourceReader.ReadInt(1372))
        Me.label9.TabIndex = ResourceReader.ReadInt(1376)
        Me.label9.Text = StringResources.GetString(4837)
        '
        'label10
        '
        Me.label10.AutoSize = ResourceReader.ReadInt(1380) <> 0
        Me.label10.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1384), CType(ResourceReader.ReadInt(1388), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1392), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1396)))
        Me.label10.Location = New System.Drawing.Point(ResourceReader.ReadInt(1400), ResourceReader.ReadInt(1404))
        Me.label10.Name = StringResources.GetString(4850)
        Me.label10.Size = New System.Drawing.Size(ResourceReader.ReadInt(1408), ResourceReader.ReadInt(1412))
        Me.label10.TabIndex = ResourceReader.ReadInt(1416)
        Me.label10.Text = StringResources.GetString(4875)
        '
        'label11
        '
        Me.label11.BackColor = System.Drawing.Color.White
        Me.label11.BorderStyle = CType(ResourceReader.ReadInt(1420), System.Windows.Forms.BorderStyle)
        Me.label11.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1424), CType(ResourceReader.ReadInt(1428), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1432), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1436)))
        Me.label11.Location = New System.Drawing.Point(ResourceReader.ReadInt(1440), ResourceReader.ReadInt(1444))
        Me.label11.Name = StringResources.GetString(4900)
        Me.label11.Size = New System.Drawing.Size(ResourceReader.ReadInt(1448), ResourceReader.ReadInt(1452))
        Me.label11.TabIndex = ResourceReader.ReadInt(1456)
        Me.label11.Text = StringResources.GetString(4923)
        Me.label11.TextAlign = CType(ResourceReader.ReadInt(1460), System.Drawing.ContentAlignment)
        '
        'label12
        '
        Me.label12.AutoSize = ResourceReader.ReadInt(1464) <> 0
        Me.label12.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1468), CType(ResourceReader.ReadInt(1472), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1476), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1480)))
        Me.label12.Location = New System.Drawing.Point(ResourceReader.ReadInt(1484), ResourceReader.ReadInt(1488))
        Me.label12.Name = StringResources.GetString(4948)
        Me.label12.Size = New System.Drawing.Size(ResourceReader.ReadInt(1492), ResourceReader.ReadInt(1496))
        Me.label12.TabIndex = ResourceReader.ReadInt(1500)
        Me.label12.Text = StringResources.GetString(4961)
        '
        'label13
        '
        Me.label13.BackColor = System.Drawing.Color.White
        Me.label13.BorderStyle = CType(ResourceReader.ReadInt(1504), System.Windows.Forms.BorderStyle)
        Me.label13.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1508), CType(ResourceReader.ReadInt(1512), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1516), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1520)))
        Me.label13.Location = New System.Drawing.Point(ResourceReader.ReadInt(1524), ResourceReader.ReadInt(1528))
        Me.label13.Name = StringResources.GetString(4982)
        Me.label13.Size = New System.Drawing.Size(ResourceReader.ReadInt(1532), ResourceReader.ReadInt(1536))
        Me.label13.TabIndex = ResourceReader.ReadInt(1540)
        Me.label13.Text = StringResources.GetString(5005)
        Me.label13.TextAlign = CType(ResourceReader.ReadInt(1544), System.Drawing.ContentAlignment)
        '
        'label14
        '
        Me.label14.BackColor = System.Drawing.Color.White
        Me.label14.BorderStyle = CType(ResourceReader.ReadInt(1548), System.Windows.Forms.BorderStyle)
        Me.label14.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1552), CType(ResourceReader.ReadInt(1556), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1560), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1564)))
        Me.label14.Location = New System.Drawing.Point(ResourceReader.ReadInt(1568), ResourceReader.ReadInt(1572))
        Me.label14.Name = StringResources.GetString(5014)
        Me.label14.Size = New System.Drawing.Size(ResourceReader.ReadInt(1576), ResourceReader.ReadInt(1580))
        Me.label14.TabIndex = ResourceReader.ReadInt(1584)
        Me.label14.Text = StringResources.GetString(5041)
        Me.label14.TextAlign = CType(ResourceReader.ReadInt(1588), System.Drawing.ContentAlignment)
        '
        'label15
        '
        Me.label15.AutoSize = ResourceReader.ReadInt(1592) <> 0
        Me.label15.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1596), CType(ResourceReader.ReadInt(1600), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1604), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1608)))
        Me.label15.Location = New System.Drawing.Point(ResourceReader.ReadInt(1612), ResourceReader.ReadInt(1616))
        Me.label15.Name = StringResources.GetString(5064)
        Me.label15.Size = New System.Drawing.Size(ResourceReader.ReadInt(1620), ResourceReader.ReadInt(1624))
        Me.label15.TabIndex = ResourceReader.ReadInt(1628)
        Me.label15.Text = StringResources.GetString(5077)
        '
        'label16
        '
        Me.label16.AutoSize = ResourceReader.ReadInt(1632) <> 0
        Me.label16.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1636), CType(ResourceReader.ReadInt(1640), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1644), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1648)))
        Me.label16.Location = New System.Drawing.Point(ResourceReader.ReadInt(1652), ResourceReader.ReadInt(1656))
        Me.label16.Name = StringResources.GetString(5096)
        Me.label16.Size = New System.Drawing.Size(ResourceReader.ReadInt(1660), ResourceReader.ReadInt(1664))
        Me.label16.TabIndex = ResourceReader.ReadInt(1668)
        Me.label16.Text = StringResources.GetString(5109)
        '
        'button2
        '
        Me.button2.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1672), CType(ResourceReader.ReadInt(1676), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1680), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1684)))
        Me.button2.Location = New System.Drawing.Point(ResourceReader.ReadInt(1688), ResourceReader.ReadInt(1692))
        Me.button2.Name = StringResources.GetString(5134)
        Me.button2.Size = New System.Drawing.Size(ResourceReader.ReadInt(1696), ResourceReader.ReadInt(1700))
        Me.button2.TabIndex = ResourceReader.ReadInt(1704)
        Me.button2.Text = StringResources.GetString(5157)
        Me.button2.TextImageRelation = CType(ResourceReader.ReadInt(1708), System.Windows.Forms.TextImageRelation)
        Me.button2.UseVisualStyleBackColor = ResourceReader.ReadInt(1712) <> 0
        '
        'label17
        '
        Me.label17.Anchor = CType(ResourceReader.ReadInt(1716), System.Windows.Forms.AnchorStyles)
        Me.label17.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1720), CType(ResourceReader.ReadInt(1724), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1728), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1732)))
        Me.label17.Location = New System.Drawing.Point(ResourceReader.ReadInt(1736), ResourceReader.ReadInt(1740))
        Me.label17.Name = StringResources.GetString(5176)
        Me.label17.Size = New System.Drawing.Size(ResourceReader.ReadInt(1744), ResourceReader.ReadInt(1748))
        Me.label17.TabIndex = ResourceReader.ReadInt(1752)
        Me.label17.Text = StringResources.GetString(4203)
        Me.label17.TextAlign = CType(ResourceReader.ReadInt(1756), System.Drawing.ContentAlignment)
        '
        'button3
        '
        Me.button3.Anchor = CType(ResourceReader.ReadInt(1760), System.Windows.Forms.AnchorStyles)
        Me.button3.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(1764), CType(ResourceReader.ReadInt(1768), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1772), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1776)))
        Me.button3.Image = Global.Banjo.TagInitializer.My.Resources.Resources.StatusRed_16
        Me.button3.Location = New System.Drawing.Point(ResourceReader.ReadInt(1780), ResourceReader.ReadInt(1784))
        Me.button3.Name = StringResources.GetString(5221)
        Me.button3.Size = New System.Drawing.Size(ResourceReader.ReadInt(1788), ResourceReader.ReadInt(1792))
        Me.button3.TabIndex = ResourceReader.ReadInt(1796)
        Me.button3.Text = StringResources.GetString(5244)
        Me.button3.TextAlign = CType(ResourceReader.ReadInt(1800), System.Drawing.ContentAlignment)
        Me.button3.TextImageRelation = CType(ResourceReader.ReadInt(1804), System.Windows.Forms.TextImageRelation)
        Me.button3.UseVisualStyleBackColor = ResourceReader.ReadInt(1808) <> 0
        '
        'xtraTabPage4
        '
        Me.xtraTabPage4.Name = StringResources.GetString(5257)
        Me.xtraTabPage4.Size = New System.Drawing.Size(ResourceReader.ReadInt(1812), ResourceReader.ReadInt(1816))
        Me.xtraTabPage4.Text = StringResources.GetString(5274)
        '
        'tableLayoutPanel1
        '
        Me.tableLayoutPanel1.Anchor = CType(ResourceReader.ReadInt(1820), System.Windows.Forms.AnchorStyles)
        Me.tableLayoutPanel1.ColumnCount = ResourceReader.ReadInt(1824)
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(CType(ResourceReader.ReadInt(1828), System.Windows.Forms.SizeType), ResourceReader.ReadFloat(1832)))
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(CType(ResourceReader.ReadInt(1836), System.Windows.Forms.SizeType), ResourceReader.ReadFloat(1840)))
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(CType(ResourceReader.ReadInt(1844), System.Windows.Forms.SizeType), ResourceReader.ReadFloat(1848)))
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(CType(ResourceReader.ReadInt(1852), System.Windows.Forms.SizeType), ResourceReader.ReadFloat(1856)))
        Me.tableLayoutPanel1.Controls.Add(Me.label18, ResourceReader.ReadInt(1860), ResourceReader.ReadInt(1864))
        Me.tableLayoutPanel1.Controls.Add(Me.label19, ResourceReader.ReadInt(1868), ResourceReader.ReadInt(1872))
        Me.tableLayoutPanel1.Controls.Add(Me.label20, ResourceReader.ReadInt(1876), ResourceReader.ReadInt(1880))
        Me.tableLayoutPanel1.Controls.Add(Me.label21, ResourceReader.ReadInt(1884), ResourceReader.ReadInt(1888))
        Me.tableLayoutPanel1.Location = New System.Drawing.Point(ResourceReader.ReadInt(1892), ResourceReader.ReadInt(1896))
        Me.tableLayoutPanel1.Name = StringResources.GetString(5293)
        Me.tableLayoutPanel1.RowCount = ResourceReader.ReadInt(1900)
        Me.tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(CType(ResourceReader.ReadInt(1904), System.Windows.Forms.SizeType), ResourceReader.ReadFloat(1908)))
        Me.tableLayoutPanel1.Size = New System.Drawing.Size(ResourceReader.ReadInt(1912), ResourceReader.ReadInt(1916))
        Me.tableLayoutPanel1.TabIndex = ResourceReader.ReadInt(1920)
        '
        'label18
        '
        Me.label18.AutoSize = ResourceReader.ReadInt(1924) <> 0
        Me.label18.BorderStyle = CType(ResourceReader.ReadInt(1928), System.Windows.Forms.BorderStyle)
        Me.label18.Dock = CType(ResourceReader.ReadInt(1932), System.Windows.Forms.DockStyle)
        Me.label18.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(1936), CType(ResourceReader.ReadInt(1940), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1944), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(1948)))
        Me.label18.Location = New System.Drawing.Point(ResourceReader.ReadInt(1952), ResourceReader.ReadInt(1956))
        Me.label18.Name = StringResources.GetString(5328)
        Me.label18.Size = New System.Drawing.Size(ResourceReader.ReadInt(1960), ResourceReader.ReadInt(1964))
        Me.label18.TabIndex = ResourceReader.ReadInt(1968)
        Me.label18.Text = StringResources.GetString(5361)
        Me.label18.TextAlign = CType(ResourceReader.ReadInt(1972), System.Drawing.ContentAlignment)
        '
        'label19
        '
        Me.label19.AutoSize = ResourceReader.ReadInt(1976) <> 0
        Me.label19.BorderStyle = CType(ResourceReader.ReadInt(1980), System.Windows.Forms.BorderStyle)
        Me.label19.Dock = CType(ResourceReader.ReadInt(1984), System.Windows.Forms.DockStyle)
        Me.label19.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(1988), CType(ResourceReader.ReadInt(1992), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(1996), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(2000)))
        Me.label19.Location = New System.Drawing.Point(ResourceReader.ReadInt(2004), ResourceReader.ReadInt(2008))
        Me.label19.Name = StringResources.GetString(5386)
        Me.label19.Size = New System.Drawing.Size(ResourceReader.ReadInt(2012), ResourceReader.ReadInt(2016))
        Me.label19.TabIndex = ResourceReader.ReadInt(2020)
        Me.label19.Text = StringResources.GetString(5419)
        Me.label19.TextAlign = CType(ResourceReader.ReadInt(2024), System.Drawing.ContentAlignment)
        '
        'label20
        '
        Me.label20.AutoSize = ResourceReader.ReadInt(2028) <> 0
        Me.label20.BorderStyle = CType(ResourceReader.ReadInt(2032), System.Windows.Forms.BorderStyle)
        Me.label20.Dock = CType(ResourceReader.ReadInt(2036), System.Windows.Forms.DockStyle)
        Me.label20.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(2040), CType(ResourceReader.ReadInt(2044), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(2048), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(2052)))
        Me.label20.Location = New System.Drawing.Point(ResourceReader.ReadInt(2056), ResourceReader.ReadInt(2060))
        Me.label20.Name = StringResources.GetString(5442)
        Me.label20.Size = New System.Drawing.Size(ResourceReader.ReadInt(2064), ResourceReader.ReadInt(2068))
        Me.label20.TabIndex = ResourceReader.ReadInt(2072)
        Me.label20.Text = StringResources.GetString(5473)
        Me.label20.TextAlign = CType(ResourceReader.ReadInt(2076), System.Drawing.ContentAlignment)
        '
        'label21
        '
        Me.label21.AutoSize = ResourceReader.ReadInt(2080) <> 0
        Me.label21.BorderStyle = CType(ResourceReader.ReadInt(2084), System.Windows.Forms.BorderStyle)
        Me.label21.Dock = CType(ResourceReader.ReadInt(2088), System.Windows.Forms.DockStyle)
        Me.label21.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(2092), CType(ResourceReader.ReadInt(2096), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(2100), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(2104)))
        Me.label21.Location = New System.Drawing.Point(ResourceReader.ReadInt(2108), ResourceReader.ReadInt(2112))
        Me.label21.Name = StringResources.GetString(5508)
        Me.label21.Size = New System.Drawing.Size(ResourceReader.ReadInt(2116), ResourceReader.ReadInt(2120))
        Me.label21.TabIndex = ResourceReader.ReadInt(2124)
        Me.label21.Text = StringResources.GetString(5553)
        Me.label21.TextAlign = CType(ResourceReader.ReadInt(2128), System.Drawing.ContentAlignment)
        '
        'label22
        '
        Me.label22.Anchor = CType(ResourceReader.ReadInt(2132), System.Windows.Forms.AnchorStyles)
        Me.label22.AutoSize = ResourceReader.ReadInt(2136) <> 0
        Me.label22.Location = New System.Drawing.Point(ResourceReader.ReadInt(2140), ResourceReader.ReadInt(2144))
        Me.label22.Name = StringResources.GetString(5580)
        Me.label22.Size = New System.Drawing.Size(ResourceReader.ReadInt(2148), ResourceReader.ReadInt(2152))
        Me.label22.TabIndex = ResourceReader.ReadInt(2156)
        Me.label22.Text = StringResources.GetString(5601)
        '
        'btnMenu
        '
        Me.btnMenu.Anchor = CType(ResourceReader.ReadInt(2160), System.Windows.Forms.AnchorStyles)
        Me.btnMenu.BackColor = System.Drawing.Color.Transparent
        Me.btnMenu.Font = New System.Drawing.Font(StringResources.GetString(3730), ResourceReader.ReadFloat(2164), CType(ResourceReader.ReadInt(2168), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(2172), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(2176)))
        Me.btnMenu.Image = Global.Banjo.TagInitializer.My.Resources.Resources.PowerButtonRed_32
        Me.btnMenu.ImageAlign = CType(ResourceReader.ReadInt(2180), System.Drawing.ContentAlignment)
        Me.btnMenu.Location = New System.Drawing.Point(ResourceReader.ReadInt(2184), ResourceReader.ReadInt(2188))
        Me.btnMenu.Name = StringResources.GetString(5624)
        Me.btnMenu.Padding = New System.Windows.Forms.Padding(ResourceReader.ReadInt(2192), ResourceReader.ReadInt(2196), ResourceReader.ReadInt(2200), ResourceReader.ReadInt(2204))
        Me.btnMenu.Size = New System.Drawing.Size(ResourceReader.ReadInt(2208), ResourceReader.ReadInt(2212))
        Me.btnMenu.TabIndex = ResourceReader.ReadInt(2216)
        Me.btnMenu.Text = StringResources.GetString(5639)
        Me.btnMenu.TextAlign = CType(ResourceReader.ReadInt(2220), System.Drawing.ContentAlignment)
        Me.btnMenu.TextImageRelation = CType(ResourceReader.ReadInt(2224), System.Windows.Forms.TextImageRelation)
        Me.btnMenu.UseVisualStyleBackColor = ResourceReader.ReadInt(2228) <> 0
        '
        'statusStrip1
        '
        Me.statusStrip1.Font = New System.Drawing.Font(StringResources.GetString(5650), ResourceReader.ReadFloat(2232), CType(ResourceReader.ReadInt(2236), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(2240), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(2244)))
        Me.statusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripStatusLabel1, Me.toolStripProgressBar1, Me.toolStripStatusLabel2})
        Me.statusStrip1.Name = StringResources.GetString(5663)
        Me.statusStrip1.Size = New System.Drawing.Size(ResourceReader.ReadInt(2264), ResourceReader.ReadInt(2268))
        '
        'toolStripStatusLabel1
        '
        Me.toolStripStatusLabel1.Name = StringResources.GetString(5698)
        Me.toolStripStatusLabel1.Size = New System.Drawing.Size(ResourceReader.ReadInt(2272), ResourceReader.ReadInt(2276))
        Me.toolStripStatusLabel1.Text = StringResources.GetString(5719)
        '
        'toolStripProgressBar1
        '
        Me.toolStripProgressBar1.Name = StringResources.GetString(5736)
        Me.toolStripProgressBar1.Size = New System.Drawing.Size(ResourceReader.ReadInt(2280), ResourceReader.ReadInt(2284))
        '
        'toolStripStatusLabel2
        '
        Me.toolStripStatusLabel2.Name = StringResources.GetString(5751)
        Me.toolStripStatusLabel2.Size = New System.Drawing.Size(ResourceReader.ReadInt(2288), ResourceReader.ReadInt(2292))
        Me.toolStripStatusLabel2.Text = StringResources.GetString(5766)
        '
        'userControl1
        '
        Me.userControl1.Anchor = CType(ResourceReader.ReadInt(2296), System.Windows.Forms.AnchorStyles)
        Me.userControl1.Location = New System.Drawing.Point(ResourceReader.ReadInt(2300), ResourceReader.ReadInt(2304))
        Me.userControl1.Name = StringResources.GetString(5777)
        Me.userControl1.Size = New System.Drawing.Size(ResourceReader.ReadInt(2308), ResourceReader.ReadInt(2312))
        Me.userControl1.TabIndex = ResourceReader.ReadInt(2316)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(ResourceReader.ReadFloat(2320), ResourceReader.ReadFloat(2324))
        Me.AutoScaleMode = CType(ResourceReader.ReadInt(2328), System.Windows.Forms.AutoScaleMode)
        Me.ClientSize = New System.Drawing.Size(ResourceReader.ReadInt(2332), ResourceReader.ReadInt(2336))
        Me.Controls.Add(Me.userControl1)
        Me.Controls.Add(Me.btnMenu)
        Me.Controls.Add(Me.label22)
        Me.Controls.Add(Me.tableLayoutPanel1)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.statusStrip1)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblVersion, Me.lblReaderStatus, Me.lblBarcodeStatus, Me.lblGalaxyTrackDBStatus, Me.lblBanjoDBStatus})
        Me.Font = New System.Drawing.Font(StringResources.GetString(4040), ResourceReader.ReadFloat(2340), CType(ResourceReader.ReadInt(2344), System.Drawing.FontStyle), CType(ResourceReader.ReadInt(2348), System.Drawing.GraphicsUnit), CByte(ResourceReader.ReadInt(2352)))
        Me.Icon = CType(resources.GetObject(StringResources.GetString(3940)), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(ResourceReader.ReadInt(2356), ResourceReader.ReadInt(2360))
        Me.Name = StringResources.GetString(5834)
        Me.StartPosition = CType(ResourceReader.ReadInt(2364), System.Windows.Forms.FormStartPosition)
        Me.Text = StringResources.GetString(5849)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(ResourceReader.ReadInt(2368) <> 0)
        Me.xtraTabPage1.ResumeLayout(ResourceReader.ReadInt(2372) <> 0)
        Me.tabBarcode.ResumeLayout(ResourceReader.ReadInt(2376) <> 0)
        Me.tabBarcode.PerformLayout()
        Me.tabDisplayRecord.ResumeLayout(ResourceReader.ReadInt(2380) <> 0)
        Me.tabDisplayRecord.PerformLayout()
        Me.tableLayoutPanel1.ResumeLayout(ResourceReader.ReadInt(2384) <> 0)
        Me.tableLayoutPanel1.PerformLayout()
        Me.statusStrip1.ResumeLayout(ResourceReader.ReadInt(2388) <> 0)
        Me.ResumeLayout(ResourceReader.ReadInt(2392) <> 0)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents tabMain As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents xtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents xtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents labelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents button2 As System.Windows.Forms.Button
    Friend WithEvents button3 As System.Windows.Forms.Button
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents label7 As System.Windows.Forms.Label
    Friend WithEvents label8 As System.Windows.Forms.Label
    Friend WithEvents label9 As System.Windows.Forms.Label
    Friend WithEvents label10 As System.Windows.Forms.Label
    Friend WithEvents label11 As System.Windows.Forms.Label
    Friend WithEvents label12 As System.Windows.Forms.Label
    Friend WithEvents label13 As System.Windows.Forms.Label
    Friend WithEvents label14 As System.Windows.Forms.Label
    Friend WithEvents label15 As System.Windows.Forms.Label
    Friend WithEvents label16 As System.Windows.Forms.Label
    Friend WithEvents label17 As System.Windows.Forms.Label
    Friend WithEvents label18 As System.Windows.Forms.Label
    Friend WithEvents label19 As System.Windows.Forms.Label
    Friend WithEvents label20 As System.Windows.Forms.Label
    Friend WithEvents label21 As System.Windows.Forms.Label
    Friend WithEvents label22 As System.Windows.Forms.Label
    Friend WithEvents statusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents toolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents toolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents toolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents timer1 As System.Windows.Forms.Timer
    Friend WithEvents userControl1 As System.Windows.Forms.UserControl
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblTagStatus As System.Windows.Forms.Label
    Friend WithEvents lblTagData As System.Windows.Forms.Label
    Friend WithEvents lblDetail As System.Windows.Forms.Label
    Friend WithEvents btnResetTag As System.Windows.Forms.Button
    Friend WithEvents btnExportToFile As System.Windows.Forms.Button
    Friend WithEvents tmrPolling As System.Windows.Forms.Timer
    Friend WithEvents tmrStatus As System.Windows.Forms.Timer
End Class
